' Hosts a set of management applets in the right panel of a split container and switches between
' them through a tree of keyed nodes and a shared toolbar. On load, every applet is registered,
' hidden, docked and given this form as its host through Init, so it can add toolbar buttons and
' tree nodes. Each applet's CanProcess decides which keys it handles, and ShowApplet hides the
' current applet before showing the next. Toolbar clicks and search text go to the current applet.
' The splitter position is kept in a per-user registry key, and a timer with a random delay checks
' the stored configuration and may open the activation dialog.
Option Strict On
Option Explicit On


Imports QuataRo.Shared.Components.UI
Imports FlowCollector.Applets
Imports System.IO
Imports Microsoft.Win32

Public NotInheritable Class MainForm
    Implements IManagementHost

#Region "Fields"
    ''' <summary>
    ''' The applet last shown by ShowApplet; it is Nothing until the load handler selects the first
    ''' tree node and that selection shows an applet.
    ''' </summary>
    Private _currentApplet As IManagementApplet
    Private _collectorEditApplet As IPCollectorEdit
    Private _reportViewerApplet As ReportViewerApplet
    ''' <summary>
    ''' Fires once: its tick handler stops it before doing anything else.
    ''' </summary>
    Private _autoTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Filled on load; its order sets priority, because key lookups scan it from the start.
    ''' </summary>
    Private _applets As New List(Of IManagementApplet)
#End Region

    Public Sub New()
        InitializeComponent()
        ' Only these two applets are created here and added to the right panel; they join the
        ' others in _applets only on load.
        _collectorEditApplet = New IPCollectorEdit
        _splitContainer.Panel2.Controls.Add(_collectorEditApplet)
        _reportViewerApplet = New ReportViewerApplet
        _splitContainer.Panel2.Controls.Add(_reportViewerApplet)
        Try
            ' A failure to create the common folder only shows a message, so the form is still
            ' built.
            PathHelpers.EnsurePathExists(CollectorCommonPath.GetCollectorCommonFolder())
        Catch ex As Exception
            MessageBox.Show(String.Concat(ex.Message, ResourceStrings.GetString(1690996949), ex.TargetSite))
        End Try
    End Sub

