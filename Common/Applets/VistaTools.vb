Namespace QuataRo.Shared.Components.UAC

    ''' <summary>Elevation (administrator rights) of this process, and restarting it elevated, through WindowsHelpers.</summary>
    Public NotInheritable Class VistaTools

        Private Sub New()
        End Sub

        Public Shared Function IsElevated() As Boolean
            Return WindowsHelpers.IsAdministrator()
        End Function

        Public Shared Function GetUacShieldImage() As Image
            Return SystemIcons.Shield.ToBitmap()
        End Function

        ''' <summary>Starts this program again, asking for elevation, and ends this instance.</summary>
        Public Shared Sub RestartElevated()
            WindowsHelpers.RestartAsAdministrator()
        End Sub

    End Class

End Namespace
