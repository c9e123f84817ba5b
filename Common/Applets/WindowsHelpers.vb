' Helpers for running an applet with administrator rights. They check the Windows version and
' whether the current user holds the Administrators role, show or hide the elevation shield on a
' button, and relaunch the executable elevated. RestartAsAdministrator exits the running instance
' only after the elevated copy has started.
Imports System.Runtime.InteropServices
Imports System.Security.Principal

Public Module WindowsHelpers

    ''' <summary>
    ''' Button control message that sets or clears the shield; lParam selects which, nonzero to show
    ''' and zero to hide.
    ''' </summary>
    Private Const BCM_SETSHIELD As UInteger = &H160C

    <DllImport("user32", EntryPoint:="SendMessage")>
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As UInteger, ByVal wParam As UInteger, ByVal lParam As UInteger) As UInteger
    End Function

    Friend Function IsPreVista() As Boolean
        ' Major version 6 is Windows Vista, the first release with the elevation prompt.
        Return Environment.OSVersion.Version.Major < 6
    End Function

    Friend Function IsAdministrator() As Boolean
        Dim identity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim principal As New WindowsPrincipal(identity)
        Return principal.IsInRole(WindowsBuiltInRole.Administrator)
    End Function

    Friend Sub ShowShield(ByVal button As Button)
        ' The native button draws the shield only in system style.
        button.FlatStyle = FlatStyle.System
        SendMessage(button.Handle, BCM_SETSHIELD, 0UI, UInteger.MaxValue)
    End Sub

    Friend Sub HideShield(ByVal button As Button)
        button.FlatStyle = FlatStyle.System
        SendMessage(button.Handle, BCM_SETSHIELD, 0UI, 0UI)
    End Sub

    Friend Sub RestartAsAdministrator()
        Dim startInfo As New ProcessStartInfo()
        startInfo.UseShellExecute = True
        startInfo.WorkingDirectory = Environment.CurrentDirectory
        startInfo.FileName = Application.ExecutablePath
        startInfo.Verb = "runas"
        Try
            Process.Start(startInfo)
        Catch ex As System.ComponentModel.Win32Exception
            Return
        End Try
        Application.Exit()
    End Sub

End Module
