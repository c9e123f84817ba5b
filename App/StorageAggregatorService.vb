' Buffers incoming flow records in memory and bulk-copies them to SQL Server in batches, while
' registering exporters and interfaces and triggering server-side processing. WriteFlowRecord
' turns each record into a row of an in-memory DataTable, after making sure its exporter and
' interfaces exist in the database and caching them. FlushData swaps that table for a fresh one
' under table_lock_ and hands the full one to Elaborate on a new thread, either when the batch
' size is reached or when the flush timer fires. A separate hourly timer asks the command queue
' whether to run the processing procedure. FlowSummary is an immutable holder of source, port,
' protocol, time range, label, count and amount values.
Imports System.Data.SqlClient
Imports QuataRo.FlowCollector.Configuration
Imports QuataRo.FlowCollector.Protocols
Imports QuataRo.Shared.Components
Imports System.Threading
Imports QuataRo.FlowCollector.Storage
Imports QuataRo.FlowCollector.Aggregator


''' <summary>
''' Fields are set only by the constructor and read through getters, so an instance never changes
''' after creation.
''' </summary>
Public NotInheritable Class FlowSummary

    Public Function GetSourceId() As Integer
        Return source_id_
    End Function

    Public Function GetPort() As Integer
        Return port_
    End Function

    Public Function GetProtocol() As Integer
        Return protocol_
    End Function

    Public Function GetStartTime() As Date
        Return start_time_
    End Function

    Public Function GetEndTime() As Date
        Return end_time_
    End Function

    Public Function GetLabel() As String
        Return label_
    End Function

    Public Function GetCount() As Integer
        Return count_
    End Function

    Public Function GetAmount() As Decimal
        Return amount_
    End Function

    Sub New(ByVal source_id As Integer,
            ByVal port As Integer,
            ByVal protocol As Integer,
            ByVal start_time As Date,
            ByVal end_time As Date,
            ByVal label As String,
            ByVal count As Integer,
            ByVal amount As Decimal)
        source_id_ = source_id
        port_ = port
        protocol_ = protocol
        start_time_ = start_time
        end_time_ = end_time
        label_ = label
        count_ = count
        amount_ = amount
    End Sub

    Private source_id_ As Integer
    Private port_ As Integer
    Private protocol_ As Integer
    Private start_time_ As Date
    Private end_time_ As Date
    Private label_ As String
    Private count_ As Integer
    Private amount_ As Decimal

End Class

