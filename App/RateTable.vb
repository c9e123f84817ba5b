' Holds timed rate rows and scales a value by the latest matching rate when the requested range
' differs from the current frequency.
Imports System.Data.SqlClient

Public NotInheritable Class RateTable

    Private sl_pricing As New List(Of TimedMeasurement)
    ''' <summary>
    ''' Current frequency, starting at 1; a row's code must equal it for the row to be used in
    ''' scaling.
    ''' </summary>
    Private pr_actualFreq As Integer = 1

    ''' <summary>
    ''' Scratch map reused by ComputeScaledAmount and cleared after each use that finds a match.
    ''' </summary>
    Private slip As New SortedList(Of Date, Decimal)

    Public Sub New()

    End Sub

    Public Function GetActualFrequency() As Integer
        Return Me.pr_actualFreq
    End Function

    Public Sub SetActualFrequency(ByVal f As Integer)
        Me.pr_actualFreq = f
    End Sub

    ''' <summary>
    ''' Clears before querying. Returns 0 on success and 1 on any failure, which leaves the table
    ''' empty or partly filled.
    ''' </summary>
    Public Function LoadRows(ByVal conn As SqlConnection) As Integer

        sl_pricing.Clear()

        Try

            Dim nCommand As SqlCommand = ProcedureCommandFactory.CreateStoredProcedureCommand(conn, "sql_loadPriceTable", True)
            Using nReader As SqlDataReader = nCommand.ExecuteReader
                While nReader.Read()
                    Me.sl_pricing.Add(New TimedMeasurement(nReader.GetDateTime(0), nReader.GetInt32(1), nReader.GetDecimal(2), nReader.GetInt32(3)))
                End While

            End Using


        Catch
            Return 1
        End Try
        Return 0
    End Function


    Public Sub AddRow(ByVal p As TimedMeasurement)
        Me.sl_pricing.Add(p)
    End Sub

    Public Sub ClearRows()
        Me.sl_pricing.Clear()
    End Sub


    Public Function ComputeScaledAmount(ByVal ptime As Date, ByVal prange As Integer, ByVal pval As Decimal) As Decimal

        Dim result As Decimal = pval

        Try
            ' When the frequencies are equal or the value is not positive, pval is returned
            ' unchanged.
            If Me.pr_actualFreq <> prange AndAlso pval > 0 Then

                For Each elem As TimedMeasurement In Me.sl_pricing

                    If elem.GetTimestamp() <= ptime Then
                        If elem.GetSequence() = prange AndAlso elem.GetCode() = Me.pr_actualFreq Then
                            ' Only rows at or before ptime, with sequence prange and code equal to
                            ' the current frequency, count; a later row with the same timestamp
                            ' replaces an earlier one.
                            Me.slip(elem.GetTimestamp()) = elem.GetValue()
                        End If
                    End If
                Next

                If Me.slip.Count > 0 Then
                    ' Multiplies by the rate with the latest timestamp: pval 10 with matching
                    ' rates 2.5 at T1 and 3 at a later T2 gives 30.
                    result = result * Me.slip.Values(Me.slip.Count - 1)
                    Me.slip.Clear()
                End If

            End If

        Catch ex As Exception

        End Try

        Return result
    End Function

End Class
