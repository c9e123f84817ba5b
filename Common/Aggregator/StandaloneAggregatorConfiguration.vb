Namespace FlowCollector.Aggregator.Standalone

    ''' <summary>
    ''' Options of the standalone aggregator, kept as an XML string in FlowCollectorConfig.AggregatorSpecialOptions.
    ''' </summary>
    <Serializable()>
    Public Class StandaloneAggregatorConfiguration
        ''' <summary>Names of the TemplateType fields whose values form the aggregation key, in key order.</summary>
        Public Property AggregateKeyFields As New List(Of String)
        Public Property Storage As New StorageProperties
        ''' <summary>Buffered flows above this count start a flush; 0 disables it.</summary>
        Public Property MaximumBufferedFlows As Integer
    End Class

End Namespace
