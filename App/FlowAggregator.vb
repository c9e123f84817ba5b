' Merges incoming flow records into a keyed in-memory buffer and hands batches to a storage
' backend on background threads. A worker thread polls the source FlowsStorage once a second. For
' each record it builds a key from the configured key fields, then either merges the record into
' the buffered one with the same key or adds it. FlushBuffer swaps the buffer for an empty one
' under flowsLock and writes the old one from a separate dump thread. It runs from the flush
' timer, when the buffer passes its configured maximum, and from Stop. Configuration must be set
' before Start.
Imports System.Threading
Imports QuataRo
Imports QuataRo.FlowCollector.Configuration
Imports QuataRo.FlowCollector.Aggregator
Imports QuataRo.FlowCollector.Storage
Imports QuataRo.FlowCollector.Protocols
Imports QuataRo.FlowCollector.Aggregator.Standalone


Friend NotInheritable Class FlowAggregator

    Inherits FlowCollector.Aggregator.IFlowAggregator
    Implements IDisposable

    ''' <summary>
    ''' Runs ExecuteAggregation; started by Start and joined by Stop.
    ''' </summary>
    Private workerThread As Thread

    Private mre As ManualResetEvent

    ''' <summary>
    ''' Source of incoming records, drained by ExecuteAggregation through GetRecords; distinct from
    ''' TargetStorage, which receives the flushed batches.
    ''' </summary>
    Private storage As FlowsStorage

    ''' <summary>
    ''' Buffered flows keyed by FlowKey; created when the worker thread starts and replaced by a new
    ''' dictionary under flowsLock on each flush.
    ''' </summary>
    Private _aggregatedFlows As Dictionary(Of FlowKey, FlowRecord)
    Private flowsLock As New Object
    Private _isRunning As Boolean
    ''' <summary>
    ''' Key fields, in the order their bytes are concatenated into a FlowKey; rebuilt each time
    ''' Configuration is set.
    ''' </summary>
    Private keyList As List(Of TemplateType)
    Private flushTimer As System.Threading.Timer
    ''' <summary>
    ''' Reconnect timer; it is non-Nothing only while a retry is pending after a failed Connect,
    ''' which lets the dump thread avoid starting a second one.
    ''' </summary>
    Private _connectTimer As System.Threading.Timer

    Private _configuration As IPCollector.FlowCollectorConfig
    Private standaloneConfiguration As New FlowCollector.Aggregator.Standalone.StandaloneAggregatorConfiguration
    Private m_storage As StorageBase

    Public Sub New(ByVal flowsStorage As FlowsStorage, ByVal mre As ManualResetEvent)
        MyBase.New(flowsStorage, mre)

        Dim t As New Thread(AddressOf ExecuteAggregation)
        t.Name = "Standalone Aggregator Tick"

        Me.workerThread = t
        Me.mre = mre

        storage = flowsStorage

    End Sub

    Private Property TargetStorage() As StorageBase
        Get
            Return Me.m_storage
        End Get
        Set(ByVal value As StorageBase)
            Me.m_storage = value
        End Set
    End Property

    Public Overrides Function Start() As Boolean

        ' Uses the storage named in the standalone options, so Configuration must already be set;
        ' Start returns True whether or not this first connect succeeds.
        TargetStorage = StorageFactory.GetStorage(standaloneConfiguration.Storage)
        connectToStorage()

        _isRunning = True

        workerThread.Start()

        ' One-shot timer rearmed at the end of each callback while running, so flush callbacks
        ' never overlap and none is rearmed after Stop.
        flushTimer = New System.Threading.Timer(New TimerCallback(Sub(ByVal obj As Object)
                                                                     Logger.Debug("flush cache")
                                                                     FlushBuffer()
                                                                     If _isRunning Then flushTimer.Change(Configuration.DatabaseFlushInterval, System.Threading.Timeout.Infinite)
                                                                 End Sub), Nothing, Configuration.DatabaseFlushInterval, System.Threading.Timeout.Infinite)

        Return True
    End Function

    Private Sub connectToStorage()


        Try
            TargetStorage.Connect()

        Catch ex As Exception
            Logger.Error("Error connecting to the storage, Start() is going to return an error:", ex.Message)
            ' On failure, retries every 60 seconds with a one-shot timer; success stops and drops
            ' the timer, and each failure rearms it unless it has been cleared.
            Me._connectTimer = New System.Threading.Timer(New TimerCallback(Sub(ByVal obj As Object)
                                                                                Try
                                                                                    TargetStorage.Connect()

                                                                                    Logger.Status("Storage connected")

                                                                                    _connectTimer.Change(Timeout.Infinite, Timeout.Infinite)
                                                                                    _connectTimer = Nothing


                                                                                Catch ex2 As Exception
                                                                                    If Me._connectTimer IsNot Nothing Then
                                                                                        Me._connectTimer.Change(60000, Timeout.Infinite)
                                                                                    End If

                                                                                End Try
                                                                            End Sub), Nothing, 60000, Timeout.Infinite)
        End Try


    End Sub

    ''' <summary>
    ''' Join waits for the worker to finish its current pass; the flows it buffered are then
    ''' flushed. Dump threads already started run on by themselves.
    ''' </summary>
    Public Overrides Function [Stop]() As Boolean
        _isRunning = False
        If Me.flushTimer IsNot Nothing Then
            flushTimer.Change(Timeout.Infinite, Timeout.Infinite)
        End If


        Try
            ' Join returns once the worker sees _isRunning is False, which can take up to its
            ' one-second sleep plus one pass; any exception here is swallowed, so Stop still
            ' returns True.
            workerThread.Join()
            FlushBuffer()
        Catch
        End Try

        Return True
    End Function

    Public Overrides Function IsRunning() As Boolean
        Return Me._isRunning
    End Function

    Public Overrides Property Configuration() As IPCollector.FlowCollectorConfig
        Get
            Return Me._configuration
        End Get
        Set(ByVal value As IPCollector.FlowCollectorConfig)
            Me._configuration = value

            keyList = New List(Of TemplateType)

            Try
                ' Reads Configuration back, so _configuration must be assigned first; the current
                ' standalone options seed the XML parse of AggregatorSpecialOptions.
                Me.standaloneConfiguration = SerializeExtensions.Serializer.FromXML(Of FlowCollector.Aggregator.Standalone.StandaloneAggregatorConfiguration)(Me.standaloneConfiguration, Configuration.AggregatorSpecialOptions)

                For Each templateToExtract As String In Me.standaloneConfiguration.AggregateKeyFields
                    ' Each key field name must match a TemplateType member name exactly, or
                    ' Enum.Parse throws.
                    keyList.Add(CType(System.[Enum].Parse(GetType(TemplateType), templateToExtract), TemplateType))
                Next
            Catch
                ' Any failure falls back to the four address fields; names parsed before the
                ' failure stay in front of them.
                keyList.AddRange({TemplateType.IPV6_SRC_ADDR, TemplateType.IPV6_DST_ADDR, TemplateType.IPV4_SRC_ADDR, TemplateType.IPV4_DST_ADDR})
            End Try

        End Set
    End Property


    Private Sub ExecuteAggregation(ByVal state As Object)
        Try
            Me._aggregatedFlows = New Dictionary(Of FlowKey, FlowRecord)

            While Me._isRunning
                ' Polls once a second; _isRunning is checked only between polls.
                Thread.Sleep(1000)

                Dim flows = storage.GetRecords()
                If flows Is Nothing Then Continue While

                If flows.Count > 0 Then
                    Logger.Debug("processing flows:", flows.Count)
                    SyncLock flowsLock
                        Logger.Debug("new record added to cache, totala record", Me._aggregatedFlows.Count)
                        For Each flow In flows

                            ' A record with none of the key fields gets an empty key.
                            Dim fingerPrint As FlowKey = BuildFlowKey(flow, keyList)

                            Dim temp As FlowRecord = Nothing

                            ' Empty keys never match under FlowKey.Equals and get a fresh hash
                            ' each time, so such records skip the lookup and each is kept as its
                            ' own entry.
                            If fingerPrint.Bytes.Length > 0 AndAlso Me._aggregatedFlows.TryGetValue(fingerPrint, temp) Then
                                ' Folds the new record into the buffered one with the same key;
                                ' the new record itself is not stored.
                                FlowCollector.Aggregator.Standalone.AggregateProcessor.Aggregate(temp, flow)
                                If Configuration.LogLevel = LogLevels.debug Then
                                    Logger.Debug(String.Format("The flow {0} aggregated into existent one, total active flow {1}", temp, Me._aggregatedFlows.Count))
                                End If

                            Else
                                Me._aggregatedFlows.Add(fingerPrint, flow)

                                If Configuration.LogLevel = LogLevels.debug Then
                                    Logger.Debug(String.Format("The flow {0} is totally new, total active flow {1}", flow, Me._aggregatedFlows.Count))
                                End If
                            End If
                        Next
                    End SyncLock

                    ' Checked after the lock is released. With a maximum of 1000, for example, a
                    ' flush starts at 1001 entries; 0 or less disables the check.
                    If standaloneConfiguration.MaximumBufferedFlows > 0 AndAlso Me._aggregatedFlows.Count > standaloneConfiguration.MaximumBufferedFlows Then
                        Logger.Info("Maximum number of buffered flow reached, starting dump")
                        FlushBuffer()
                    End If

                End If

            End While


            Logger.Status("Exiting from StandaloneAggregator tick")
        Catch ex As ThreadAbortException
            Logger.[Status]("ThreadException")
        Catch ex As Exception
            Logger.Exception("Exceptio in standaloneAggregatorTick", ex)
        End Try
    End Sub


    Public Sub FlushBuffer()

        Try
            ' The Count test runs outside the lock; an empty buffer starts no dump thread.
            If Me._aggregatedFlows.Count > 0 Then
                Dim tmp As Dictionary(Of FlowKey, FlowRecord)
                SyncLock flowsLock
                    tmp = Me._aggregatedFlows
                    ' Merges and other flushes take the same lock, so the swapped-out one is used
                    ' only by the dump thread.
                    Me._aggregatedFlows = New Dictionary(Of FlowKey, FlowRecord)
                End SyncLock

                ' Each flush gets its own thread, so the caller (worker, timer or Stop) does not
                ' wait on storage writes.
                Dim dumpJob As New Thread(New ParameterizedThreadStart(
                    Sub(obj)
                        Dim records As Dictionary(Of FlowKey, FlowRecord) = CType(obj, Dictionary(Of FlowKey, FlowRecord))

                        If Not TargetStorage Is Nothing Then
                            ' Writes only when the storage reports an open connection; a write
                            ' failure is logged and the batch is not retried.
                            If TargetStorage.State = ConnectionState.Open Then
                                Try
                                    TargetStorage.AppendRecords(New List(Of FlowRecord)(records.Values))
                                    TargetStorage.WriteBuffer()
                                Catch ex As Exception
                                    Logger.Exception(ex)
                                End Try

                                Return
                            End If


                        End If

                        ' When the storage is not open the batch is not written; a reconnect
                        ' starts unless a retry timer is already pending.
                        If (Not TargetStorage Is Nothing) AndAlso (Me._connectTimer Is Nothing) Then connectToStorage()

                    End Sub))

                dumpJob.Name = String.Format("Thread classico dump - record: {0}, {1}", tmp.Count, Date.Now)
                dumpJob.Start(tmp)
            End If
        Catch ex As Exception
            Logger.Exception(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Stops the worker if it is running and releases the flush and reconnect timers.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _isRunning Then Me.Stop()

        If flushTimer IsNot Nothing Then flushTimer.Dispose()
        If _connectTimer IsNot Nothing Then _connectTimer.Dispose() : _connectTimer = Nothing

    End Sub
End Class
