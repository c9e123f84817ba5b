Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports FlowCollector.Aggregator.Standalone
Imports IPCollector
Imports MySql.Data.MySqlClient
Imports QuataRo.FlowCollector.Protocols
Imports QuataRo.FlowCollector.Storage

Public Class AggregationTests
    Implements IDisposable

    Private ReadOnly _started As New List(Of FlowCollector.Aggregator.IFlowAggregator)

    Private Const MariaDb As String = "Server=127.0.0.1;Port={0};User Id=flow;Password=flow;Database=flowagg_test"

    ' ---- helpers ----

    Private Shared Function Rec(src As String, dst As String, bytes As Long, pkts As Long) As FlowRecord
        Dim r As New FlowRecord With {.FlowExporter = IPAddress.Loopback}
        r.Fields(TemplateType.IPV4_SRC_ADDR) = IPAddress.Parse(src).GetAddressBytes()
        r.Fields(TemplateType.IPV4_DST_ADDR) = IPAddress.Parse(dst).GetAddressBytes()
        r.Fields(TemplateType.IN_BYTES) = BitConverter.GetBytes(bytes).Reverse().ToArray()
        r.Fields(TemplateType.IN_PKTS) = BitConverter.GetBytes(pkts).Reverse().ToArray()
        Return r
    End Function

    ''' <summary>The aggregator as the service creates it for AggregateOnWrite.</summary>
    Private Function StartAggregator(storage As StorageProperties, flushMs As Integer, maxBuffered As Integer, ParamArray keys As String()) As FlowsStorage
        Dim options As New StandaloneAggregatorConfiguration With {.Storage = storage, .MaximumBufferedFlows = maxBuffered}
        options.AggregateKeyFields.AddRange(keys)
        Dim config As New FlowCollectorConfig
        config.DatabaseFlushInterval = flushMs
        config.AggregatorSpecialOptions = SerializeExtensions.Serializer.ToXML(Of StandaloneAggregatorConfiguration)(options)
        Dim flows As New FlowsStorage
        Dim aggregator As New FlowAggregator(flows, New ManualResetEvent(False))
        aggregator.Configuration = config
        Assert.True(aggregator.Start())
        _started.Add(aggregator)
        Return flows
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _started.ForEach(Sub(a) a.Stop())
    End Sub

    Private Shared Function WaitFor(condition As Func(Of Boolean), ms As Integer) As Boolean
        Dim sw = Stopwatch.StartNew()
        Do
            Try
                If condition() Then Return True
            Catch
            End Try
            Thread.Sleep(200)
        Loop While sw.ElapsedMilliseconds < ms
        Return False
    End Function

    Private Shared Function CsvStorage(path As String) As StorageProperties
        Dim s As New StorageProperties With {.Type = EnumStorageType.Csv, .ConnectionString = path, .ColumnDelimiter = ";"}
        s.Fields.AddRange({"varchar(15),IPV4_SRC_ADDR", "varchar(15),IPV4_DST_ADDR", "bigint,IN_BYTES", "bigint,IN_PKTS", "int,L4_SRC_PORT"})
        Return s
    End Function

    Private Shared Function Lines(path As String) As String()
        Return If(File.Exists(path), File.ReadAllLines(path), New String() {})
    End Function

    Private Shared Function MySql(sql As String, Optional database As String = "flowagg_test") As Object
        Using c As New MySqlConnection(String.Format("Server=127.0.0.1;User Id=flow;Password=flow;Database={0}", database))
            c.Open()
            Return New MySqlCommand(sql, c).ExecuteScalar()
        End Using
    End Function

    Private Shared Function NewTable() As String
        MySql("CREATE DATABASE IF NOT EXISTS flowagg_test", "mysql")
        Dim table As String = "flows_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        MySql(String.Format("CREATE TABLE {0} (IPV4_SRC_ADDR varchar(40), IPV4_DST_ADDR varchar(40), IN_BYTES bigint, IN_PKTS bigint, L4_SRC_PORT int)", table))
        Return table
    End Function

    Private Shared Function MySqlStorage(port As Integer, table As String) As StorageProperties
        Dim s = CsvStorage(Nothing)
        s.Type = EnumStorageType.MySqlDatabase
        s.ConnectionString = String.Format(MariaDb, port)
        s.TargetTableName = table
        Return s
    End Function

    Private Shared Sub Pipe(source As TcpClient, target As TcpClient)
        Dim t As New Thread(Sub()
                                Try
                                    source.GetStream().CopyTo(target.GetStream())
                                Catch
                                End Try
                            End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ' ---- jobs ----

    <Fact>
    Public Sub CsvJob_MergesOnKeyAndWritesOnFlushInterval()
        Dim path = IO.Path.GetTempFileName()
        File.Delete(path)
        Dim flows = StartAggregator(CsvStorage(path), 1000, 0, "IPV4_SRC_ADDR")
        flows.AddRecord(Rec("10.0.0.1", "10.0.0.9", 100, 1))
        flows.AddRecord(Rec("10.0.0.1", "10.0.0.8", 50, 2))
        flows.AddRecord(Rec("10.0.0.2", "10.0.0.9", 7, 1))
        Assert.True(WaitFor(Function() Lines(path).Length = 2, 10000))
        ' Merged into the first record: its addresses, bytes and packets added up; a missing field is empty.
        Assert.Equal({"10.0.0.1;10.0.0.9;150;3;", "10.0.0.2;10.0.0.9;7;1;"}, Lines(path).OrderBy(Function(l) l).ToArray())
    End Sub

    <Fact>
    Public Sub CsvJob_WritesWhenBufferPassesMaximum()
        Dim path = IO.Path.GetTempFileName()
        Dim flows = StartAggregator(CsvStorage(path), 600000, 2, "IPV4_SRC_ADDR")
        flows.AddRecord(Rec("10.0.0.1", "10.0.0.9", 1, 1))
        flows.AddRecord(Rec("10.0.0.2", "10.0.0.9", 1, 1))
        Thread.Sleep(2500)
        Assert.Empty(Lines(path))
        flows.AddRecord(Rec("10.0.0.3", "10.0.0.9", 1, 1))
        Assert.True(WaitFor(Function() Lines(path).Length = 3, 10000))
    End Sub

    <Fact>
    Public Sub MySqlJob_MergedRowsLandInTable()
        Dim table = NewTable()
        Dim flows = StartAggregator(MySqlStorage(3306, table), 1000, 0, "IPV4_SRC_ADDR", "IPV4_DST_ADDR")
        flows.AddRecord(Rec("10.0.0.1", "10.0.0.9", 100, 1))
        flows.AddRecord(Rec("10.0.0.1", "10.0.0.9", 50, 2))
        flows.AddRecord(Rec("10.0.0.1", "10.0.0.8", 5, 1))
        Assert.True(WaitFor(Function() CInt(MySql("SELECT COUNT(*) FROM " & table)) = 2, 10000))
        Assert.Equal(150L, CLng(MySql(String.Format("SELECT IN_BYTES FROM {0} WHERE IPV4_DST_ADDR='10.0.0.9' AND IN_PKTS=3", table))))
    End Sub

    ''' <summary>Storage unreachable at start: the error is logged, the connect is retried after 60 s and later flushes land.</summary>
    <Fact>
    Public Sub MySqlJob_UnreachableServerIsRetriedAndLaterFlushesLand()
        Dim table = NewTable()
        Dim port = FreePort()
        Dim logFolder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Logger.Configure(logFolder, "agg", LogLevels.Default)
        Dim flows = StartAggregator(MySqlStorage(port, table), 1000, 0, "IPV4_SRC_ADDR")
        flows.AddRecord(Rec("10.0.0.1", "10.0.0.9", 1, 1))
        Thread.Sleep(3000)
        Assert.Contains("Error connecting to the storage", File.ReadAllText(IO.Path.Combine(logFolder, "agg.log")))
        ' The server comes back on that port: a forwarder to MariaDB.
        Dim proxy As New TcpListener(IPAddress.Loopback, port)
        proxy.Start()
        Dim accept As New Thread(Sub()
                                     Try
                                         Do
                                             Dim client = proxy.AcceptTcpClient(), server As New TcpClient("127.0.0.1", 3306)
                                             Pipe(client, server)
                                             Pipe(server, client)
                                         Loop
                                     Catch
                                     End Try
                                 End Sub) With {.IsBackground = True}
        accept.Start()
        Try
            Assert.True(WaitFor(Function()
                                    flows.AddRecord(Rec("10.0.0.2", "10.0.0.9", 1, 1))
                                    Return CInt(MySql(String.Format("SELECT COUNT(*) FROM {0} WHERE IPV4_SRC_ADDR='10.0.0.2'", table))) > 0
                                End Function, 130000))
        Finally
            proxy.Stop()
        End Try
        ' The batch flushed while the server was away is dropped.
        Assert.Equal(0, CInt(MySql(String.Format("SELECT COUNT(*) FROM {0} WHERE IPV4_SRC_ADDR='10.0.0.1'", table))))
    End Sub

    <Fact>
    Public Sub SqlServerJob_AggregatorsRunOnPastTheConnectionError()
        Dim storage = CsvStorage(Nothing)
        storage.Type = EnumStorageType.SqlDatabase
        storage.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=Flow;User Id=sa;Password=x;Connect Timeout=2"
        storage.TargetTableName = "flows"
        Dim logFolder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Logger.Configure(logFolder, "sql", LogLevels.Default)
        Dim flows = StartAggregator(storage, 500, 0, "IPV4_SRC_ADDR")
        flows.AddRecord(Rec("10.0.0.1", "10.0.0.9", 1, 1))
        Assert.True(WaitFor(Function() flows.RecordsCount = 0, 5000))
        Assert.Contains("Error connecting to the storage", File.ReadAllText(IO.Path.Combine(logFolder, "sql.log")))

        Dim config As New FlowCollectorConfig With {.ConnectionString = storage.ConnectionString, .AggregateType = FlowCollectorConfig.AggregatorTypeEnum.LegacyBAM}
        Dim legacyFlows As New FlowsStorage
        Dim legacy As New TariscopeAggregator(legacyFlows, New ManualResetEvent(False))
        legacy.Configuration = config
        Assert.True(legacy.Start())
        _started.Add(legacy)
        legacyFlows.AddRecord(Rec("10.0.0.1", "10.0.0.9", 1, 1))
        Assert.True(WaitFor(Function() legacyFlows.RecordsCount = 0, 5000))
        Thread.Sleep(4000)
        Assert.True(legacy.IsRunning())
        ' The writer's queue poll and the exporter registration both fail on the connection.
        Assert.True(Text.RegularExpressions.Regex.Matches(File.ReadAllText(IO.Path.Combine(logFolder, "sql.log")), "SqlException").Count >= 2)
    End Sub

    <Fact>
    Public Sub PureClasses_GiveWhatTheirCommentsSay()
        ' BuildSlices: start 100, duration 60, samples 110 (0.5), 130 (0.8), 200 (0.3).
        Dim loader As New FlowRecordLoader
        Dim intervals = CType(GetType(FlowRecordLoader).GetField("_SamplingIntervals", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(loader), SortedList(Of Integer, List(Of SampleRecord)))
        intervals.Add(5, New List(Of SampleRecord) From {New SampleRecord(5, 110, 0.5F), New SampleRecord(5, 130, 0.8F), New SampleRecord(5, 200, 0.3F)})
        Dim slices = loader.BuildSlices(5, 100, 60)
        Assert.Equal({10UL, 20UL, 30UL}, slices.Select(Function(s) s.GetOffset()).ToArray())
        Assert.Equal({0.5, 0.8, 0.3}, slices.Select(Function(s) Math.Round(s.GetWeight(), 3)).ToArray())
        Assert.Equal(60UL, loader.BuildSlices(7, 100, 60).Single().GetOffset())

        ' StreamMixer changes the array in place.
        Dim data As Byte() = {0}
        Assert.Same(data, StreamMixer.Transform({1, 2, 3}, data))
        Assert.Equal(114, data(0))
    End Sub

    <Fact>
    Public Sub PureClasses_KeysSlicesAndInterfaces()
        ' A long key hashes without overflow; {1, 2} gives 29.
        Assert.Equal(29, New FlowKey With {.Bytes = {1, 2}}.GetHashCode())
        Assert.InRange(New FlowKey With {.Bytes = Enumerable.Repeat(CByte(255), 16).ToArray()}.GetHashCode(), 0, Integer.MaxValue)
        ' Slices sort by offset.
        Dim slices As New List(Of FlowSlice)
        For Each offset In {30UL, 10UL, 20UL}
            slices.Add(New FlowSlice)
            slices.Last().SetOffset(offset)
        Next
        Assert.Equal(-1, slices(1).CompareTo(slices(0)))
        slices.Sort()
        Assert.Equal({10UL, 20UL, 30UL}, slices.Select(Function(s) s.GetOffset()).ToArray())
        ' An unknown id has no input interface.
        Assert.Equal(-1, New InterfaceMap().GetInputInterface(5))
    End Sub

    ' ---- rules ----

    <Fact>
    Public Sub Aggregate_AddsCountersWideningTheirSizeAndWidensTheTimeSpan()
        Dim into = Rec("10.0.0.1", "10.0.0.9", 0, 1)
        into.Fields(TemplateType.IN_BYTES) = {&HFF, &HFF, &HFF, &HF0}
        into.Fields(TemplateType.FIRST_SWITCHED) = {0, 0, 0, 50}
        into.Fields(TemplateType.LAST_SWITCHED) = {0, 0, 0, 60}
        Dim from = Rec("10.0.0.1", "10.0.0.9", &H20, 2)
        from.Fields(TemplateType.FIRST_SWITCHED) = {0, 0, 0, 40}
        from.Fields(TemplateType.LAST_SWITCHED) = {0, 0, 0, 55}
        from.Fields(TemplateType.OUT_BYTES) = {9}
        AggregateProcessor.Aggregate(into, from)
        Assert.Equal(&H100000010L, into.inBytes)
        Assert.Equal(3L, into.InPKTS)
        Assert.Equal(9L, into.outBytes)
        Assert.Equal(40UL, into.GetNumber(TemplateType.FIRST_SWITCHED))
        Assert.Equal(60UL, into.GetNumber(TemplateType.LAST_SWITCHED))
    End Sub

    <Fact>
    Public Sub Keys_FlowsWithoutKeyFieldsNeverMerge()
        Dim path = IO.Path.GetTempFileName()
        Dim flows = StartAggregator(CsvStorage(path), 1000, 0, "L4_SRC_PORT")
        flows.AddRecord(Rec("10.0.0.1", "10.0.0.9", 1, 1))
        flows.AddRecord(Rec("10.0.0.1", "10.0.0.9", 1, 1))
        Assert.True(WaitFor(Function() Lines(path).Length = 2, 10000))
    End Sub

    <Fact>
    Public Sub Csv_UnwritableFileIsNotConnectedAndFlushesAreDropped()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), "flows.csv")
        Dim flows = StartAggregator(CsvStorage(path), 500, 0, "IPV4_SRC_ADDR")
        flows.AddRecord(Rec("10.0.0.1", "10.0.0.9", 1, 1))
        Assert.True(WaitFor(Function() flows.RecordsCount = 0, 5000))
        Thread.Sleep(1500)
        Assert.False(File.Exists(path))
    End Sub

    <Fact>
    Public Sub RateTable_DuplicateTimestampsLeaveNoStaleRate()
        Dim rates As New RateTable
        rates.AddRow(New TimedMeasurement(#1/1/2020#, 2, 1.5D, 1))
        rates.AddRow(New TimedMeasurement(#1/1/2020#, 2, 2D, 1))
        Assert.Equal(20D, rates.ComputeScaledAmount(#1/2/2020#, 2, 10D))
        Assert.Equal(10D, rates.ComputeScaledAmount(#1/2/2020#, 3, 10D))
    End Sub

    <Fact>
    Public Sub RateTable_FailedLoadIsReported()
        Assert.Equal(1, New RateTable().LoadRows(New SqlClient.SqlConnection("Data Source=127.0.0.1,1")))
    End Sub

    <Fact>
    Public Sub RecordWriter_OneFailingRecordKeepsTheBufferedRows()
        Dim writer As New FlowRecordWriter("Data Source=127.0.0.1,1;Initial Catalog=Flow;User Id=sa;Password=x;Connect Timeout=2")
        Dim field = Function(name As String) GetType(FlowRecordWriter).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(writer)
        ' The exporter and its interface 0 are registered already.
        Dim exporter = QuataRo.Shared.Components.AddressHelpers.AddressToUInt(IPAddress.Loopback.Address)
        CType(field("exporters_"), Dictionary(Of UInteger, Integer)).Add(exporter, 1)
        CType(field("interfaces_"), Dictionary(Of ExporterInterfaceKey, Boolean)).Add(New ExporterInterfaceKey With {._exporterAddress = exporter, ._interfaceId = 0}, True)
        writer.WriteFlowRecord(Rec("10.0.0.1", "10.0.0.9", 1, 1))
        ' A record from an IPv6 exporter fails; the buffered row stays.
        Dim v6 = Rec("10.0.0.2", "10.0.0.9", 1, 1)
        v6.FlowExporter = IPAddress.IPv6Loopback
        writer.WriteFlowRecord(v6)
        Assert.Equal(1, CType(field("flow_records_table_"), DataTable).Rows.Count)
    End Sub

    <Fact>
    Public Sub UsageCache_RunsUpToTheConnection()
        Dim cache As New UsageCache With {.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=Flow;User Id=sa;Password=x;Connect Timeout=2"}
        Assert.Throws(Of SqlClient.SqlException)(Sub() cache.GetUsage(1, 1, Date.Today, Date.Today))
    End Sub

End Class
