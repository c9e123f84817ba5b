' Builds a stored-procedure SqlCommand on the given connection; when asked, DeriveParameters asks
' the server for the parameter list, which needs the connection already open.
Imports System.Data.SqlClient

Public NotInheritable Class ProcedureCommandFactory
    Public Shared Function CreateStoredProcedureCommand(ByVal connection As SqlConnection, ByVal procedureName As String, ByVal deriveParameters As Boolean) As SqlCommand
        Dim command As SqlCommand = New SqlCommand(procedureName, connection)
        command.CommandType = CommandType.StoredProcedure
        If deriveParameters Then
            SqlCommandBuilder.DeriveParameters(command)
        End If
        Return command
    End Function
End Class
