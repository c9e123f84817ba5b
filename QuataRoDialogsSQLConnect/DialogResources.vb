''' <summary>
''' The status and error texts of the dialogs.
''' </summary>
Friend NotInheritable Class Messages
    Friend Const uiProgressStatusSearch As String = "Searching..."
    Friend Const uiProgressStatusConnect As String = "Connecting..."
    Friend Const uiConnectFailedTitle As String = "Connection failed"
    ''' <summary>{0} is the server, {1} the error.</summary>
    Friend Const uiConnectFailedMessage As String = "Could not connect to {0}." & vbCrLf & vbCrLf & "{1}"
End Class

Friend NotInheritable Class Localize
    Friend Const TextNotFound As String = "The text was not found."
End Class

''' <summary>
''' The images of the dialogs: blank placeholders.
''' </summary>
Friend NotInheritable Class ImageResources
    Friend Shared ReadOnly Property progress_noanim As Image
        Get
            Return New Bitmap(16, 16)
        End Get
    End Property
End Class

Friend Module OleDbProviders
    ''' <summary>The OLE DB provider put before a SqlClient connection string.</summary>
    Friend Const strSQLOLEDB As String = "Provider=SQLOLEDB;"
End Module
