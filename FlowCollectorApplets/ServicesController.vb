' Drives a management-host applet page that lets the user install, uninstall, start and stop one
' Windows service, chosen by the tree key passed to Show. Init registers three tree entries with
' the host, reads two host options and adapts the panel to whether the process runs elevated.
' CanProcess and Show recognise the same four key forms, and Show fills the shared fields (service
' name, profile, executable path, tip texts) that the link handlers and the refresh read. Show
' then refreshes and starts a polling timer that Hide stops. RefreshSelection maps the live
' service status onto labels and onto which links and credential controls are enabled.
Imports System.IO
Imports System.ServiceProcess
Imports QuataRo.Shared.Components
Imports QuataRo.Shared.Components.UAC

Public Class ServicesController
    Implements IManagementApplet

    'Tags per la gestione dei servizi ARO. 
    'Memorizzo i tag utilizzati per aggiornare le varie parti dell'applet.
    'Contengono gli ultimi dati aggiornati.
    Dim ServiceTag As String
    Dim ServiceName As String
    Dim ProfileName As String
    Dim ServicePathDescr As String
    Dim ServiceTipText As String
    Dim ServiceDescription As String
    ''' <summary>
    ''' True only for the fourth key form in Show; it lets RefreshSelection lock the configure link
    ''' while that kind of service is running.
    ''' </summary>
    Dim ServiceSystemAccount As Boolean = False

    Dim Settings As IManagementHost

    Dim ext_AppPath As String
    ''' <summary>
    ''' Set in Init to true when the process is not elevated.
    ''' </summary>
    Dim isDemoMode As Boolean
    ''' <summary>
    ''' Host option read in Init; the second key form in Show uses it as the profile name and
    ''' formats it into the service name.
    ''' </summary>
    Dim svcClientWorkspace As String

    Public Sub New()
        ' Chiamata richiesta da Progettazione.
        InitializeComponent()


        ' Aggiungere qualunque inizializzazione dopo la chiamata a InitializeComponent().


    End Sub

    ''' <summary>
    ''' The three tree entries are added outside the Try, so a failure there reaches the caller. Any
    ''' exception while reading the options or setting up the panel is swallowed, which can leave
    ''' ext_AppPath and svcClientWorkspace unset.
    ''' </summary>
    Public Shadows Sub Init(ByVal pSettings As IManagementHost) Implements IManagementApplet.Init

        'Init delle impostazioni
        Settings = pSettings


        Settings.AddTreeSubitem(ResourceStrings.LoadString(1695754017), ResourceText.System_OnLine, String.Empty)
        Settings.AddTreeSubitem(ResourceStrings.LoadString(1695750492), ResourceText.W_F_Icon_Custom1, String.Empty)
        Settings.AddTreeSubitem(ResourceStrings.LoadString(1695754038), ResourceText.fnIcon_Custom32, String.Empty)

        Try
            ext_AppPath = Settings.GetOption(ResourceStrings.LoadString(1695751825))
            svcClientWorkspace = Settings.GetOption(ResourceStrings.LoadString(1695750498))

            'Add UAC Shield Image
            isDemoMode = Not VistaTools.IsElevated
            ' When not elevated, the service panel is hidden and only the restart link, with the
            ' UAC shield image, is shown. When elevated it is the other way round.
            If isDemoMode Then

                '--- Settings for Non Admin mode


                Me.Panel1.Visible = False
                Me.lnkRestartProcess.Visible = True

                Me.picShieldInstall.Image = VistaTools.GetUacShieldImage

            Else


                Me.Panel1.Visible = True
                Me.lnkRestartProcess.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Shadows Function ItemClick(ByVal Key As String) As Boolean Implements IManagementApplet.ItemClick
        Return False

    End Function

    Public Shadows Function PopupMenu(ByVal Key As String) As Boolean Implements IManagementApplet.PopupMenu
        Return False
    End Function

    Public Shadows Function ToolbarPressed(ByVal Key As String) As Boolean Implements IManagementApplet.ToolbarPressed
        ' The key is upper-cased before the comparison, and only one toolbar key is handled, by
        ' refreshing the status display. Any other key returns False.
        Select Case UCase(Key)
            Case ResourceStrings.LoadString(1695751744) : Call RefreshSelection()
            Case Else
                Return False
        End Select
        Return True
    End Function

    Public Shadows Function CanProcess(ByVal Key As String) As Boolean Implements IManagementApplet.CanProcess

        ' Or does not short-circuit, so all four tests always run. Two keys must match exactly and
        ' two are matched as Like patterns, the same tests Show applies in the same order.
        Return Key = ResourceStrings.LoadString(1695754017) Or Key Like ResourceStrings.LoadString(1695753927) Or Key = ResourceStrings.LoadString(1695754038) Or Key Like ResourceStrings.LoadString(1695753943)
    End Function

    Public Shadows Function CanHide() As Boolean Implements IManagementApplet.CanHide
        Return True
    End Function

    Public Shadows Function Show(ByVal Key As String) As Boolean Implements IManagementApplet.Show
        Dim ex As Exception
        Try
            With Settings
                ' The branches are tried in order and the first match wins. A key that matches
                ' none of them leaves the fields as the previous Show set them, and the refresh
                ' then runs on that older data.
                If Key = ResourceStrings.LoadString(1695754017) Then
                    'Configurazione per ARO

                    ServiceTag = ResourceStrings.LoadString(1695754017)
                    ServiceName = ResourceStrings.LoadString(1695753958)
                    ProfileName = String.Empty
                    ' The executable path is built from the directory of the running program
                    ' combined with a file-name resource, with the same resource string placed
                    ' before and after it.
                    ServicePathDescr = ResourceStrings.LoadString(1695753974) & Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), ResourceStrings.LoadString(1695753982)) & ResourceStrings.LoadString(1695753974)
                    ServiceTipText = ResourceText.Strings_TabServices_ProfileName_ARO
                    ServiceDescription = ResourceText.Strings_TabServices_ServiceDescr_ARO

                    Me.lblsvcTip.Text = ResourceText.Strings_TabServices_Tip_ARO
                    ServiceSystemAccount = False

                ElseIf Key Like ResourceStrings.LoadString(1695753927) Then
                    'Configurazione per FLOWCOLLECT
                    ServiceTag = ResourceStrings.LoadString(1695750492)
                    ServiceName = String.Format(ResourceStrings.LoadString(1695751640), svcClientWorkspace)
                    ProfileName = svcClientWorkspace
                    ServicePathDescr = String.Format(ResourceStrings.LoadString(1695753878), Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), ResourceStrings.LoadString(1695753894)), ProfileName)
                    ServiceTipText = ResourceStrings.LoadString(1695753918)
                    ServiceDescription = ResourceText.Strings_TabServices_ServiceDescr_FlowCollect

                    Me.lblsvcTip.Text = ResourceText.Strings_TabServices_Tip_FlowCollect
                    ServiceSystemAccount = False

                ElseIf Key = ResourceStrings.LoadString(1695754038) Then
                    ServiceTag = ResourceStrings.LoadString(1695754038)
                    ServiceName = ResourceStrings.LoadString(1695753829)
                    ProfileName = String.Empty
                    ServicePathDescr = ResourceStrings.LoadString(1695753974) & Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), ResourceStrings.LoadString(1695753846)) & ResourceStrings.LoadString(1695753974)
                    ServiceTipText = ResourceText.Strings_TabServices_Tab_Services_Text
                    ServiceDescription = ResourceText.Strings_TabServices_ServiceDescr

                    Me.lblsvcTip.Text = ResourceText.Strings_TabServices_Tip
                    ServiceSystemAccount = False

                ElseIf Key Like ResourceStrings.LoadString(1695753943) Then

                    'Configurazione per Servizio ARO Client
                    ServiceTag = ResourceStrings.LoadString(1695753757)
                    'The profile name is the last tag after the prefix
                    ProfileName = Key.Substring(Key.IndexOf(ResourceStrings.LoadString(1695751416)) + 1)
                    ServiceName = ResourceStrings.LoadString(1695753762) & ProfileName
                    ' Unlike the other branches, the profile name is appended after the path,
                    ' joined by another resource string.
                    ServicePathDescr = ResourceStrings.LoadString(1695753974) & Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), ResourceStrings.LoadString(1695753788)) & ResourceStrings.LoadString(1695753674) & ProfileName

                    ServiceTipText = String.Format(ResourceText.Strings_TabServices_ServiceDescr_ARO_Client, ProfileName)
                    ServiceDescription = ResourceText.Strings_TabServices_ServiceInfo_ARO_Client

                    Me.lblsvcTip.Text = ResourceText.Strings_TabServices_Tip_ARO_Client
                    ServiceSystemAccount = True

                End If


            End With

            ' The shared fields must be set before this refresh, and before the timer whose ticks
            ' repeat it.
            Call RefreshSelection()
            Call RefreshServiceInformation()
            Me.tmrRefreshStatus.Start()
        Catch ex
            MsgBox(ex.ToString)
        End Try
        Return True
    End Function

    Private Shadows Function Hide() As Boolean Implements IManagementApplet.Hide
        ' Stopping the timer here pairs with the Start in Show, so status polling runs only while
        ' the page is shown.
        Me.tmrRefreshStatus.Stop()
        Return True
    End Function

    Public Shadows Function IsSearchSupported() As Boolean Implements IManagementApplet.IsSearchSupported
        Return False
    End Function

    Public Shadows Function StartSearch(ByVal SearchText As String) As Boolean Implements IManagementApplet.StartSearch
        Return True
    End Function


    Private Sub RefreshServiceInformation()
        Try

        Catch ex As Exception

        End Try
    End Sub

    Private Sub lnkStart_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkStart.LinkClicked
        ' Acts as a toggle that matches the link text RefreshSelection sets. A StopService failure
        ' is not caught here, while a StartService failure is shown in a message box.
        If ServiceInstallerAPI.IsServiceRunning(ServiceName) Then

            'If the service is running, then the Stop button on the panel is visible (otherwise the panel should be disabled)
            ServiceInstallerAPI.StopService(ServiceName)
            Exit Sub
        Else

            'Inizio start servizio
            Try
                ServiceInstallerAPI.StartService(ServiceName)
            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Sub
            End Try
        End If


    End Sub

    Private Sub lnkInstall_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkInstall.LinkClicked


        ' An installed service is removed only after the user answers Yes to the confirmation box.
        If ServiceInstallerAPI.IsServiceInstalled(ServiceName) Then
            '2) Uninstall Service

            '2.1) Chiesta ulteriore conferma
            If MsgBox(VBTranslations.msgUnInstallService, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                Dim ret As Boolean = ServiceInstallerAPI.UnInstallService(Me.ServiceName)
            End If

        Else
            '1) Install Service

            'Assign logon as service privilege
            Dim logonasservice As Integer = 0
            ' The flag becomes 1 only when the system-account box is unchecked and the typed
            ' account matches the resource string, compared case-insensitively.
            If Not chkSystemAccount.Checked AndAlso String.Compare(txtUserAccount.Text, ResourceStrings.LoadString(1695753693), True) = 0 Then
                logonasservice = 1
            End If

            ' The privilege call runs on every install, whatever the check above found, and its
            ' result is combined with the flag by And.
            logonasservice = logonasservice And WindowsAccountRights.SetLogonAsServicePrivelege(txtUserAccount.Text)

            ' With the system-account box checked, both user name and password are passed as
            ' Nothing. Otherwise the typed credentials are used.
            Dim retInstall As Boolean = ServiceInstallerAPI.InstallService(ServicePathDescr, Me.ServiceName, Me.ServiceTipText, Nothing, If(chkSystemAccount.Checked, Nothing, txtUserAccount.Text), If(chkSystemAccount.Checked, Nothing, txtUserPassword.Text))

        End If
    End Sub

    Private Sub tmrRefreshStatus_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrRefreshStatus.Tick
        RefreshSelection()
    End Sub

    ''' <summary>
    ''' Relies on Show having set ProfileName and ServiceName, since ProfileName.Length is read
    ''' directly.
    ''' </summary>
    Private Sub RefreshSelection()

        'Visualizzazione di ProfileName e ProfileVersion
        Me.lblProfileName.Text = ProfileName

        Me.lblProfileDescr.Visible = ProfileName.Length > 0


        'Read the real status
        Dim sStatus As ServiceControllerStatus = ServiceInstallerAPI.ServiceStatus(Me.ServiceName)
        Dim strStatus As String = String.Empty

        Select Case sStatus
            Case ServiceControllerStatus.Stopped
                strStatus = VBTranslations.svcStopped
            Case ServiceControllerStatus.StopPending
                strStatus = VBTranslations.svcStopPending
            Case ServiceControllerStatus.Running
                strStatus = VBTranslations.svcRun
            Case ServiceControllerStatus.StartPending
                strStatus = VBTranslations.svcStartPending
            Case ServiceControllerStatus.Paused
                strStatus = VBTranslations.svcPaused
            Case ServiceControllerStatus.PausePending
                strStatus = VBTranslations.svcPausePending
            Case ServiceControllerStatus.ContinuePending
                strStatus = VBTranslations.svcContinuePending
            ' Catches -1, which this code treats as no service installed, and any other unlisted
            ' value. Here the account box is unlocked again and the credentials panel follows its
            ' check state.
            Case Else
                strStatus = VBTranslations.svcNotInstalled
                Me.chkSystemAccount.Enabled = True
                Me.pnlCredentials.Enabled = Not Me.chkSystemAccount.Checked
        End Select

        ' For any real status, the credential controls are locked and filled from the installed
        ' service. The box is ticked when the user name equals the resource string under
        ' CompareTo, which is case-sensitive, unlike the compare in lnkInstall.
        If sStatus <> CType(-1, ServiceControllerStatus) Then
            Me.pnlCredentials.Enabled = False
            Me.chkSystemAccount.Enabled = False

            Me.txtUserAccount.Text = ServiceInstallerAPI.GetServiceUsername(ServiceName)
            Me.chkSystemAccount.Checked = Me.txtUserAccount.Text.CompareTo(ResourceStrings.LoadString(1695753711)) = 0
        End If

        Me.lblState.Text = strStatus

        Dim isStopped As Boolean = False

        ' isStopped ends up true for every status that is not pending, including Running, Paused
        ' and -1.
        If sStatus = ServiceControllerStatus.ContinuePending Or sStatus = ServiceControllerStatus.StopPending _
                Or sStatus = ServiceControllerStatus.StartPending Or sStatus = ServiceControllerStatus.PausePending Then

        Else
            isStopped = True

        End If


        If sStatus = ServiceControllerStatus.Running Then
            Me.lnkStart.Text = VBTranslations.svcStop
        Else
            Me.lnkStart.Text = VBTranslations.svcStart
        End If
        If sStatus = CType(-1, ServiceControllerStatus) Then
            Me.lnkInstall.Text = VBTranslations.svcInstall
        Else
            Me.lnkInstall.Text = VBTranslations.svcUninstall
        End If

        ' Example: Running gives isStopped True but disables install, StartPending disables both
        ' links, and -1 enables install while disabling start.
        Me.lnkInstall.Enabled = isStopped And Not sStatus = ServiceControllerStatus.Running

        Me.lnkStart.Enabled = isStopped AndAlso sStatus <> CType(-1, ServiceControllerStatus)

        ' Not binds tighter than And, and And tighter than Or. So this is enabled for the first
        ' three key forms in every state, and for the fourth only when the status is neither
        ' running nor pending.
        Me.lnkConfigure.Enabled = Not ServiceSystemAccount Or Not sStatus = ServiceControllerStatus.Running And isStopped


    End Sub

    Private Sub chkSystemAccount_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSystemAccount.CheckedChanged
        Me.pnlCredentials.Enabled = Not chkSystemAccount.Checked
    End Sub


    Private Sub lnkShowLog_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkShowLog.LinkClicked
        Try
            ' The target node is the service tag plus a resource suffix, followed by the separator
            ' and profile name only when a profile is set. Selection errors are ignored.
            Dim strdestNode As String = ServiceTag & ResourceStrings.LoadString(1695753721) & If(ProfileName.Length > 0, ResourceStrings.LoadString(1695751416) & ProfileName, String.Empty)

            Settings.SelectNode(strdestNode)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub lnkConfigure_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkConfigure.LinkClicked

        ' The fourth key form has no configuration node to jump to, so the click does nothing for
        ' it.
        If Me.ServiceTag = ResourceStrings.LoadString(1695753757) Then Exit Sub

        Try
            Settings.SelectNode(Me.ServiceTag & ResourceStrings.LoadString(1695753615) & If(ProfileName.Length > 0, ResourceStrings.LoadString(1695751416) & ProfileName, String.Empty))
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Shared by the user and password boxes. Unicode is UTF-16 little-endian, so the first byte is
    ''' the low byte of the character. For example, U+0141 yields byte 0x41 and is replaced by "A".
    ''' Low bytes from 128 to 255 go through Chr, which maps them by the current ANSI code page.
    ''' </summary>
    Private Sub txtUserPassword_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUserPassword.KeyPress, txtUserAccount.KeyPress
        Dim enc As System.Text.Encoding = System.Text.Encoding.Unicode
        Dim chars As Char() = New Char(0) {}
        chars(0) = e.KeyChar
        Dim latinChar As Char = Chr(enc.GetBytes(chars)(0))
        If e.KeyChar <> latinChar Then
            e.KeyChar = latinChar
        End If

    End Sub

    Private Sub txtUserPassword_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserPassword.Enter
        Me.txtUserPassword.SelectAll()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

    End Sub

    ''' <summary>
    ''' Used only in the non-elevated layout set up by Init.
    ''' </summary>
    Private Sub lnkRestartProcess_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkRestartProcess.LinkClicked
        'Trigger UAC in adminmode on restart
        VistaTools.RestartElevated()
    End Sub

End Class
