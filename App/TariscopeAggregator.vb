Imports System.Threading
Imports QuataRo.FlowCollector.Storage

''' <summary>
''' Legacy aggregation: once a second the pending records are taken from FlowsStorage and handed to
''' a FlowRecordWriter on the configured connection string, which bulk-copies them to SQL Server.
''' </summary>
Friend NotInheritable Class TariscopeAggregator
    Inherits FlowCollector.Aggregator.IFlowAggregator

    Private ReadOnly storage As FlowsStorage
    Private workerThread As Thread
    Private writer As FlowRecordWriter
    Private _isRunning As Boolean
    Private _configuration As IPCollector.FlowCollectorConfig

    Public Sub New(ByVal flowsStorage As FlowsStorage, ByVal mre As ManualResetEvent)
        MyBase.New(flowsStorage, mre)
        storage = flowsStorage
    End Sub

    Public Overrides Function Start() As Boolean
        writer = New FlowRecordWriter(Configuration.ConnectionString)
        _isRunning = True
        workerThread = New Thread(AddressOf ExecuteAggregation)
        workerThread.Name = "Legacy Aggregator Tick"
        workerThread.Start()
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        _isRunning = False
        If workerThread IsNot Nothing Then workerThread.Join()
        Return True
    End Function

    Public Overrides Function IsRunning() As Boolean
        Return _isRunning
    End Function

    Public Overrides Property Configuration() As IPCollector.FlowCollectorConfig
        Get
            Return _configuration
        End Get
        Set(ByVal value As IPCollector.FlowCollectorConfig)
            _configuration = value
        End Set
    End Property

    Private Sub ExecuteAggregation()
        While _isRunning
            Thread.Sleep(1000)
            Try
                Dim flows = storage.GetRecords()
                If flows Is Nothing Then Continue While
                For Each flow In flows
                    writer.WriteFlowRecord(flow)
                Next
            Catch ex As Exception
                Logger.Exception(ex)
            End Try
        End While
    End Sub

End Class
