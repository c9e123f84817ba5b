' Hosts the IPCollector flow-collector settings page inside a management framework: the host calls
' Init once, then Show and Hide as the page is entered and left, and routes toolbar, search and
' key queries to it. LoadData reads the service's XML configuration into the form, and SaveData
' reads it again, overlays the form's values and writes it back, then signals the Windows service.
' Edits set m_Modified, which Hide uses to offer a save and which every load and every successful
' save reset. m_Service picks both the configuration file name and the service name
' "IPCollectorV5.<m_Service>".
Imports QuataRo.Shared.Components
Imports IPCollector

'Methods defined in this section are intended to be consumed by the
'management framework.
Partial Public Class IPCollectorEdit
  Implements IManagementApplet

  Private m_ManagementHost As IManagementHost

  ''' <summary>
  ''' m_Service stays "IPCollector" unless the host supplies an "IPCollector" option, and SaveData's
  ''' aggregate type depends on that exact value; m_FlowSources is a typed wrapper over the
  ''' FlowSources list used to read its model objects.
  ''' </summary>
  Dim m_MCID As String, _
      m_Modified As Boolean = False, _
      m_WConnection As SqlClient.SqlConnectionStringBuilder, _
      m_FlowSources As BrightIdeasSoftware.TypedObjectListView(Of FlowSource), _
      m_Service As String = "IPCollector"

  Public Sub Init(ByVal pSettings As IManagementHost) Implements IManagementApplet.Init

    ' Each step sits in its own Try, so a host that throws on one option still gets the list
    ' wrapper and the folder created below.
    Try
      m_ManagementHost = pSettings
      m_MCID = m_ManagementHost.GetOption("MCID")
      m_ManagementHost.AddTreeSubitem("", ResourceText.IPCOLLECTOR_TREE_TEXT, "")
    Catch ex As Exception
    End Try

    Try
      m_Service = m_ManagementHost.GetOption("IPCollector")
    Catch ex As Exception
    End Try

    m_FlowSources = New BrightIdeasSoftware.TypedObjectListView(Of FlowSource)(Me.FlowSources)

    Try
      ' CreateDirectory does nothing if the folder exists, so repeated Init calls are harmless.
      System.IO.Directory.CreateDirectory(System.IO.Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder(), "IPCollectorV5"))
    Catch
    End Try

  End Sub

  Public Function ItemClick(ByVal Key As String) As Boolean Implements IManagementApplet.ItemClick

    Return False

  End Function

  Private m_MenuKey As String

  Public Function PopupMenu(ByVal Key As String) As Boolean Implements IManagementApplet.PopupMenu

    m_MenuKey = Key

    Return False

  End Function

  Public Function ToolbarPressed(ByVal Key As String) As Boolean Implements IManagementApplet.ToolbarPressed

    ' NODE_RELOADCERT, the button Show labels with the reload-config text, writes the form out and
    ' signals the service, while NODE_SAVE rereads the file; any other key returns False so the
    ' host can handle it.
    Select Case UCase(Key)
      Case "NODE_SAVE"
        LoadData()
      Case "NODE_RELOADCERT"
        SaveData()
      Case Else
        Return False
    End Select

    Return True

  End Function

  Public Function TreeAfterLabelEdit(ByVal Key As String, ByRef Cancel As Integer, ByVal NewString As String) As Boolean

    Return False

  End Function

  Public Function TreeBeforeLabelEdit(ByVal Key As String, ByVal Cancel As String) As Boolean

    Return False

  End Function

  'The following functions shouldn't be modified, as they are generic.
  Public Function IsSearchSupported() As Boolean Implements IManagementApplet.IsSearchSupported
    Return True
  End Function

  Public Function StartSearch(ByVal SearchText As String) As Boolean Implements IManagementApplet.StartSearch
    SetFilter(Me.FlowSources, SearchText)
    Return True
  End Function

  Public Function CanProcess(ByVal Key As String) As Boolean Implements IManagementApplet.CanProcess
    ' Matches any key beginning with "IPFIX", including "IPFIX" alone.
    Return Key Like "IPFIX*"
  End Function

  Public Function CanHide() As Boolean Implements IManagementApplet.CanHide
    Return True
  End Function

  Public Function Show(ByVal Key As String) As Boolean Implements IManagementApplet.Show

    Try
      With m_ManagementHost
        .AddButton("NODE_SAVE", String.Empty, ManagementButtonTypeEnum.Splitter)
        .AddButton("NODE_RELOADCERT", ResourceText.RELOAD_CONFIG, ManagementButtonTypeEnum.ButtonText)
        ' Fills the page each time it is shown, so unsaved edits from an earlier visit are
        ' discarded.
        LoadData()
      End With
    Catch ex As Exception
      MsgBox(ex.ToString())
    End Try

    Return True

  End Function

  Private Function Hide() As Boolean Implements IManagementApplet.Hide

    ' The timer is only running after a start request; stopping it here keeps its Tick from
    ' touching the page after it has been left.
    tmrRefreshService.Stop()
    If m_Modified AndAlso MessageBox.Show(ResourceText.SaveChanges, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
      SaveData()
    End If
    ' Removes the two buttons Show added, so the next Show does not duplicate them.
    m_ManagementHost.RemoveButton("NODE_SAVE")
    m_ManagementHost.RemoveButton("NODE_RELOADCERT")
    Return True

  End Function

  Private Sub SetFilter(ByVal listView As BrightIdeasSoftware.ObjectListView, ByVal s As String)
    SetFilter(listView, s, StringComparison.CurrentCultureIgnoreCase)
  End Sub

  Private Sub SetFilter(ByVal listView As BrightIdeasSoftware.ObjectListView, ByVal s As String, ByVal dt As StringComparison)

    Dim filter As BrightIdeasSoftware.TextMatchFilter = Nothing

    ' An empty or null search text leaves filter as Nothing, which clears the renderer, column 0's
    ' filter and the model filter, showing every row again.
    If Not String.IsNullOrEmpty(s) Then
      filter = New BrightIdeasSoftware.TextMatchFilter(listView, s, dt)
    End If

    If filter Is Nothing Then
      listView.DefaultRenderer = Nothing
    Else
      listView.DefaultRenderer = New BrightIdeasSoftware.HighlightTextRenderer(filter)
      ' This is the renderer left in place: it highlights filter matches using GDI+ rather than
      ' GDI text drawing.
      listView.DefaultRenderer = New BrightIdeasSoftware.HighlightTextRenderer() With _
      {.Filter = filter, .UseGdiTextRendering = False}
    End If

    ' Column 0 may carry its own highlight renderer that overrides the default one, so its filter
    ' is kept in step too.
    Dim htr As BrightIdeasSoftware.HighlightTextRenderer = _
     TryCast(listView.GetColumn(0).Renderer, BrightIdeasSoftware.HighlightTextRenderer)
    If htr IsNot Nothing Then
      htr.Filter = filter
    End If

    listView.ModelFilter = filter

  End Sub

#Region "Private Methods"

  Private Sub SelectComboValue(ByVal ObjCombo As ComboBox, ByVal sValue As String)

    Dim i As Integer
    ' Selects the first item whose text equals sValue; with no match the current selection is left
    ' unchanged.
    For i = 0 To ObjCombo.Items.Count - 1
      If ObjCombo.Items.Item(i).ToString = sValue Then
        ObjCombo.SelectedIndex = i
        Exit Sub
      End If
    Next i

  End Sub

  Private Function GetConfigFile() As String

    ' Each service instance has its own file, the one the service reads; with the default name
    ' this gives "IPCollector.v3.xml".
    Return String.Format("{0}.v3.xml", Me.m_Service)

  End Function

  ''' <summary>
  ''' Fills the form from the service's configuration file (defaults when it can't be read).
  ''' </summary>
  Private Sub LoadData()

    Dim oMng As New FlowCollectorConfig
    Dim edits As Control() = {txtPort, txtLogsFolder, txtMaxLogSize, cmbLogLevel, cmbCompressionMode, cmbNewLogPeriod}
    Try
      ' If the file is missing or unreadable the exception is swallowed and oMng keeps the
      ' defaults of a new FlowCollectorConfig.
      oMng = SerializeExtensions.Serializer.FromXMLFile(Of FlowCollectorConfig)(oMng, _
        System.IO.Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder, GetConfigFile()))
    Catch
    End Try

    Try
      ' A malformed stored connection string falls back to an empty builder, so m_WConnection is
      ' never Nothing after a load.
      m_WConnection = New SqlClient.SqlConnectionStringBuilder(oMng.ConnectionString)
    Catch
      m_WConnection = New SqlClient.SqlConnectionStringBuilder()
    End Try

    ' Removing before adding keeps exactly one OnlyNum handler per box even though LoadData runs
    ' on every Show and reload.
    RemoveHandler txtPort.KeyPress, AddressOf OnlyNum
    RemoveHandler txtMaxLogSize.KeyPress, AddressOf OnlyNum
    AddHandler txtPort.KeyPress, AddressOf OnlyNum
    AddHandler txtMaxLogSize.KeyPress, AddressOf OnlyNum
    ' Change handlers are detached while the controls are filled so that loading does not mark the
    ' page modified; they are reattached at the end.
    RemoveHandler chkRespectTimeZone.CheckedChanged, AddressOf ControlModified
    For Each c As Control In edits
      RemoveHandler c.TextChanged, AddressOf ControlModified
    Next

    txtPort.Text = oMng.Ports
    txtLogsFolder.Text = oMng.BinLogPath
    ' The file holds bytes and the box shows megabytes: 10485760 bytes shows as "10", 5242880 as
    ' "5"; invariant culture keeps a dot as the decimal mark.
    txtMaxLogSize.Text = (oMng.MaxBinFileSize / 1024 / 1024).ToString(Globalization.CultureInfo.InvariantCulture)
    ' Each combo is bound to every value of the property's own enum type before the stored value
    ' is selected.
    cmbLogLevel.DataSource = [Enum].GetValues(oMng.LogLevel.GetType())
    cmbLogLevel.SelectedItem = oMng.LogLevel
    cmbCompressionMode.DataSource = [Enum].GetValues(oMng.CompressionMode.GetType())
    cmbCompressionMode.SelectedItem = oMng.CompressionMode
    cmbNewLogPeriod.DataSource = [Enum].GetValues(oMng.NewLogPeriod.GetType())
    cmbNewLogPeriod.SelectedItem = oMng.NewLogPeriod
    chkRespectTimeZone.Checked = oMng.RespectTimeZone
    FlowSources.SetObjects(oMng.FlowSources)

    RefreshServiceInfo()
    TestConnection()

    AddHandler chkRespectTimeZone.CheckedChanged, AddressOf ControlModified
    For Each c As Control In edits
      AddHandler c.TextChanged, AddressOf ControlModified
    Next
    m_Modified = False

  End Sub

  Private Sub SaveData()

    Dim sConfigPath As String = System.IO.Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder, GetConfigFile())

    Dim oMng As New FlowCollectorConfig

    Try
      ' The file is reread so that any setting the form does not edit keeps its stored value
      ' instead of a default.
      oMng = SerializeExtensions.Serializer.FromXMLFile( _
        Of FlowCollectorConfig)(oMng, sConfigPath)
    Catch
    End Try

    oMng.Ports = Me.txtPort.Text
    oMng.BinLogPath = Me.txtLogsFolder.Text
    oMng.TextLogPath = Me.txtLogsFolder.Text

    ' Only the default service name gets database aggregation; any other configured service name
    ' gets binary aggregation.
    If m_Service = "IPCollector" Then
      oMng.AggregateType = FlowCollectorConfig.AggregatorTypeEnum.DBAggregate
    Else
      oMng.AggregateType = FlowCollectorConfig.AggregatorTypeEnum.BinAggregate
    End If

    ' Val reads the leading number, so "2.5" gives 2.5 × 1024 × 1024 = 2621440 bytes, and an empty
    ' or non-numeric box gives 0.
    oMng.MaxBinFileSize = CLng(Val(Me.txtMaxLogSize.Text) * 1024 * 1024)
    oMng.ConnectionString = Me.m_WConnection.ConnectionString
    oMng.LogLevel = cmbLogLevel.SelectedValue
    oMng.CompressionMode = cmbCompressionMode.SelectedItem
    oMng.NewLogPeriod = cmbNewLogPeriod.SelectedItem
    oMng.RespectTimeZone = chkRespectTimeZone.Checked

    ' The list is rebuilt from the list view so removed, added and edited sources all reach the
    ' file in on-screen order.
    oMng.FlowSources = New List(Of FlowSource)

    For Each s As FlowSource In m_FlowSources.Objects
      oMng.FlowSources.Add(s)
    Next

    ' On a failed write the method returns before signalling the service and leaves m_Modified
    ' set, so Hide will still offer to save.
    If Not SerializeExtensions.Serializer.ToXMLFile(oMng, sConfigPath) Then
      MessageBox.Show(String.Format("", "IPCollector"))
      Exit Sub
    End If

    ' Sends a custom control code to the running service after the file is written, so it acts on
    ' the new file.
    ServiceInstallerAPI.ServiceSendSignal(String.Format("IPCollectorV5.{0}", Me.m_Service), &H81)

    m_Modified = False

  End Sub

  Private Sub ControlModified(ByVal sender As Object, ByVal e As System.EventArgs)

    m_Modified = True

  End Sub

  Private Function DeserializeConfigItem(ByVal doc As System.Xml.XmlDocument, ByVal node As String, _
      ByVal DefaultValue As Object) As Object

    Dim option_node As System.Xml.XmlNode

    option_node = doc.SelectSingleNode(node)

    If Not option_node Is Nothing Then

      Try
        ' The type of DefaultValue picks the conversion; a text that can't be converted, or a
        ' Nothing default, lands in the Catch and returns DefaultValue.
        If DefaultValue.GetType Is GetType(String) Then
          Return option_node.InnerText
        ElseIf DefaultValue.GetType Is GetType(Integer) Or DefaultValue.GetType Is GetType(Int64) Then
          ' Int64 defaults are still converted with ToInt32, so a stored value above 2147483647
          ' overflows and yields the default.
          Return Convert.ToInt32(option_node.InnerText)
        ElseIf DefaultValue.GetType Is GetType(Boolean) Then
          Return Convert.ToBoolean(option_node.InnerText)
        Else
          Return option_node.InnerText
        End If
      Catch ex As Exception
        Return DefaultValue
      End Try

    Else
      Return DefaultValue
    End If

  End Function

  Private Sub OnlyNum(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

    ' Character codes 48 to 57 are the digits 0 to 9; anything else, such as "a" (97) or "-" (45),
    ' is swallowed.
    If Asc(e.KeyChar) < 48 OrElse Asc(e.KeyChar) > 57 Then
      e.Handled = True
    End If

    ' Backspace and the dot are re-allowed after the digit test, so "." (46) is accepted for
    ' fractional sizes like "2.5".
    If Asc(e.KeyChar) = Keys.Back Then e.Handled = False
    If CStr(e.KeyChar) = "." Then e.Handled = False

  End Sub

  Private Sub txtLogsFolder_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
    Handles txtLogsFolder.KeyPress

    Dim enc As Text.Encoding = System.Text.Encoding.Unicode
    Dim strChar As Char() = New Char(0) {}
    strChar(0) = e.KeyChar
    ' Round-trips the typed character through UTF-16; a character that can't be encoded alone,
    ' such as a lone surrogate half, comes back as the encoder's replacement character.
    Dim decodedChar As Char = enc.GetChars(enc.GetBytes(strChar))(0)

    If e.KeyChar <> decodedChar Then e.KeyChar = decodedChar

  End Sub

  Private Sub BtnBrowse_Event(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmdBrowse.Click

    Dim BrowseDialog As New FolderBrowserDialog
    Dim dlgResult As DialogResult

    ' Starts the dialog at the folder already typed in the box.
    BrowseDialog.SelectedPath = txtLogsFolder.Text

    BrowseDialog.ShowNewFolderButton = True
    dlgResult = BrowseDialog.ShowDialog()

    If dlgResult = Windows.Forms.DialogResult.OK Then

      txtLogsFolder.Text = BrowseDialog.SelectedPath

    End If

  End Sub

  Private Sub RefreshServiceInfo()

    ' Any status other than Running, including pending states, shows the not-running text with its
    ' links.
    Select Case ServiceInstallerAPI.ServiceStatus(String.Format("IPCollectorV5.{0}", Me.m_Service))
      Case System.ServiceProcess.ServiceControllerStatus.Running
        QuataRo.Shared.Components.Helpers.LinkTextBuilder.SetLinkText(lblSvcTip, ResourceText.IPCOLLECTOR_SERVICE_TEXT_RUNNING)
        picInfo2.Image = ImageResources.alert
      Case Else
        QuataRo.Shared.Components.Helpers.LinkTextBuilder.SetLinkText(lblSvcTip, ResourceText.IPCOLLECTOR_SERVICE_TEXT)
        picInfo2.Image = ImageResources.emotion_sad
    End Select

  End Sub

  Private Sub DisplayServiceInfo(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
    Handles lblSvcTip.LinkClicked

    Dim linkData As String = e.Link.LinkData.ToString()

    Select Case linkData

      Case "NodeHelp"
        ' The service name is appended directly to the node path.
        m_ManagementHost.SelectNode("HLP_IPCollector" & Me.m_Service)

      Case "StartService"
        ' The link stays disabled until the timer's first Tick, which re-enables it and rereads
        ' the status once.
        lblSvcTip.Enabled = False
        QuataRo.Shared.Components.ServiceInstallerAPI.StartService(String.Format("IPCollectorV5.{0}", Me.m_Service))
        tmrRefreshService.Start()

      Case "ConfigureService"
        m_ManagementHost.SelectNode("Settings/Collector Services" & Me.m_Service)

    End Select

  End Sub

  Private Sub TmrRefreshService_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles tmrRefreshService.Tick

    tmrRefreshService.Stop()
    lblSvcTip.Enabled = True
    RefreshServiceInfo()

  End Sub

  Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click, AddToolStripMenuItem.Click

    Dim oExporter As New FlowSource
    oExporter.Address = "0.0.0.0"
    oExporter.Description = String.Empty
    oExporter.IsActive = True

    Dim oExporterEdit As New frmExporterEdit
    oExporterEdit.txtAddress.DataSource = oExporter

    If oExporterEdit.ShowDialog() = Windows.Forms.DialogResult.OK Then

      Me.FlowSources.AddObject(oExporter)
      Me.FlowSources.SelectObject(oExporter)

    End If

    m_Modified = True

  End Sub

  Private Sub cmdRemove_Click(sender As Object, e As EventArgs) Handles cmdRemove.Click, RemoveToolStripMenuItem.Click

    If Me.FlowSources.SelectedObjects.Count > 0 Then Me.FlowSources.RemoveObjects(Me.FlowSources.SelectedObjects)

    m_Modified = True

  End Sub

  Private Sub OpenEditFlowSource()

    ' Editing needs exactly one selected row; the dialog works on a copy so a cancelled edit
    ' leaves the listed object untouched.
    If Me.FlowSources.SelectedObjects.Count = 1 Then

      Dim oExporter As FlowSource = m_FlowSources.SelectedObject

      Dim oExporterEdited As New FlowSource
      oExporterEdited.Address = oExporter.Address
      oExporterEdited.Description = oExporter.Description
      oExporterEdited.IsActive = oExporter.IsActive
      Dim oExporterEdit As New frmExporterEdit
      oExporterEdit.txtAddress.DataSource = oExporterEdited

      If oExporterEdit.ShowDialog() = Windows.Forms.DialogResult.OK Then

        oExporter.Address = oExporterEdited.Address
        oExporter.Description = oExporterEdited.Description
        oExporter.IsActive = oExporterEdited.IsActive
        Me.FlowSources.RefreshObject(oExporter)
        m_Modified = True

      End If

    End If

  End Sub

  Private Sub FlowSources_DoubleClick(sender As Object, e As EventArgs) Handles FlowSources.DoubleClick, EditToolStripMenuItem.Click

    OpenEditFlowSource()

  End Sub

  Private Sub FlowSources_SelectionChanged(sender As Object, e As EventArgs) Handles FlowSources.SelectionChanged

    ' Remove is enabled only while at least one row is selected.
    Me.cmdRemove.Enabled = Me.FlowSources.SelectedObjects.Count > 0

  End Sub

  Private Sub FlowSources_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles FlowSources.ItemChecked

    m_Modified = True

  End Sub

  Private Sub FlowSources_KeyPress(sender As Object, e As KeyPressEventArgs) Handles FlowSources.KeyPress

    If e.KeyChar = ChrW(Keys.Enter) Then
      OpenEditFlowSource()
    End If

  End Sub

#End Region

#Region "Database"

  Private Sub lnkConfigure_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkConfigureSQL.LinkClicked

    Dim Login As New SQLLogin
    Login.AutoConnectVisible = False

    Login.DriverVisible = False

    Login.InitTariscopeLanguage()

    With m_WConnection

      ' A connection with no user name is treated as Windows authentication before the dialog
      ' opens.
      .IntegratedSecurity = .UserID.Length = 0

      Try
        ' If the dialog rejects the current string, it opens blank instead.
        Login.Create(.ConnectionString)
      Catch
        Login.Create(String.Empty)
      End Try

    End With

    Login.SavePassword = True
    Login.SavePasswordVisible = False

    If Login.ShowDialog() = Windows.Forms.DialogResult.OK Then

      m_WConnection.ConnectionString = Login.ConnectionString

      m_Modified = True

    End If

    Login.Dispose()

    ' Keeps a stale user name out of the saved string once Windows authentication is chosen.
    If m_WConnection.IntegratedSecurity Then m_WConnection.UserID = String.Empty

    TestConnection()

  End Sub

  Private Sub TestConnection()

    ' Only shows the builder's database, user and server in the read-only boxes; no connection to
    ' the server is opened.
    txtDatabaseName.Text = m_WConnection.InitialCatalog
    txtUserName.Text = m_WConnection.UserID
    txtSQLServerName.Text = m_WConnection.DataSource

  End Sub

#End Region

End Class
