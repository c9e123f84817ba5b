' Reads every row returned by a stored procedure on the given connection and groups them in memory
' by the integer in the first column. Each row becomes one TariffRecord built from that id, three
' byte columns and a decimal column. The records go into a per-id list, kept in the reader's row
' order. LoadRows must run before GetRows returns anything, and each reload starts from an empty
' map.
Option Explicit On

Imports QuataRo.Shared.Components.StringExtensions

Public NotInheritable Class RateTableLoader
    Private _settings As SortedList(Of Integer, List(Of TariffRecord))

    Public Sub New()
        _settings = New SortedList(Of Integer, List(Of TariffRecord))()
    End Sub

    Public Function LoadRows(ByVal conn As SqlClient.SqlConnection) As Integer
        Dim rdr As SqlClient.SqlDataReader = Nothing
        Dim c As SqlClient.SqlCommand

        Dim sqlstr As String = "SFDB_GetDeliveryNodeInterfaceList"
        Dim deviceId As Integer = 0
        Dim settings As List(Of TariffRecord) = Nothing
        Dim setting As TariffRecord = Nothing

        Try
            ' Clearing happens before the query, so if a load fails, only the rows read before the
            ' failure remain.
            _settings.Clear()

            c = New SqlClient.SqlCommand(sqlstr, conn)
            c.CommandType = CommandType.StoredProcedure
            rdr = c.ExecuteReader

            While rdr.Read()
                deviceId = rdr.GetInt32(0)

                setting = New TariffRecord(deviceId, _
                                           rdr.GetByte(1), _
                                           rdr.GetByte(2), _
                                           rdr.GetByte(3), _
                                           rdr.GetDecimal(4))

                ' Rows with the same id are added to one list. For example, ids 5, 5, 7 give key 5
                ' two records and key 7 one.
                If _settings.TryGetValue(deviceId, settings) Then
                    settings.Add(setting)
                Else
                    settings = New List(Of TariffRecord)
                    settings.Add(setting)
                    _settings.Add(deviceId, settings)
                End If
            End While

            rdr.Close()
        Catch ex As Exception
            If Not rdr Is Nothing Then
                rdr.Close()
            End If
            ' Any exception, including a column of an unexpected type, is turned into the return
            ' code 1 instead of being thrown to the caller.
            Return 1
        End Try

        Return 0
    End Function

    Public Function GetRows(ByVal deviceId As Integer) As List(Of TariffRecord)
        Dim settings As List(Of TariffRecord) = Nothing

        ' For an id that was never loaded, settings stays Nothing, so the caller gets Nothing
        ' rather than an empty list.
        _settings.TryGetValue(deviceId, settings)

        Return settings
    End Function
End Class