#Region "Toolbar"

    Public Sub RemoveButton(ByVal name As String) Implements IManagementHost.RemoveButton
        ' Matches the item's Name, which AddButton sets from the name argument.
        _toolStripMain.Items.RemoveByKey(name)
    End Sub

    Public Sub AddButton(ByVal name As String, ByVal title As String, Optional ByVal buttonType As ManagementButtonTypeEnum = ManagementButtonTypeEnum.Button) Implements IManagementHost.AddButton
        If buttonType = ManagementButtonTypeEnum.Button OrElse buttonType = ManagementButtonTypeEnum.ButtonText Then
            ' The same name is both the resource key for the image and the item name that is later
            ' passed to ToolbarPressed.
            Dim sourceImage As Object = ImageResources.GetResourceManager().GetObject(name)
            Dim buttonImage As Image
            If sourceImage.GetType Is GetType(Icon) Then
                buttonImage = ConvertToImage(CType(sourceImage, Icon))
            Else
                buttonImage = CType(sourceImage, Image)
            End If

            Dim button As New ToolStripButton(title, buttonImage, AddressOf toolbarButton_Click, name)
            button.DisplayStyle = If(buttonType = ManagementButtonTypeEnum.ButtonText, ToolStripItemDisplayStyle.ImageAndText, ToolStripItemDisplayStyle.Image)

            ' Inserting at the separator's index keeps buttons in the order they were added, all
            ' left of the separator: with the separator at index 3, the first button goes to 3 and
            ' the separator moves to 4.
            _toolStripMain.Items.Insert(_toolStripMain.Items.IndexOf(_toolbarSeparator), button)

        ElseIf buttonType = ManagementButtonTypeEnum.Splitter Then
            ' Separators are appended at the end instead, so they land after _toolbarSeparator.
            _toolStripMain.Items.Add(New ToolStripSeparator With {.Name = name})
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Fixed answers; an unknown name gives an empty string, not Nothing.
    ''' </summary>
    Public Function GetOption(ByVal name As String) As Object Implements IManagementHost.GetOption
        Select Case name
            Case "DebugMode"
                Return "NO"
            Case "IPCollector"
                ' The collector service's default id (its configuration is <id>.v3.xml).
                Return "FlowCollector"
            Case Else
                Return String.Empty
        End Select
    End Function

    Public Sub SelectNode(ByVal name As String) Implements IManagementHost.SelectNode
        ' Unlike AfterSelect this does not stop at the first match, so every applet that accepts
        ' the name is shown in turn and the last one stays visible.
        If _currentApplet Is Nothing OrElse _currentApplet.CanHide Then
            For Each content In _applets
                If content.CanProcess(name) Then
                    ShowApplet(content, name)
                End If
            Next
        End If
    End Sub

    Private Sub ShowApplet(ByVal applet As IManagementApplet, ByVal key As String)
        If _currentApplet IsNot Nothing Then
            ' The old applet is told to hide before its control is made invisible, and the new one
            ' gets its key before it is made visible.
            _currentApplet.Hide()
            TryCast(_currentApplet, UserControl).Visible = False
        End If
        applet.Show(key)

        _currentApplet = applet
        TryCast(_currentApplet, UserControl).Visible = True

        ' Only top-level nodes are searched. Setting SelectedNode raises AfterSelect, which shows
        ' the same applet again; on that pass the tags are equal, so the loop ends there.
        If _treeMain.SelectedNode.Tag.ToString <> key Then
            Dim n As TreeNode
            For Each n In _treeMain.Nodes
                If n.Tag.ToString = key Then
                    _treeMain.SelectedNode = n
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The node's Tag is its key, so selecting it shows the applet that accepts the key; it goes
    ''' under that applet's top-level node. A caption in the third place (the log applet's) names it.
    ''' A key that no applet accepts gets no node.
    ''' </summary>
    Public Sub AddTreeSubitem(ByVal key As String, ByVal text As String, Optional ByVal parentKey As String = "") Implements IManagementHost.AddTreeSubitem
        ' The first applet in registration order that accepts the key owns the node.
        Dim owner As IManagementApplet = _applets.FirstOrDefault(Function(a) a.CanProcess(key))
        If owner Is Nothing Then Return
        Dim node As New TreeNode(If(parentKey = String.Empty, text, parentKey)) With {.Tag = key}
        ' The parent is the first top-level node whose tag the owner accepts; with none, the new
        ' node becomes top-level itself.
        Dim parent As TreeNode = _treeMain.Nodes.Cast(Of TreeNode)().FirstOrDefault(Function(n) owner.CanProcess(n.Tag.ToString))
        If parent Is Nothing Then
            _treeMain.Nodes.Add(node)
        Else
            parent.Nodes.Add(node)
            parent.Expand()
        End If
    End Sub

    Private Function ConvertToImage(ByVal sourceIcon As Icon) As Image
        ' Goes through a GDI bitmap handle to get an Image from the icon.
        Return Image.FromHbitmap(sourceIcon.ToBitmap.GetHbitmap())
    End Function

#Region "Menu Handlers"

    Private Sub _mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Closing needs a Yes answer to the confirmation prompt.
        If MessageBox.Show(UiStrings.GetResourceString23(), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Close()
        End If
    End Sub

    Private Sub _mnuOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim options As New OptionsDialog(String.Empty)
        options.ShowDialog(Me)
    End Sub

    Private Sub _mnuHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The help file is picked by UI language, so a de-DE culture looks for "de.help.chm"
        ' beside the executable; if that file is absent, a message is shown.
        Dim filename As String = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), _
                                                 System.Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName + ".help.chm")
        If File.Exists(filename) Then
            System.Diagnostics.Process.Start(filename)
        Else
            MessageBox.Show(UiStrings.GetResourceString18())
        End If
    End Sub


#End Region

