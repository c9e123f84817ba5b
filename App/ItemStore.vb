' Caches rows of a stored procedure as ExportOptions and resolves a name to its id, creating the
' row through another stored procedure when it is not cached. Both methods lock the cached list,
' so a reload and a lookup on the same instance do not interleave.
Imports System.Data.SqlClient

Public NotInheritable Class ItemStore

    Private sl_lista_mesi As New List(Of ExportOptions)

    Public Sub New()

    End Sub


    Public Function LoadItems(ByVal conn As SqlConnection) As Integer

        Dim myStoredProcedure As String = "WatchDog_Select_MONTHS"

        Dim retval As Integer = 0

        SyncLock Me.sl_lista_mesi
            Try
                ' Cleared before the query, so a failure returns 1 with the list empty or partly
                ' filled; success returns 0.
                sl_lista_mesi.Clear()
                Dim selectCommad As New SqlCommand(myStoredProcedure, conn)
                selectCommad.CommandType = CommandType.StoredProcedure

                Using sqlReader As SqlDataReader = selectCommad.ExecuteReader()
                    While sqlReader.Read()
                        sl_lista_mesi.Add(New ExportOptions(sqlReader.GetInt32(0), sqlReader.GetString(1), sqlReader.GetInt32(2), sqlReader.GetInt32(3), sqlReader.GetBoolean(4), sqlReader.GetInt32(5)))
                    End While

                End Using

            Catch
                retval = 1
            End Try
        End SyncLock

        Return retval
    End Function

    Public Function GetOrCreateItemId(ByVal ValueName As String, ByVal conn As SqlConnection) As Integer
        Dim id_nome_valore As Integer = -1

        SyncLock Me.sl_lista_mesi
            For Each item As ExportOptions In sl_lista_mesi
                ' Only items whose level is -3 count as matches.
                If item.GetLabel() = ValueName AndAlso item.GetLevel() = -3 Then
                    id_nome_valore = item.GetIdent()
                    Exit For

                End If

            Next

            ' When the name is not cached, the stored procedure inserts it and its return value
            ' becomes the new id. The new item is added to the cache, so the next call finds it
            ' without a database round trip.
            If (id_nome_valore = -1) Then
                Try
                    Dim newCommand As New SqlCommand("InsertThresh_NEW", conn)
                    newCommand.CommandType = CommandType.StoredProcedure
                    newCommand.Parameters.Add(New SqlParameter("@Nome", SqlDbType.VarChar, 150))
                    newCommand.Parameters("@Nome").Value = ValueName
                    newCommand.Parameters.Add(New SqlParameter("@Type", SqlDbType.Int))
                    newCommand.Parameters("@Type").Value = -3
                    newCommand.Parameters.Add(New SqlParameter("@Return_Value", SqlDbType.Int))
                    newCommand.Parameters("@Return_Value").Direction = ParameterDirection.ReturnValue

                    newCommand.ExecuteNonQuery()
                    id_nome_valore = Convert.ToInt32(newCommand.Parameters("@Return_Value").Value)
                    sl_lista_mesi.Add(New ExportOptions(id_nome_valore, ValueName, 1, -3, False, 0))
                Catch ex As Exception

                    ' On failure the exception is logged and -1 is returned.
                    Logger.Exception("Exception on Insert Threshold", ex)

                End Try
            End If
        End SyncLock

        Return id_nome_valore

    End Function

End Class
