' Caches rate records per exporter, report and day, filling misses from the GetPrice stored
' procedure over a new connection each time. GetUsage returns the price and GetCharge the part
' price; both store the same kind of record under the same key, so a record cached by one serves
' the other. The lock covers only cache lookups and inserts, so two callers missing the same key
' may both query, and the later insert replaces the earlier one.
Option Explicit On

Imports QuataRo.FlowCollector.Storage
Imports QuataRo.FlowCollector.Aggregator
Imports System.Data.SqlClient

''' <summary>
''' Caches usage records. Loads them from the database when they are requested
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class UsageCache

    ''' <summary>
    ''' Must be set before the first cache miss, because each query opens its own connection with
    ''' it.
    ''' </summary>
    Public ConnectionString As String

    ''' <summary>
    ''' Cached records by key
    ''' </summary>
    ''' <remarks></remarks>
    Private _products As New SortedList(Of String, RateRecord)

    ''' <summary>
    ''' Clears the cache
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        SyncLock _products
            _products.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns usage from database
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetUsage(flowexporterID As Integer, reportID As Integer, reportdate As Date, enddate As Date) As ULong

        ' The key joins the exporter, the report and the report day with hyphens. The time of day
        ' is ignored, so calls on the same day share an entry.
        Dim key As String = flowexporterID & "-" & reportID & "-" & reportdate.ToString("yyyy-MM-dd") & "-" & reportdate.ToString("yyyy-MM-dd")

        SyncLock _products
            If _products.ContainsKey(key) Then
                ' A hit returns the cached record's GetCode value without touching the database.
                Return _products(key).GetCode()
            End If
        End SyncLock

        Using _conn As New SqlConnection(ConnectionString)
            _conn.Open()
            Dim SqlCm As SqlCommand = ProcedureCommandFactory.CreateStoredProcedureCommand(_conn, "GetPrice", True)
            SqlCm.Parameters("@flowexporterID").Value = flowexporterID
            SqlCm.Parameters("@reportid").Value = reportID
            ' The report date is sent as that day at 00:00:01, so the caller's time of day is
            ' dropped.
            SqlCm.Parameters("@Reportdate").Value = New Data.SqlTypes.SqlDateTime(reportdate.Year, reportdate.Month, reportdate.Day, 0, 0, 1)

            SqlCm.ExecuteNonQuery()

            ' A null first parameter means no price was found. The method returns 0 and caches
            ' nothing, so the next call queries again.
            If SqlCm.Parameters(0).Value Is DBNull.Value OrElse SqlCm.Parameters(0).Value Is Nothing Then
                Return 0
            End If

            Dim priceID As Integer = DirectCast(SqlCm.Parameters(0).Value, Integer)
            Dim price As ULong = 0

            ' Price and part price stay 0 when the procedure leaves them null.
            If Not SqlCm.Parameters("@Price").Value Is DBNull.Value AndAlso Not SqlCm.Parameters("@Price").Value Is Nothing Then
                price = CULng(SqlCm.Parameters("@Price").Value)
            End If

            Dim parprice As Decimal = 0

            If Not SqlCm.Parameters("@partprice").Value Is DBNull.Value AndAlso Not SqlCm.Parameters("@partprice").Value Is Nothing Then
                parprice = DirectCast(SqlCm.Parameters("@partprice").Value, Decimal)
            End If

            SyncLock _products
                _products(key) = New RateRecord(priceID, flowexporterID, reportID, parprice, reportdate, enddate, price)
            End SyncLock

            Return price
        End Using
    End Function

    Public Function GetCharge(flowexporterID As Integer, reportID As Integer, reportdate As Date, enddate As Date) As Decimal

        Try

            ' Any failure, whether from the connection, the procedure or a null output value, is
            ' caught and returns 0 without caching anything.
            Dim key As String = flowexporterID & "-" & reportID & "-" & reportdate.ToString("yyyy-MM-dd") & "-" & reportdate.ToString("yyyy-MM-dd")

            Dim entry As RateRecord = Nothing
            SyncLock _products
                If _products.TryGetValue(key, entry) Then
                    Return entry.GetAmount()
                End If
            End SyncLock

            Using _conn As New SqlConnection(ConnectionString)
                _conn.Open()
                Dim SqlCm As SqlCommand = ProcedureCommandFactory.CreateStoredProcedureCommand(_conn, "GetPrice", True)
                SqlCm.Parameters("@flowexporterID").Value = flowexporterID
                SqlCm.Parameters("@reportid").Value = reportID
                ' Unlike GetUsage, the date is passed with its time of day.
                SqlCm.Parameters("@Reportdate").Value = reportdate
                SqlCm.ExecuteNonQuery()

                Dim priceID As Integer = DirectCast(SqlCm.Parameters(0).Value, Integer)
                Dim parprice As Decimal = DirectCast(SqlCm.Parameters("@partprice").Value, Decimal)
                Dim price As ULong = CULng(SqlCm.Parameters("@Price").Value)

                SyncLock _products
                    _products(key) = New RateRecord(priceID, flowexporterID, reportID, parprice, reportdate, enddate, price)
                End SyncLock
                Return parprice
            End Using

        Catch ex As Exception

            Return New Decimal(0)
        End Try

    End Function
End Class