#Region "Form"

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        _toolStripMain.Renderer = New ToolbarRenderer
        ' Registration order is scan order for SelectNode, AfterSelect and AddTreeSubitem.
        _applets.Add(_servicesController)
        _applets.Add(_collectorEditApplet)
        _applets.Add(_logView)
        _applets.Add(_aggregatorApplet)
        _applets.Add(_storageSettingsApplet)
        _applets.Add(_reportViewerApplet)

        For Each content In _applets
            TryCast(content, UserControl).Dock = DockStyle.Fill
            TryCast(content, UserControl).Visible = False
            ' Each applet is hidden and docked before Init, so whatever it adds during Init
            ' appears before any applet is shown.
            content.Init(Me)
        Next
        ' Selecting the first node raises AfterSelect, which shows the first applet.
        _treeMain.SelectedNode = _treeMain.Nodes.Item(0)

        ' helpers
        Dim searchCue As New CueProvider
        searchCue.SetCueText(_toolstripSearch.TextBox, UiStrings.GetResourceString26())
        ' Mono sizes a tool strip text box by its text, so it is given a minimum width.
        _toolstripSearch.TextBox.MinimumSize = New Size(160, 0)

        Try
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(ResourceStrings.GetString(1690996872), False)
                ' If the key is absent, OpenSubKey returns Nothing and GetValue throws; the empty
                ' Catch then keeps the designer's distance. A missing value also keeps the current
                ' distance as its default.
                _splitContainer.SplitterDistance = (Convert.ToInt32(key.GetValue(ResourceStrings.GetString(1690997108), _splitContainer.SplitterDistance)))
            End Using
        Catch
        End Try
        _toolbarRelayAdmin.Visible = False

        ' init timer
        _autoTimer = New System.Windows.Forms.Timer
        ' NextDouble is in [0, 1), so the delay is 0 to 9999 ms once Fix drops the fraction.
        _autoTimer.Interval = CInt(Fix(New Random().NextDouble * 10000))
        AddHandler _autoTimer.Tick, AddressOf timerOnTick
        _autoTimer.Start()
    End Sub

    Private Sub timerOnTick(ByVal sender As Object, ByVal e As EventArgs)
        _autoTimer.Stop()
        Try
            Dim cache As New ConfigurationStore
            cache.LoadFromDisk(String.Empty)
            ' A nonzero section value opens the activation dialog, as does any failure to load or
            ' convert; only zero skips it.
            If CInt(cache.GetConfigSection()) <> 0 Then
                _activate_Click(Nothing, New EventArgs)
            End If
        Catch
            _activate_Click(Nothing, New EventArgs)
        End Try
    End Sub

    Private Sub toolbarButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender's Name is the name given to AddButton, so the applet receives its own button
        ' key.
        _currentApplet.ToolbarPressed(CType(sender, ToolStripItem).Name)
    End Sub

    Private Sub textSearch_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        _currentApplet.StartSearch(_toolstripSearch.Text)
    End Sub

    Private Sub _treeMain_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' If the current applet refuses to hide, nothing switches, while the tree still shows the
        ' new node as selected.
        If _currentApplet Is Nothing OrElse _currentApplet.CanHide Then
            For Each content In _applets
                ' Stops at the first applet that accepts the tag, unlike SelectNode.
                If content.CanProcess(e.Node.Tag.ToString) Then
                    ShowApplet(content, e.Node.Tag.ToString)
                    Return
                End If
            Next
        End If
    End Sub

    Private Sub _activate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The dialog is pointed at the default configuration file, the same store the timer reads.
        Dim dlg As New ActivationForm(ResourceStrings.GetString(1690997058), ConfigurationStore.GetDefaultFileName(), String.Empty)
        dlg.ShowDialog()
    End Sub

    Private Sub _about_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dlg As New AboutBox
        dlg.ShowDialog()
    End Sub

    Private Sub _history_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Diagnostics.Process.Start("http://www.vendor.example/clients/Files/Forms/AllItems.aspx?RootFolder=%2fclients%2fFiles%2fAnnouncements%2fCollector%2fMulticolect%2f&FolderCTID=&View=%7b2AC9C9D2-8ECC-4401-95AE-9BBFEF1CB5B4%7d")
    End Sub

#End Region

    ''' <summary>
    ''' Saves the splitter distance under the same key and value name that the load handler reads,
    ''' so the next start restores it.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Try
            ' The key is created when absent. If writing fails, nothing is saved and closing goes
            ' on.
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(ResourceStrings.GetString(1690996872))
                key.SetValue(ResourceStrings.GetString(1690997108), _splitContainer.SplitterDistance)
            End Using
        Catch
        End Try
    End Sub

End Class
