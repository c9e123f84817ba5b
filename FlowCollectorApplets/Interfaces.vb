''' <summary>
''' Defines the contract between a host and its management applets. Init hands each applet the host;
''' the applet then answers key-based callbacks (show, hide, click, toolbar, popup, search). Through
''' the host it adds or removes toolbar items of the kinds in ManagementButtonTypeEnum, reads
''' options, selects nodes and adds tree items.
''' </summary>
Public Enum ManagementButtonTypeEnum
    Splitter = 0
    Button = 1
    ButtonText = 2
    ComboBox = 3
End Enum
Public Interface IManagementApplet
    Function CanHide() As Boolean
    Function CanProcess(ByVal Key As String) As Boolean
    Function ItemClick(ByVal Key As String) As Boolean
    Function Hide() As Boolean
    Sub Init(ByVal host As IManagementHost)
    Function PopupMenu(ByVal Key As String) As Boolean
    Function Show(ByVal Key As String) As Boolean
    Function ToolbarPressed(ByVal Key As String) As Boolean
    Function IsSearchSupported() As Boolean
    Function StartSearch(ByVal SearchText As String) As Boolean
End Interface
Public Interface IManagementHost
    ''' <summary>
    ''' Buttontype defaults to Button, so callers pass it only for splitters, text buttons or combo
    ''' boxes.
    ''' </summary>
    Sub AddButton(ByVal Key As String, ByVal Text As String, Optional ByVal Buttontype As ManagementButtonTypeEnum = ManagementButtonTypeEnum.Button)
    Sub RemoveButton(ByVal Key As String)
    Function GetOption(ByVal key As String) As Object
    Sub SelectNode(ByVal key As String)
    Sub AddTreeSubitem(ByVal Key As String, ByVal Text As String, Optional ByVal ParentKey As String = "")
End Interface
