Imports System.IO
Imports System.Reflection
Imports System.ServiceProcess
Imports System.Threading
Imports FlowCollector.Applets
Imports IPCollector
Imports QuataRo.Shared.Components

Public Class AppletsTests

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

    Private Shared Function TypeKey(box As TextBox, c As Char) As Boolean
        Dim e As New KeyPressEventArgs(c)
        box.GetType().GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {e})
        Return e.Handled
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
                 CType(applet, IManagementApplet).Hide()
                 Assert.False(applet.tmrRefreshStatus.Enabled)
                 _ui.Controls.Remove(applet)
             End Sub)
    End Sub

End Class
