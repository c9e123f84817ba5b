Imports System.Threading
Imports QuataRo.FlowCollector.Storage

Namespace FlowCollector.Aggregator

    ''' <summary>
    ''' Base of the aggregators the service creates: they take the records from the flows storage and
    ''' write them out until stopped.
    ''' </summary>
    Public MustInherit Class IFlowAggregator

        Public Sub New(ByVal flowsStorage As FlowsStorage, ByVal mre As ManualResetEvent)
        End Sub

        Public MustOverride Function Start() As Boolean
        Public MustOverride Function [Stop]() As Boolean
        Public MustOverride Function IsRunning() As Boolean
        Public MustOverride Property Configuration() As IPCollector.FlowCollectorConfig

    End Class

End Namespace
