''' <summary>
''' Stands in for granting an account the "log on as a service" right (the Windows LSA policy,
''' which this machine lacks): here every account may run services, so the right always holds.
''' </summary>
Public NotInheritable Class WindowsAccountRights

    Private Sub New()
    End Sub

    ''' <summary>1 when the account holds the right afterwards.</summary>
    Public Shared Function SetLogonAsServicePrivelege(ByVal account As String) As Integer
        Return 1
    End Function

End Class
