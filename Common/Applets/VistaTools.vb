Imports System.Security.Principal

Namespace QuataRo.Shared.Components.UAC

    ''' <summary>Elevation (administrator rights) of this process, and restarting it elevated.</summary>
    Public NotInheritable Class VistaTools

        Private Sub New()
        End Sub

        Public Shared Function IsElevated() As Boolean
            Return New WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator)
        End Function

        Public Shared Function GetUacShieldImage() As Image
            Return SystemIcons.Shield.ToBitmap()
        End Function

        ''' <summary>Starts this program again, asking for elevation, and ends this instance.</summary>
        Public Shared Sub RestartElevated()
            Dim startInfo As New ProcessStartInfo(Application.ExecutablePath) With {
                .UseShellExecute = True, .Verb = "runas", .WorkingDirectory = Environment.CurrentDirectory}
            Try
                Process.Start(startInfo)
            Catch ex As System.ComponentModel.Win32Exception
                Return
            End Try
            Application.Exit()
        End Sub

    End Class

End Namespace
