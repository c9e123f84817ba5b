' Loads rows from a stored procedure into two sorted maps keyed by the first column: the second
' column becomes the input interface and the third the output interface. LoadInterfaces clears
' both maps first and returns 0 on success or 1 on any error.
Imports System.Data.SqlClient

''' <summary>
''' Maps interface ids to input and output interfaces
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class InterfaceMap

    Private _inputInterfaces As New SortedList(Of Integer, Integer)
    Private _outputInterfaces As New SortedList(Of Integer, Integer)

    Public Function LoadInterfaces(connection As SqlConnection) As Integer
        Try
            _inputInterfaces.Clear()
            _outputInterfaces.Clear()

            Dim command As SqlCommand = ProcedureCommandFactory.CreateStoredProcedureCommand(connection, StringTable.GetString(1658666639), True)
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    ' A duplicate key makes Add throw, which ends the load with 1 and leaves the
                    ' maps partly filled.
                    _inputInterfaces.Add(reader.GetInt32(0), reader.GetInt32(1))
                    _outputInterfaces.Add(reader.GetInt32(0), reader.GetInt32(2))
                End While
            End Using
        Catch ex As Exception
            Return 1
        End Try
        Return 0
    End Function

    Public Function GetInputInterface(id As Integer) As Integer
        Dim result As Integer = -1
        ' A missing id gives -1 here, while GetOutputInterface gives 0 for a missing id.
        If Not _inputInterfaces.TryGetValue(id, result) Then Return -1
        Return result
    End Function

    Public Function GetOutputInterface(id As Integer) As Integer
        Dim result As Integer = 0
        _outputInterfaces.TryGetValue(id, result)
        Return result
    End Function

End Class
