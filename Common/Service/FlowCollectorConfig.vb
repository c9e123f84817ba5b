Namespace IPCollector

  ''' <summary>
  ''' The collector configuration, saved as XML in the data folder as &lt;service id&gt;.v3.xml.
  ''' </summary>
  Public Class FlowCollectorConfig

    Public Enum AggregatorTypeEnum
      AggregateOnWrite
      LegacyBAM
      ComplexAllInOne
      Tcp
      DBAggregate
      BinAggregate
    End Enum

    Public Enum CompressionModeEnum
      None
      Zip
      GZip
    End Enum

    Public Enum NewLogPeriodEnum
      Hourly
      Daily
      Monthly
    End Enum

    Public AggregateType As AggregatorTypeEnum = AggregatorTypeEnum.AggregateOnWrite
    Public ServiceID As String = String.Empty
    Public ConnectionString As String = String.Empty
    Public BinLogPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "FlowCollector")
    Public TextLogPath As String = String.Empty
    Public Ports As String = "2055"
    Public LogLevel As LogLevels = LogLevels.Default
    Public CompressionMode As CompressionModeEnum = CompressionModeEnum.None
    Public NewLogPeriod As NewLogPeriodEnum = NewLogPeriodEnum.Daily
    Public RespectTimeZone As Boolean
    Public MaxBinFileSize As Long = 10485760
    Public MaxRecordsInBuffer As Integer = 10000
    Public DatabaseFlushInterval As Integer = 60000
    Public Filter As String = String.Empty
    Public AggregatorSpecialOptions As String = String.Empty
    Public FlowSources As New List(Of FlowSource)

  End Class

  ''' <summary>
  ''' A flow exporter known to the collector.
  ''' </summary>
  Public Class FlowSource
    Public Property Address As String
    Public Property Description As String
    Public Property IsActive As Boolean
  End Class

End Namespace
