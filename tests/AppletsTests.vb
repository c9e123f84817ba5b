Imports System.IO
Imports System.Reflection
Imports System.ServiceProcess
Imports System.Threading
Imports FlowCollector.Applets
Imports IPCollector
Imports QuataRo.Shared.Components

Public Class AppletsTests
    Implements IDisposable

    ''' <summary>A host as MainForm is one: options it doesn't know are empty.</summary>
    Private Class Host
        Implements IManagementHost
        Public ReadOnly Buttons As New List(Of String)
        Public ReadOnly Options As New Dictionary(Of String, Object)
        Public Selected As String

        Public Sub AddButton(Key As String, Text As String, Optional Buttontype As ManagementButtonTypeEnum = ManagementButtonTypeEnum.Button) Implements IManagementHost.AddButton
            Buttons.Add(Key)
        End Sub
        Public Sub RemoveButton(Key As String) Implements IManagementHost.RemoveButton
            Buttons.Remove(Key)
        End Sub
        Public Function GetOption(key As String) As Object Implements IManagementHost.GetOption
            Return If(Options.ContainsKey(key), Options(key), String.Empty)
        End Function
        Public Sub SelectNode(key As String) Implements IManagementHost.SelectNode
            Selected = key
        End Sub
        Public Sub AddTreeSubitem(Key As String, Text As String, Optional ParentKey As String = "") Implements IManagementHost.AddTreeSubitem
        End Sub
    End Class

    Private Shared _ui As Form
    Private Shared ReadOnly Dialogs As New List(Of Form)

    ''' <summary>Ends the UI thread after each test, so no message loop outlives the class.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _ui IsNot Nothing Then _ui.Invoke(Sub() _ui.Close())
        _ui = Nothing
    End Sub

    ''' <summary>Runs the action on one UI thread shared by these tests.</summary>
    Private Shared Sub OnUi(action As Action)
        If _ui Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim t As New Thread(Sub()
                                    _ui = New Form With {.ShowInTaskbar = False, .Size = New Size(600, 600)}
                                    AddHandler _ui.Shown, Sub() ready.Set()
                                    Application.Run(_ui)
                                End Sub) With {.IsBackground = True}
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            ready.WaitOne()
        End If
        Dim err As Exception = Nothing
        _ui.Invoke(Sub()
                       Try
                           action()
                       Catch ex As Exception
                           err = ex
                       End Try
                   End Sub)
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    ''' <summary>Runs the action; each modal dialog it opens is handed to answer, then closed.</summary>
    Private Shared Sub WithDialogs(answer As Action(Of Form), action As Action)
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal AndAlso Not Dialogs.Contains(f) Then
                                           Dialogs.Add(f)
                                           answer(f)
                                       End If
                                   Next
                               End Sub
        Dialogs.Clear()
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    Private Shared Function Answer(result As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = result
    End Function

    Private Shared Sub Click(link As LinkLabel)
        link.GetType().GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
    End Sub

    Private Shared Function TypeKey(box As TextBox, c As Char) As KeyPressEventArgs
        Dim e As New KeyPressEventArgs(c)
        box.GetType().GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {e})
        Return e
    End Function

    Private Shared Function WaitFor(check As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 50
            Dim ok As Boolean
            OnUi(Sub() ok = check())
            If ok Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>Puts the sc stand-in on PATH with an empty services folder.</summary>
    Private Shared Sub UseScStandIn()
        Dim sc As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/sc"))
        Environment.SetEnvironmentVariable("PATH", sc & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Dim services As String = Path.Combine(Path.GetTempPath(), "applets-tests-sc")
        If Directory.Exists(services) Then Directory.Delete(services, True)
        Environment.SetEnvironmentVariable("SC_SERVICES", services)
    End Sub

    Private Shared Function ConfigFile(service As String) As String
        Return Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder(), service & ".v3.xml")
    End Function

    ' G2: the services applet shows state and account, installs and uninstalls through sc.
    <Fact>
    Public Sub ServicesAppletInstallsThroughSc()
        UseScStandIn()
        Dim host As New Host
        Dim applet As ServicesController = Nothing
        ' The FLOWCOLLECT branch: its service name and exe path are hidden ids.
        Dim service As String = StringTable.GetString(1695751640)
        OnUi(Sub()
                 applet = New ServicesController
                 _ui.Controls.Add(applet)
                 applet.Init(host)
                 Assert.True(applet.CanProcess(StringTable.GetString(1695753927)))
                 applet.Show(StringTable.GetString(1695753927))
                 Assert.True(applet.Panel1.Visible)
                 Assert.False(applet.lnkRestartProcess.Visible)
                 Assert.Equal("Not installed", applet.lblState.Text)
                 Click(applet.lnkInstall)
             End Sub)
        Assert.Equal(ServiceControllerStatus.Stopped, ServiceInstallerAPI.ServiceStatus(service))
        Assert.True(WaitFor(Function() applet.lblState.Text = "Stopped" AndAlso applet.txtUserAccount.Text = "LocalSystem"))
        OnUi(Sub()
                 Assert.Equal("Uninstall", applet.lnkInstall.Text)
                 ' The hidden exe path names no file, so starting fails with sc's message.
                 WithDialogs(Sub(f) f.Close(), Sub() Click(applet.lnkStart))
                 Assert.Single(Dialogs)
                 WithDialogs(Answer(DialogResult.Yes), Sub() Click(applet.lnkInstall))
                 Assert.False(ServiceInstallerAPI.IsServiceInstalled(service))
                 ' An account entered instead of the system account is the one installed.
                 applet.chkSystemAccount.Checked = False
                 applet.txtUserAccount.Text = "flowuser"
                 applet.txtUserPassword.Text = "pw"
                 Click(applet.lnkInstall)
                 Assert.Equal("flowuser", ServiceInstallerAPI.GetServiceUsername(service))
                 ServiceInstallerAPI.UnInstallService(service)
                 CType(applet, IManagementApplet).Hide()
                 Assert.False(applet.tmrRefreshStatus.Enabled)
                 _ui.Controls.Remove(applet)
             End Sub)
    End Sub

    ' G3: the log viewer shows and follows the log the services applet links to, clears it after
    ' asking, finds text; a log in a missing folder shows the code's message.
    <Fact>
    Public Sub LogViewerFollowsAndClearsTheServiceLog()
        UseScStandIn()
        Dim host As New Host
        host.Options(OptionKeys.ServiceBaseName) = "no-such-folder/x"
        Dim applet As ServicesLogEdit = Nothing
        OnUi(Sub()
                 Dim services As New ServicesController
                 services.Init(host)
                 services.Show(StringTable.GetString(1695753927))
                 Click(services.lnkShowLog)
                 CType(services, IManagementApplet).Hide()
             End Sub)
        ' Without a profile the node key is the log's base name.
        Dim key As String = host.Selected
        Dim folder As String = CollectorCommonPath.GetCollectorCommonFolder()
        Directory.CreateDirectory(folder)
        Dim log As String = Path.Combine(folder, key & ProtocolLogKeys.LogFileTypeTag)
        File.WriteAllText(log, "line one" & vbLf)
        OnUi(Sub()
                 applet = New ServicesLogEdit
                 _ui.Controls.Add(applet)
                 applet.Init(host)
                 Assert.True(applet.CanProcess(key))
                 applet.Show(key)
                 Assert.Contains("line one", applet.txtLog.Text)
                 Assert.Contains(ToolbarKeys.ClearLog, host.Buttons)
             End Sub)
        File.AppendAllText(log, "line two" & vbLf)
        Assert.True(WaitFor(Function() applet.txtLog.Text.Contains("line two")))
        OnUi(Sub()
                 Assert.DoesNotContain(vbNullChar, applet.txtLog.Text)
                 applet.StartSearch("line")
                 Assert.Equal(applet.txtLog.Text.LastIndexOf("line"), applet.txtLog.SelectionStart)
                 Assert.Equal("line", applet.txtLog.SelectedText)
                 WithDialogs(Answer(DialogResult.Yes), Sub() applet.ToolbarPressed(ToolbarKeys.ClearLog))
                 Assert.Single(Dialogs)
                 Assert.EndsWith("Log cleared." & vbCrLf, File.ReadAllText(log))
                 Assert.DoesNotContain("line one", applet.txtLog.Text)
                 applet.mnuPopupFind.PerformClick()
                 Assert.Contains(Application.OpenForms.Cast(Of Form), Function(f) f.GetType().Name = "frmFind")
                 Application.OpenForms.Cast(Of Form).First(Function(f) f.GetType().Name = "frmFind").Close()
                 CType(applet, IManagementApplet).Hide()
                 Assert.Empty(host.Buttons)
                 WithDialogs(Answer(DialogResult.OK), Sub() applet.Show(TreeKeys.ClientLog))
                 Assert.Empty(Dialogs)
                 Assert.True(applet.lblNoInfo.Visible)
                 Assert.StartsWith("The log file can't be read.", applet.lblNoInfo.Text)
                 _ui.Controls.Remove(applet)
             End Sub)
    End Sub

    ' G4: the collector settings applet edits and saves the service's configuration, signals the
    ' reload on its pipe and reads the same values back; a port key that isn't a digit is refused.
    <Fact>
    Public Sub CollectorSettingsSaveSignalsAndReadBack()
        UseScStandIn()
        Dim host As New Host
        host.Options("IPCollector") = "applets-test"
        ' Another editor's part of the file must survive the save.
        SerializeExtensions.Serializer.ToXMLFile(New FlowCollectorConfig With {.AggregatorSpecialOptions = "kept"}, ConfigFile("applets-test"))
        Dim received As String = Nothing
        Dim pipe As New NamedPipes.Server With {.PipeName = "IPCollectorV5.applets-test"}
        AddHandler pipe.MessageReceived, Sub(c, m) received = m
        pipe.Start()
        OnUi(Sub()
                 Dim applet As New IPCollectorEdit
                 _ui.Controls.Add(applet)
                 applet.Init(host)
                 Assert.True(applet.CanProcess("IPFIX"))
                 applet.Show("IPFIX")
                 Assert.True(TypeKey(applet.txtPort, "x"c).Handled)
                 Assert.False(TypeKey(applet.txtPort, "5"c).Handled)
                 Assert.Equal(ChrW(&H439), TypeKey(applet.txtLogsFolder, ChrW(&H439)).KeyChar)
                 applet.txtPort.Text = "2055,9995"
                 applet.txtMaxLogSize.Text = "2.5"
                 applet.cmbCompressionMode.SelectedItem = FlowCollectorConfig.CompressionModeEnum.GZip
                 applet.chkRespectTimeZone.Checked = True
                 Dim refused As DialogResult
                 WithDialogs(Sub(f)
                                 CType(f, frmExporterEdit).txtAddress.Text = "10.0.0.x"
                                 CType(f, frmExporterEdit).cmdOK.PerformClick()
                                 refused = f.DialogResult
                                 CType(f, frmExporterEdit).txtAddress.Text = "10.0.0.1"
                                 CType(f, frmExporterEdit).cmdOK.PerformClick()
                             End Sub, Sub() applet.cmdAdd.PerformClick())
                 Assert.Equal(DialogResult.None, refused)
                 WithDialogs(Answer(DialogResult.Cancel), Sub() Click(applet.lnkConfigureSQL))
                 Assert.Equal("SQLConnectDialog", Dialogs.Single().GetType().Name)
                 Dim login As New SQLLogin, salt As Byte() = New Byte(7) {}
                 Assert.Equal("secret", login.Decode(login.Encode("secret", "key", salt), "key", salt))
                 applet.ToolbarPressed("NODE_RELOADCERT")
                 CType(applet, IManagementApplet).Hide()
                 _ui.Controls.Remove(applet)
             End Sub)
        Dim saved = SerializeExtensions.Serializer.FromXMLFile(New FlowCollectorConfig, ConfigFile("applets-test"))
        Assert.Equal("2055,9995", saved.Ports)
        Assert.Equal(2621440L, saved.MaxBinFileSize)
        Assert.Equal("10.0.0.1", saved.FlowSources.Single().Address)
        Assert.Equal("kept", saved.AggregatorSpecialOptions)
        For i As Integer = 1 To 50
            If received IsNot Nothing Then Exit For
            Thread.Sleep(100)
        Next
        pipe.Stop()
        Assert.Equal("129", received)
        OnUi(Sub()
                 Dim again As New IPCollectorEdit
                 again.Init(host)
                 again.Show("IPFIX")
                 Assert.Equal("2.5", again.txtMaxLogSize.Text)
                 Assert.Equal(FlowCollectorConfig.CompressionModeEnum.GZip, again.cmbCompressionMode.SelectedItem)
                 Assert.True(again.chkRespectTimeZone.Checked)
                 Assert.Equal("10.0.0.1", again.FlowSources.Items(0).Text)
                 Assert.True(again.FlowSources.Items(0).Checked)
                 CType(again, IManagementApplet).Hide()
             End Sub)
        Assert.Empty(host.Buttons)
    End Sub

    ' G5: the aggregation applet lists the fields, checks the configured key fields, applies the
    ' checked fields and the interval to the service's configuration and signals the reload.
    <Fact>
    Public Sub AggregationAppliesCheckedFields()
        Dim catalogue As String = Path.Combine(Application.StartupPath, "ConfigFiles")
        Directory.CreateDirectory(catalogue)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConfigFiles", "Aggregation.xml"), Path.Combine(catalogue, "Aggregation.xml"), True)
        Dim host As New Host
        host.Options("IPCollector") = "applets-test5"
        Dim options As New FlowCollector.Aggregator.Standalone.StandaloneAggregatorConfiguration
        options.AggregateKeyFields.Add("IPV4_SRC_ADDR")
        SerializeExtensions.Serializer.ToXMLFile(New FlowCollectorConfig With {.DatabaseFlushInterval = 5000, .Ports = "9999",
            .AggregatorSpecialOptions = SerializeExtensions.Serializer.ToXML(options)}, ConfigFile("applets-test5"))
        Dim received As String = Nothing
        Dim pipe As New NamedPipes.Server With {.PipeName = "FlowCollector ComponentSelected"}
        AddHandler pipe.MessageReceived, Sub(c, m) received = m
        pipe.Start()
        OnUi(Sub()
                 Dim applet As New AggregatorEdit
                 _ui.Controls.Add(applet)
                 applet.Init(host)
                 Assert.True(applet.CanProcess(ADMINISTRATION_AGGREGATION))
                 applet.Show(ADMINISTRATION_AGGREGATION)
                 Dim items = applet.Controls.OfType(Of ListView)().Single().Items.Cast(Of ListViewItem)()
                 Assert.True(items.Count() > 10)
                 Assert.Equal({"IPV4_SRC_ADDR"}, items.Where(Function(i) i.Checked).Select(Function(i) i.SubItems(1).Text))
                 Assert.Equal("5000", applet.txtDatabaseSaveInterval.Text)
                 Dim dst As ListViewItem = items.First(Function(i) i.SubItems(1).Text = "IPV4_DST_ADDR")
                 Dim unchecked As String = dst.Text
                 dst.Checked = True
                 Assert.Equal(items.First(Function(i) i.SubItems(1).Text = "IPV4_SRC_ADDR").Text, dst.Text)
                 Assert.NotEqual(unchecked, dst.Text)
                 applet.txtDatabaseSaveInterval.Text = ""
                 WithDialogs(Sub(f) f.Close(), Sub() applet.ToolbarPressed(STR_APPLY))
                 Assert.Single(Dialogs)
                 applet.txtDatabaseSaveInterval.Text = "10000"
                 applet.ToolbarPressed(STR_APPLY)
                 CType(applet, IManagementApplet).Hide()
                 _ui.Controls.Remove(applet)
             End Sub)
        Dim saved = SerializeExtensions.Serializer.FromXMLFile(New FlowCollectorConfig, ConfigFile("applets-test5"))
        Assert.Equal(10000, saved.DatabaseFlushInterval)
        Assert.Equal("9999", saved.Ports)
        Assert.Equal({"IPV4_SRC_ADDR", "IPV4_DST_ADDR"}, SerializeExtensions.Serializer.FromXML(options, saved.AggregatorSpecialOptions).AggregateKeyFields)
        For i As Integer = 1 To 50
            If received IsNot Nothing Then Exit For
            Thread.Sleep(100)
        Next
        pipe.Stop()
        Assert.Equal("129", received)
        Assert.Empty(host.Buttons)
    End Sub

    ' The sc stand-in runs the collector service; ServiceInstallerAPI sees each state change.
    <Fact>
    Public Sub ScStandInStatesThroughServiceInstallerApi()
        UseScStandIn()
        SerializeExtensions.Serializer.ToXMLFile(New FlowCollectorConfig With {.Ports = "29555"}, ConfigFile("applets-svc"))
        Dim binPath As String = """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App.exe") & """ applets-svc"
        Assert.Equal(CType(-1, ServiceControllerStatus), ServiceInstallerAPI.ServiceStatus("applets-svc"))
        Assert.True(ServiceInstallerAPI.InstallService(binPath, "applets-svc", "Collector", Nothing, Nothing, Nothing))
        Assert.False(ServiceInstallerAPI.InstallService(binPath, "applets-svc", "Collector", Nothing, Nothing, Nothing))
        Assert.Equal(ServiceControllerStatus.Stopped, ServiceInstallerAPI.ServiceStatus("applets-svc"))
        Assert.Equal("LocalSystem", ServiceInstallerAPI.GetServiceUsername("applets-svc"))
        ServiceInstallerAPI.StartService("applets-svc")
        Assert.True(ServiceInstallerAPI.IsServiceRunning("applets-svc"))
        Assert.Throws(Of InvalidOperationException)(Sub() ServiceInstallerAPI.StartService("applets-svc"))
        ServiceInstallerAPI.StopService("applets-svc")
        Assert.Equal(ServiceControllerStatus.Stopped, ServiceInstallerAPI.ServiceStatus("applets-svc"))
        Assert.True(ServiceInstallerAPI.UnInstallService("applets-svc"))
        Assert.False(ServiceInstallerAPI.IsServiceInstalled("applets-svc"))
    End Sub

End Class