''' <summary>
''' Construction starts both timers at once, so the first command-queue poll runs immediately and
''' flushes begin after the first interval.
''' </summary>
Public NotInheritable Class FlowRecordWriter

    Public Sub New(ByVal connection_string As String)
        Me.connection_string_ = connection_string

        ' Defaults flush at 200 buffered rows or every 20000 ms, whichever comes first. A cache
        ' size of Integer.MaxValue means the interface limit in IsOverInterfaceLimit is never reached.
        Me.SetBatchSize(200)
        Me.SetMaxCacheSize(Integer.MaxValue)
        Me.SetFlushInterval(20000)

        ' The table must exist before the timers start, because FlushData hands it on to be copied.
        Me.CreateTable()
        Me.CreateReceiveTimer()
    End Sub

    Public Function GetBatchSize() As Integer
        Return Me.send_max_buffersize_
    End Function

    ''' <summary>
    ''' Takes effect on the next stored record, because WriteFlowRecord compares the row count
    ''' against it after every record it adds.
    ''' </summary>
    Public Sub SetBatchSize(ByVal value As Integer)
        Me.send_max_buffersize_ = value
    End Sub

    ''' <summary>
    ''' A value of -1 turns off the interface-limit checks in WriteFlowRecord.
    ''' </summary>
    Public Function GetMaxCacheSize() As Integer
        Return Me.max_cache_size_
    End Function

    Public Sub SetMaxCacheSize(ByVal value As Integer)
        Me.max_cache_size_ = value
    End Sub

    Public Function GetFlushInterval() As Integer
        Return Me.send_max_interval_
    End Function

    ''' <summary>
    ''' The interval is read only when CreateReceiveTimer builds the flush timer in the constructor,
    ''' so a later change does not alter the running timer.
    ''' </summary>
    Public Sub SetFlushInterval(ByVal value As Integer)
        Me.send_max_interval_ = value
    End Sub

    ''' <summary>
    ''' WriteFlowRecord fills rows by index 0 to 20, so this column order is what every row
    ''' assignment relies on; untyped columns default to String, so values put into them are held as
    ''' text.
    ''' </summary>
    Private Sub CreateTable()
        Me.flow_records_table_ = New DataTable

        Try
            With Me.flow_records_table_.Columns
                .Add(New DataColumn("id", GetType(SqlTypes.SqlGuid)))
                .Add(New DataColumn("exporter_id"))
                .Add(New DataColumn("record_date"))
                .Add(New DataColumn("ipv4_src_addr"))
                .Add(New DataColumn("ipv4_dst_addr"))
                .Add(New DataColumn("src_port", GetType(UInt16)))
                .Add(New DataColumn("dst_port", GetType(UInt16)))
                .Add(New DataColumn("protocol_id"))
                .Add(New DataColumn("type_of_service"))
                .Add(New DataColumn("in_bytes", GetType(SqlTypes.SqlInt64)))
                .Add(New DataColumn("out_bytes", GetType(SqlTypes.SqlInt64)))
                .Add(New DataColumn("delta_seconds"))
                .Add(New DataColumn("input_interface_id"))
                .Add(New DataColumn("output_interface_id"))
                .Add(New DataColumn("direction", GetType(SqlTypes.SqlBoolean)))
                .Add(New DataColumn("is_processed", GetType(SqlTypes.SqlBoolean)))
                .Add(New DataColumn("in_pkts", GetType(SqlTypes.SqlInt32)))
                .Add(New DataColumn("out_pkts", GetType(SqlTypes.SqlInt32)))
                .Add(New DataColumn("first_switched"))
                .Add(New DataColumn("src_tos"))
                .Add(New DataColumn("dst_tos"))
            End With
        Catch ex As Exception
            ' Any failure while adding columns is rethrown as a plain Exception carrying the inner
            ' message.
            Throw New Exception("FlowRecordsStorageAggregator.CreateTable: Stato mentale invalido: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Both timers raise their callbacks on thread-pool threads, so polls and flushes can run
    ''' alongside WriteFlowRecord calls.
    ''' </summary>
    Private Sub CreateReceiveTimer()

        ' Due time 0 runs the first poll at once and period 3600000 ms repeats it hourly; each
        ' tick opens its own connection and disposes it in Finally.
        Me.receive_timer_ = New Threading.Timer(New Threading.TimerCallback(Sub(ByVal msg As Object)
                                                                                Dim conn As SqlConnection = New SqlConnection(Me.connection_string_)
                                                                                Try
                                                                                    Try
                                                                                        Logger.Debug("Receive timer inizio polling cmd_queue")
                                                                                        conn.Open()
                                                                                        ' DeriveParameters needs the open connection, so the
                                                                                        ' command is built only after Open; the
                                                                                        ' @current_date lookup below fails if the procedure
                                                                                        ' does not declare that parameter.
                                                                                        Dim select_command As SqlCommand = ProcedureCommandFactory.CreateStoredProcedureCommand(conn, "up_cmd_queue_select", True)
                                                                                        Dim value As Object = Nothing
                                                                                        select_command.Parameters("@current_date").Value = New SqlTypes.SqlDateTime(Date.Now)
                                                                                        value = select_command.ExecuteScalar
                                                                                        ' ExecuteScalar gives Nothing when no row comes
                                                                                        ' back, which skips processing; a DBNull result
                                                                                        ' becomes an empty string that Boolean.Parse
                                                                                        ' rejects, landing in the Catch. Only text that
                                                                                        ' parses as True, such as "True" or "true", runs the
                                                                                        ' procedure.
                                                                                        If Not value Is Nothing AndAlso Boolean.Parse(value.ToString) Then
                                                                                            Logger.Debug("Receive timer invoca ProcessRecords")
                                                                                            Dim update_command As SqlCommand = New SqlCommand("ups_FlowElementaryRecordInOut_process", conn)

                                                                                            update_command.CommandType = CommandType.StoredProcedure
                                                                                            ' 1200 s allows the processing procedure up to
                                                                                            ' twenty minutes, against the 30 s default command
                                                                                            ' timeout.
                                                                                            update_command.CommandTimeout = 1200

                                                                                            update_command.ExecuteNonQuery()
                                                                                        End If
                                                                                    Catch ex As Exception
                                                                                        Logger.Exception(ex)
                                                                                    End Try
                                                                                    Logger.Debug("Receive timer termine")
                                                                                Finally
                                                                                    conn.Dispose()
                                                                                End Try
                                                                            End Sub), Nothing, 0, 3600000)

        ' AutoReset stays at its default of True, so FlushData runs every interval even when no
        ' rows arrived; Elaborate then returns early on the empty table.
        Me.flush_timer_ = New System.Timers.Timer(Me.GetFlushInterval())

        AddHandler Me.flush_timer_.Elapsed, Sub(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
                                                          Me.FlushData()
                                                      End Sub

        Me.flush_timer_.Start()

    End Sub

    ''' <summary>
    ''' A record is dropped, with only a log entry, when its exporter cannot be stored, when an
    ''' interface fails the cache-size check, or when any assignment throws; a dropped record never
    ''' reaches the table.
    ''' </summary>
    Public Sub WriteFlowRecord(ByVal fr As FlowRecord)
        Try
            Try
                ' Database inserts for new exporters and interfaces run while this lock is held,
                ' so FlushData and other writers wait for those round trips.
                SyncLock Me.table_lock_
                    Dim row As DataRow = Me.flow_records_table_.NewRow

                    Dim exporter_id As UInteger = AddressHelpers.AddressToUInt(fr.FlowExporter.Address)
                    Dim exporter_db_id As Integer = -1

                    ' exporters_ maps the raw address to the database id; on a miss the exporter
                    ' is stored and its id is then read back from the cache.
                    If Not Me.exporters_.TryGetValue(exporter_id, exporter_db_id) Then

                        ' A failed insert is not cached, so the next record from the same exporter
                        ' tries the insert again.
                        If Not Me.StoreExporter(exporter_id) Then
                            Return
                        Else
                            Me.exporters_.TryGetValue(exporter_id, exporter_db_id)
                        End If
                    End If

                    row(0) = New SqlTypes.SqlGuid(Guid.NewGuid)
                    row(1) = exporter_db_id
                    row(2) = fr.RecordDate
                    row(3) = fr.ipv4SrcAddr
                    row(4) = fr.ipv4DstAddr
                    row(5) = fr.SrcPort
                    row(6) = fr.DstPort
                    row(7) = fr.ProtocolID
                    row(8) = fr.TypeOfService
                    row(9) = New SqlTypes.SqlInt64(fr.inBytes)
                    row(10) = New SqlTypes.SqlInt64(fr.outBytes)
                    row(16) = CInt(fr.InPKTS)
                    row(17) = CInt(fr.OutPKTS)
                    ' If returns DBNull.Value when GetHexString yields Nothing, so an absent field
                    ' is written as a database null.
                    row(18) = If(CObj(NetworkConverter.GetHexString(fr.TryGetField(TemplateType.FIRST_SWITCHED))), DBNull.Value)
                    row(19) = If(CObj(NetworkConverter.GetHexString(fr.TryGetField(TemplateType.IP_TOS))), DBNull.Value)
                    row(20) = fr.NextHopIP

                    Dim delta As UInt32 = fr.GetDeltaSeconds
                    ' delta is unsigned, so this test only catches zero; a zero delta is stored as
                    ' 1 and the column never holds 0.
                    If delta <= 0 Then
                        delta = 1
                    End If
                    row(11) = delta

                    ' IsOverInterfaceLimit returns True only for an uncached interface once the cache
                    ' holds more entries than the limit. Interfaces already cached always pass.
                    If Not Me.GetMaxCacheSize() = -1 Then
                        ' A rejected input interface ends the call before StoreInterface runs for
                        ' this record.
                        If Me.IsOverInterfaceLimit(fr.InputInterfaceID, exporter_id) Then
                            Return
                        End If
                    End If

                    row(12) = fr.InputInterfaceID
                    ' StoreInterface logs its own errors and returns normally, so the row is kept
                    ' even when the insert fails; the pair stays uncached and is retried on its
                    ' next appearance.
                    Me.StoreInterface(fr.InputInterfaceID, exporter_id)

                    If Not Me.GetMaxCacheSize() = -1 Then
                        ' The input interface is already inserted and cached by now, so rejecting
                        ' the output interface drops the row but keeps that registration.
                        If Me.IsOverInterfaceLimit(fr.OutputInterfaceID, exporter_id) Then
                            Return
                        End If
                    End If

                    row(13) = fr.OutputInterfaceID
                    Me.StoreInterface(fr.OutputInterfaceID, exporter_id)

                    ' Direction's text must be one SqlBoolean.Parse accepts; otherwise the Catch
                    ' logs it and the record is dropped.
                    row(14) = SqlTypes.SqlBoolean.Parse(fr.Direction.ToString) ' e' questa la direzione

                    ' to be processed
                    row(15) = SqlTypes.SqlBoolean.True

                    Me.flow_records_table_.Rows.Add(row)
                End SyncLock

            Catch ex As Exception

                ' Only the failing record is lost; the rows already buffered stay for the flush.
                Logger.Exception(ex)
                Return
            End Try

            Logger.Debug("Store flowrecord: {0} attualmente in flow_records_table_, soglia massima: {1}", Me.flow_records_table_.Rows.Count, Me.GetBatchSize())

            ' Reaching the batch size, for example the 200th buffered row under the default,
            ' flushes from the calling thread after the lock is released; a record that returned
            ' early skips this check and waits for the next write or the timer.
            If Me.flow_records_table_.Rows.Count >= Me.GetBatchSize() Then

                Me.FlushData()

            End If
        Catch ex As Exception
            Logger.Exception(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Receives the table FlushData detached; if the copy fails the exception is logged and that
    ''' batch's rows are discarded, since nothing puts them back.
    ''' </summary>
    Private Sub Elaborate(ByVal state As Object)
        Dim dt As DataTable = CType(state, DataTable)

        If dt Is Nothing Then
            Return
        End If

        If dt.Rows.Count <= 0 Then
            Return
        End If

        Try
            Dim conn As SqlConnection = New SqlConnection(Me.connection_string_)

            Try
                conn.Open()

                Dim bulk_copy As SqlBulkCopy = New SqlBulkCopy(conn)


                ' With no ColumnMappings, SqlBulkCopy pairs columns by ordinal, so CreateTable's
                ' column order must match FlowElementaryRecord_temp.
                bulk_copy.DestinationTableName = "FlowElementaryRecord_temp"
                With bulk_copy

                    .WriteToServer(dt)
                    .Close()
                End With

                Logger.Debug("Dumped {0} FlowRecord into FlowElementaryRecord", dt.Rows.Count)
            Finally
                conn.Dispose()
            End Try
        Catch ex As Exception
            Logger.Exception(ex)
        End Try

    End Sub

    ' Memorizza e aggiorna lo stato di storage di un esportatore.
    Private Function StoreExporter(ByVal address As UInt32) As Boolean
        ' Returns True when the exporter is already cached or the insert succeeds, and False after
        ' logging any failure, which makes WriteFlowRecord drop the record.
        Try
            If Not Me.exporters_.ContainsKey(address) Then
                Dim conn As SqlConnection = New SqlConnection(Me.connection_string_)

                Try
                    conn.Open()

                    Dim insert_command As SqlCommand = ProcedureCommandFactory.CreateStoredProcedureCommand(conn, "upi_FlowExporter", True)

                    ' @id receives the raw unsigned address, the same value that keys exporters_.
                    insert_command.Parameters("@id").Value = address
                    insert_command.Parameters("@address").Value = AddressHelpers.IPv4ToString(address)
                    insert_command.Parameters("@type_id").Value = 1

                    insert_command.ExecuteNonQuery()

                    ' DeriveParameters lists the return value first, so Parameters(0) holds the id
                    ' the procedure returns; if that value is not an Integer, DirectCast throws
                    ' and the exporter stays uncached.
                    Me.exporters_.Add(address, DirectCast(insert_command.Parameters(0).Value, Integer))

                Finally
                    conn.Dispose()
                End Try
            End If

            Return True

        Catch ex As Exception
            Logger.Exception(ex)

            Return False
        End Try
    End Function

    ' Flush of exporter interface
    Private Sub StoreInterface(ByVal id As Integer, ByVal exporter_address As UInt32)
        ' The key pairs the raw exporter address, not its database id, with the interface index,
        ' the same way IsOverInterfaceLimit builds it, so both look up the same entries.
        Dim interface_key As ExporterInterfaceKey = New ExporterInterfaceKey With {._exporterAddress = exporter_address, ._interfaceId = id}

        Try
            ' A pair reaches the database only while uncached, and it is cached after a successful
            ' insert, so later records with it skip the round trip.
            If Not Me.interfaces_.ContainsKey(interface_key) Then
                Dim conn As SqlConnection = New SqlConnection(Me.connection_string_)
                Try
                    conn.Open()

                    Dim insert_command As SqlCommand = ProcedureCommandFactory.CreateStoredProcedureCommand(conn, "upi_FlowExporterInterface", True)

                    insert_command.Parameters("@index").Value = id
                    With insert_command.Parameters("@description")
                        .Value = String.Concat("Interfaccia ", id, " dell'esportatore ", AddressHelpers.IPv4ToString(exporter_address), "")

                    End With
                    ' @id takes the exporter's raw address, as in StoreExporter, rather than the
                    ' id StoreExporter reads back.
                    insert_command.Parameters("@id").Value = exporter_address

                    insert_command.ExecuteNonQuery()
                    ' The stored value is always True; the dictionary works as a set of known
                    ' pairs.
                    Me.interfaces_.Add(interface_key, True)
                Finally
                    conn.Dispose()
                End Try
            End If
        Catch ex As Exception
            Logger.Exception(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the pair is not cached and the cache is over
    ''' the limit. For example, with a limit of 100 and 101 cached entries, new interfaces are
    ''' rejected and known ones are accepted.
    ''' </summary>
    Private Function IsOverInterfaceLimit(ByVal id As Integer, ByVal exporter_address As UInt32) As Boolean
        Dim interface_key As ExporterInterfaceKey = New ExporterInterfaceKey With {._exporterAddress = exporter_address, ._interfaceId = id}

        ' The comparison is strict, so with a limit of 100 the cache still admits a 101st pair
        ' before new ones are turned away.
        Return Not Me.interfaces_.ContainsKey(interface_key) AndAlso Me.interfaces_.Count > Me.GetMaxCacheSize()
    End Function

    ''' <summary>
    ''' Each flush starts its own foreground thread, so copies can overlap and the process waits for
    ''' running copies before it exits.
    ''' </summary>
    Private Sub FlushData()
        Try
            Dim dt As DataTable
            SyncLock Me.table_lock_
                dt = Me.flow_records_table_
                ' CreateTable replaces flow_records_table_ before the lock is released, so no
                ' writer can add a row to the detached table.
                Me.CreateTable()
            End SyncLock

            Dim thd As Thread = New Thread(New ParameterizedThreadStart(AddressOf Me.Elaborate))

            thd.Name = "ElaborateFlowRecords"
            thd.Start(dt)

        Catch ex As Exception
            Logger.Exception(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every database call opens its own connection from this string and disposes it when done.
    ''' </summary>
    Private connection_string_ As String

    ' Dati globali per il salvataggio.
    Private flow_records_table_ As DataTable
    ' Writers and the flush lock this, not the table, which FlushData replaces.
    Private table_lock_ As New Object
#Region "Timer"
    ''' <summary>
    ''' Kept in a field so the Threading.Timer stays referenced; an unreferenced one can be
    ''' garbage-collected and stop firing.
    ''' </summary>
    Private receive_timer_ As Threading.Timer
    Private flush_timer_ As System.Timers.Timer
#End Region

    ''' <summary>
    ''' Filled only by StoreExporter and never trimmed, so each exporter's insert succeeds at most
    ''' once per writer instance.
    ''' </summary>
    Private exporters_ As Dictionary(Of UInt32, Integer) = New Dictionary(Of UInteger, Integer)
    ''' <summary>
    ''' Its Count is what IsOverInterfaceLimit compares against the maximum cache size.
    ''' </summary>
    Private interfaces_ As Dictionary(Of ExporterInterfaceKey, Boolean) = New Dictionary(Of ExporterInterfaceKey, Boolean)
    Private send_max_buffersize_ As Integer
    Private max_cache_size_ As Integer
    Private send_max_interval_ As Integer
End Class
