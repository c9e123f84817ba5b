' A settings page, hosted through IManagementHost, that lets the user pick which flow fields serve
' as aggregation keys and set the database flush interval. Show adds the Apply toolbar buttons and
' calls LoadAndPopulate, which reads the collector's XML config file, unpacks the aggregator
' options nested inside it, and fills the check list from a per-culture field catalogue. Checkbox
' changes and interval edits go into m_checkedAggregatedFields and g_IsChanged.
' SaveAggregatorSettings writes those two settings back into the same file and signals the
' collector service. Hide offers to save pending changes and removes the buttons that Show added.
Imports System.IO
Imports System.Text
Imports System.StringComparison
Imports IPCollector
Imports FlowCollector.Aggregator.Standalone
Imports BrightIdeasSoftware
Imports QuataRo.Shared.Components
Imports SerializeExtensions

Public Class AggregatorEdit
    Implements IManagementApplet

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Host passed to Init; GetOption, AddButton and RemoveButton all go through it, so Init must
    ''' run before Show, Hide or any save.
    ''' </summary>
    Private g_pSettings As IManagementHost
    Private g_subFullPath As String
    ''' <summary>
    ''' Set by the checkbox putter and by interval text edits, cleared after a load or a successful
    ''' save; Hide reads it to decide whether to prompt.
    ''' </summary>
    Private g_IsChanged As Boolean = False

    ''' <summary>
    ''' Working set of checked key fields, shared by the check-state getter and putter, the Yes/No
    ''' column and the save; it is rebuilt on every load.
    ''' </summary>
    Private m_checkedAggregatedFields As New List(Of IPCollector.TemplateType)

    ' =========================================================================
    ' implementation of IManagementApplet.Init
    ' =========================================================================
    Public Sub Init(ByVal pSettings As IManagementHost) Implements IManagementApplet.Init
        ' Any failure while wiring the list view is swallowed, and the handlers are added on every
        ' call, so Init is expected to run once per instance.
        Try
            g_pSettings = pSettings
            g_subFullPath = CType(g_pSettings.GetOption(ADMINSTRATION_OPTION_PATH), String)

            AggregateFields.BooleanCheckStateGetter = AddressOf checkedAggregatedFields_BooleanCheckStateGetter
            AggregateFields.BooleanCheckStatePutter = AddressOf checkedAggregatedFields_BooleanCheckStatePutter

            colChecked.AspectGetter = AddressOf Aggregation_GetAspectDescription

            ListViewState.LocalizeListView(AggregateFields)
            AddHandler txtDatabaseSaveInterval.KeyPress, AddressOf ONLY_NUMERIC_TEXT
            AddHandler txtDatabaseSaveInterval.TextChanged, AddressOf FieldInfoChanged
        Catch ex As Exception
        End Try

        Try
            ' CreateDirectory does nothing when the folder already exists, and any other error is
            ' ignored so that Init still completes.
            IO.Directory.CreateDirectory(IO.Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder, "AggrTemplates"))
        Catch ex As Exception
            'ignore error
        End Try
    End Sub

    ' =========================================================================
    ' implementation of IManagementApplet.ItemClick
    ' =========================================================================
    Public Function ItemClick(ByVal Key As String) As Boolean Implements IManagementApplet.ItemClick
        Return True
    End Function

    Private g_lastPopupKey As String

    ' =========================================================================
    ' implementation of IManagementApplet.PopupMenu
    ' =========================================================================
    Public Function PopupMenu(ByVal Key As String) As Boolean Implements IManagementApplet.PopupMenu
        g_lastPopupKey = Key
        Return True
    End Function

    ' =========================================================================
    ' implementation of IManagementApplet.ToolbarPressed
    ' =========================================================================
    Public Function ToolbarPressed(ByVal Key As String) As Boolean Implements IManagementApplet.ToolbarPressed
        ' Only the refresh and apply keys are handled; returning False for others tells the host
        ' this page did not take the button.
        Select Case UCase(Key)
            Case STR_REFRESH
                LoadAndPopulate()


            Case STR_APPLY
                SaveAggregatorSettings()

            Case Else
                Return False
        End Select
        Return True
    End Function

    Public Function TreeAfterLabelEdit(ByVal Key As String, ByRef Cancel As Integer, ByVal NewString As String) As Boolean
        Return True
    End Function

    Public Function TreeBeforeLabelEdit(ByVal Key As String, ByVal Cancel As String) As Boolean
        Return True
    End Function

    ' =========================================================================
    ' implementation of IManagementApplet.CanProcess
    ' =========================================================================
    Public Function CanProcess(ByVal Key As String) As Boolean Implements IManagementApplet.CanProcess
        ' This page answers only for the aggregation administration key.
        Select Case Key
            Case ADMINISTRATION_AGGREGATION
                Return True
        End Select
        Return False
    End Function

    ' =========================================================================
    ' implementation of IManagementApplet.CanHide
    ' =========================================================================
    Public Function CanHide() As Boolean Implements IManagementApplet.CanHide
        Return True
    End Function

    ' =========================================================================
    ' implementation of IManagementApplet.Show
    ' =========================================================================
    Public Function Show(ByVal Key As String) As Boolean Implements IManagementApplet.Show
        Try

            ' Buttons are added under the same keys that Hide removes, so each Show should be
            ' paired with one Hide.
            With g_pSettings
                .AddButton(STR_SPLIT1, String.Empty, ManagementButtonTypeEnum.Splitter)
                .AddButton(STR_APPLY, ResourceText.Apply(), ManagementButtonTypeEnum.ButtonText)
                LoadAndPopulate()
            End With

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Return True
    End Function

    Private Function Hide() As Boolean Implements IManagementApplet.Hide
        ' Saving only happens when something changed and the user answers Yes; the list order and
        ' the buttons are cleaned up either way.
        If g_IsChanged AndAlso MessageBox.Show(ResourceText.SaveChanges, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            SaveAggregatorSettings()
        End If
        SaveListViewState()
        g_pSettings.RemoveButton(STR_SPLIT1)
        g_pSettings.RemoveButton(STR_APPLY)
        Return True
    End Function

    ''' <summary>
    ''' Lists the fields, checks the configured key fields and shows the flush interval.
    ''' </summary>
    Private Sub LoadAndPopulate()
        ' The config starts as a default instance, so a missing or unreadable file still gives an
        ' empty key list and the default flush interval.
        Dim config As New FlowCollectorConfig
        Try
            config = Serializer.FromXMLFile(Of FlowCollectorConfig)(config, GetConfigFile())
        Catch
        End Try
        Dim options As New StandaloneAggregatorConfiguration
        Try
            ' The aggregator options are a separate XML string stored inside the main config and
            ' are deserialized a second time.
            options = Serializer.FromXML(Of StandaloneAggregatorConfiguration)(options, config.AggregatorSpecialOptions)
        Catch
        End Try

        m_checkedAggregatedFields.Clear()
        ' Names that do not parse as a TemplateType member are dropped without notice, so they are
        ' gone after the next save.
        For Each name As String In options.AggregateKeyFields
            Dim field As IPCollector.TemplateType
            If [Enum].TryParse(name, field) Then m_checkedAggregatedFields.Add(field)
        Next
        AggregateFields.SetObjects(ReadAggregatedFields())
        txtDatabaseSaveInterval.Text = config.DatabaseFlushInterval.ToString()
        RestoreListViewState()
        ' Setting the interval text above raises TextChanged and marks the page as changed, so the
        ' flag is reset only after population finishes.
        g_IsChanged = False
    End Sub

    ''' <summary>The configuration file the collector service reads.</summary>
    Private Function GetConfigFile() As String
        ' The file name comes from a host option: an option value of "X" gives X.v3.xml in the
        ' common folder.
        Return Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder, CStr(g_pSettings.GetOption("IPCollector")) & ".v3.xml")
    End Function

    Public Function IsSearchSupported() As Boolean Implements IManagementApplet.IsSearchSupported
        Return True
    End Function

    Public Function StartSearch(ByVal SearchText As String) As Boolean Implements IManagementApplet.StartSearch
        DoFilter(AggregateFields, SearchText)
        Return True
    End Function

    ' ======================================
    Private Sub SaveListViewState()
        With New ListViewState
            .SaveOrder(AggregateFields)
        End With
    End Sub

    Private Sub RestoreListViewState()
        Try
            ListViewState.RestoreOrder(AggregateFields)
        Catch
            'ignore error
        End Try
    End Sub

    Private Sub DoFilter(ByVal tree As ObjectListView, ByVal filterText As String)
        ' Matching ignores case and follows the current culture.
        DoFilter(tree, filterText, StringComparison.CurrentCultureIgnoreCase)
    End Sub

    Private Sub DoFilter(ByVal tree As ObjectListView, ByVal filterText As String, ByVal comparisonType As StringComparison)
        Dim filter As TextMatchFilter = Nothing
        ' Null or empty text leaves filter as Nothing, which clears both highlighting and
        ' ModelFilter so every row shows again.
        If String.IsNullOrEmpty(filterText) = False Then
            filter = New TextMatchFilter(tree, filterText, comparisonType)
        End If

        If filter Is Nothing Then
            tree.DefaultRenderer = Nothing
        Else
            'highlight all matches
            tree.DefaultRenderer = New HighlightTextRenderer(filter)

            tree.DefaultRenderer = New HighlightTextRenderer With {.Filter = filter, .UseGdiTextRendering = False}
        End If

        ' A first column with its own highlight renderer gets the same filter, so its matches are
        ' marked too.
        Dim r As HighlightTextRenderer = TryCast(tree.GetColumn(0).Renderer, HighlightTextRenderer)
        If (r IsNot Nothing) Then
            r.Filter = filter
        End If

        tree.ModelFilter = filter
    End Sub

    ' =====================================================
    Private Sub SelectComboBoxAggregationItemByName(ByVal pControl As ComboBox, ByVal ItemName As String)
        ' Selects the first item whose text matches exactly; the selection stays as it was when
        ' nothing matches.
        For i As Integer = 0 To pControl.Items.Count - 1
            If pControl.Items.Item(i).ToString() = ItemName Then
                pControl.SelectedIndex = i
                Return
            End If
        Next
    End Sub

    Private Sub ONLY_NUMERIC_TEXT(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Any key outside '0' to '9' is suppressed, and the check below then lets Backspace
        ' (Keys.Back, code 8) through.
        If Asc(e.KeyChar) < Asc("0") OrElse Asc(e.KeyChar) > Asc("9") Then
            e.Handled = True
        End If

        If Asc(e.KeyChar) = Keys.Back Then
            e.Handled = False
        End If
    End Sub

    Private Sub BanNonCharacters(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim chrSource() As Char = {e.KeyChar}
        ' Takes the low byte of the UTF-16 code unit, so characters up to U+00FF stay mostly
        ' unchanged, while U+0141 becomes Chr(&H41), which is "A".
        Dim chrencode As Char = Chr(System.Text.Encoding.Unicode.GetBytes(chrSource)(0))
        If (e.KeyChar <> chrencode) Then
            e.KeyChar = chrencode
        End If
    End Sub

    Private Function ReadAggregatedFields() As List(Of AggregateTemplateItem)

        Dim fields As New FieldsInfo
        Try
            ' For UI culture "de-DE" this looks for ConfigFiles\Aggregation_de-DE.xml first and
            ' falls back to Aggregation.xml; a load failure yields an empty list.
            Dim configFile As String = String.Format(System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "ConfigFiles", "Aggregation_{0}.xml"), Globalization.CultureInfo.CurrentUICulture.Name)
            If IO.File.Exists(configFile) = False Then
                configFile = Path.Combine(Application.StartupPath, "ConfigFiles", "Aggregation.xml")
            End If
            fields = Serializer.FromXMLFile(Of FieldsInfo)(fields, configFile)
        Catch
        End Try

        Dim items As New List(Of AggregateTemplateItem)
        For Each field As FieldInfo In fields.Fields
            ' The TemplateType value becomes each row's FlowField, which all the check-state and
            ' Yes/No lookups compare against m_checkedAggregatedFields.
            Dim T As New AggregateTemplateItem(field.Type)
            T.Description = field.Description
            T.DisplayName = field.Name
            T.TargetColumn = field.Type.ToString
            T.TargetColumnType = field.DataType
            items.Add(T)
        Next
        Return items
    End Function
    Private Sub Aggregation_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AggregateFields.SelectedIndexChanged
        Dim selectrow As AggregateTemplateItem = CType(Me.AggregateFields.SelectedObject, AggregateTemplateItem)
        If selectrow IsNot Nothing Then
            lbAggregationFieldInfo.Text = selectrow.Description
        Else
            lbAggregationFieldInfo.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Reads the current file again so that every setting other than the key fields and the flush
    ''' interval is written back unchanged.
    ''' </summary>
    Private Sub SaveAggregatorSettings()
        'load flowcollector config
        Dim lastconfig As String = GetConfigFile()
        Dim fallbackconfig As New FlowCollectorConfig
        Try
            ' A throw leaves the default config in place, and saving then writes a fresh file.
            fallbackconfig = Serializer.FromXMLFile(Of FlowCollectorConfig)(fallbackconfig, lastconfig)
        Catch
        End Try

        'create new options
        Dim Config As New StandaloneAggregatorConfiguration
        Try
            Config = Serializer.FromXML(Of StandaloneAggregatorConfiguration)(Config, fallbackconfig.AggregatorSpecialOptions)
        Catch
        End Try

        'clear current selection
        Config.AggregateKeyFields = New List(Of String)

        'add selected items
        For Each field As IPCollector.TemplateType In Me.m_checkedAggregatedFields
            ' Fields are written in the order of the working list: loaded keys first, then newly
            ' checked ones in the order they were ticked.
            Config.AggregateKeyFields.Add(field.ToString)
        Next

        'save config
        fallbackconfig.AggregatorSpecialOptions = Serializer.ToXML(Of StandaloneAggregatorConfiguration)(Config)
        ' The interval must parse as Int32. Empty, non-numeric or out-of-range text is shown to the
        ' user, after the aggregator options are built but before anything is written.
        Try
            ' Convert.ToInt32 accepts a sign and surrounding spaces, although the keypress filter
            ' only allows digits to be typed.
            fallbackconfig.DatabaseFlushInterval = Convert.ToInt32(txtDatabaseSaveInterval.Text)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return
        End Try

        ' g_IsChanged stays True when writing fails, so Hide will offer to save again.
        If Serializer.ToXMLFile(Of FlowCollectorConfig)(fallbackconfig, lastconfig) = False Then
            MessageBox.Show(String.Format(ResourceText.MsgBoxE_CouldnotSaveAggregatorConfig_s, lastconfig))
            Return
        End If

        'reload service
        ServiceInstallerAPI.ServiceSendSignal(String.Format("FlowCollector {0}", "ComponentSelected"), 129)
        ' The service is signalled after the file is written, and the flag is cleared only after
        ' that.
        g_IsChanged = False
    End Sub

    Private Sub FieldInfoChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        g_IsChanged = True
    End Sub

    Private Function ResolveAggregationString(ByVal xd As Xml.XmlDocument, ByVal xPathStr As String, ByVal defVal As Object) As Object
        ' The default's runtime type picks the conversion; a node that is missing or fails to
        ' convert returns defVal itself.
        Dim xNode As Xml.XmlNode = xd.SelectSingleNode(xPathStr)
        If xNode IsNot Nothing Then
            Try
                If defVal.GetType Is GetType(String) Then
                    Return xNode.InnerText
                ElseIf defVal.GetType Is GetType(Integer) Or defVal.GetType Is GetType(Long) Then
                    ' Integer and Long defaults both come back as Int32, so text such as
                    ' "5000000000" overflows and gives defVal.
                    Return Convert.ToInt32(xNode.InnerText)
                ElseIf defVal.GetType Is GetType(Boolean) Then
                    Return Convert.ToBoolean(xNode.InnerText)
                Else
                    Return xNode.InnerText
                End If
            Catch ex As Exception
                Return defVal
            End Try
        End If


        Return defVal
    End Function

    Private Function Aggregation_GetAspectDescription(ByVal rowObject As Object) As Object
        ' Shows the check state as Yes/No text in colChecked, read from the same list as the
        ' checkbox.
        Return If(m_checkedAggregatedFields.Contains(CType(rowObject, AggregateTemplateItem).FlowField), ResourceText.yes(), ResourceText.no())
    End Function

    Private Function checkedAggregatedFields_BooleanCheckStateGetter(ByVal rowObject As Object) As Boolean
        Return Me.m_checkedAggregatedFields.Contains(CType(rowObject, AggregateTemplateItem).FlowField)
    End Function

    Private Function checkedAggregatedFields_BooleanCheckStatePutter(ByVal rowObject As Object, ByVal newValue As Boolean) As Boolean
        If newValue Then
            ' Add does not check for an entry that is already there, and Remove below takes out
            ' only the first match.
            Me.m_checkedAggregatedFields.Add(CType(rowObject, AggregateTemplateItem).FlowField)
        Else
            Me.m_checkedAggregatedFields.Remove(CType(rowObject, AggregateTemplateItem).FlowField)
        End If
        Me.g_IsChanged = True
        ' Returning newValue tells the list view that the requested state was accepted.
        Return newValue
    End Function

End Class
