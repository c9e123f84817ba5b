Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Threading
Imports IPCollector
Imports QuataRo.FlowCollector.Protocols
Imports QuataRo.FlowCollector.Protocols.FlowRecordExtensions
Imports QuataRo.FlowCollector.Storage

Public Class FlowTests

    Private Shared ReadOnly Exporter As IPAddress = IPAddress.Parse("192.0.2.1")
    Private Const ExportSecs As Long = 1700000000

    ' ---- packets, built big-endian ----

    Private Shared Function Pack(ParamArray values As Long()) As Byte()
        ' Pairs of (value, size in bytes).
        Dim bytes As New List(Of Byte)
        For i As Integer = 0 To values.Length - 1 Step 2
            For b As Integer = CInt(values(i + 1)) - 1 To 0 Step -1
                bytes.Add(CByte((values(i) >> (8 * b)) And &HFF))
            Next
        Next
        Return bytes.ToArray()
    End Function

    Private Shared Function Join(ParamArray parts As Byte()()) As Byte()
        Return parts.SelectMany(Function(p) p).ToArray()
    End Function

    ''' <summary>v5, uptime 100 s: record i is 10.0.0.(i+1):(1000+i) to 192.168.1.1:80, TCP, started 10 s before export, 9 s long.</summary>
    Private Shared Function V5(count As Integer) As Byte()
        Dim packet As Byte() = Pack(5, 2, count, 2, 100000, 4, ExportSecs, 4, 0, 4, 1, 4, 0, 2, 0, 2)
        For i As Integer = 0 To count - 1
            packet = Join(packet, Pack(&HA000001 + i, 4, &HC0A80101, 4, 0, 4, 1, 2, 2, 2, 10 * (i + 1), 4, 1000 * (i + 1), 4,
                                       90000, 4, 99000, 4, 1000 + i, 2, 80, 2, 0, 1, 0, 1, 6, 1, 0, 1, 0, 2, 0, 2, 24, 1, 24, 1, 0, 2))
        Next
        Return packet
    End Function

    Private Shared Function V9(sourceId As Long, ParamArray sets As Byte()()) As Byte()
        Return Join(Pack(9, 2, sets.Length, 2, 100000, 4, ExportSecs, 4, 1, 4, sourceId, 4), Join(sets))
    End Function

    Private Shared Function Ipfix(domain As Long, ParamArray sets As Byte()()) As Byte()
        Dim body As Byte() = Join(sets)
        Return Join(Pack(10, 2, 16 + body.Length, 2, ExportSecs, 4, 1, 4, domain, 4), body)
    End Function

    Private Shared Function FlowSet(id As Integer, body As Byte()) As Byte()
        Return Join(Pack(id, 2, 4 + body.Length, 2), body)
    End Function

    ' v9 template 300 / IPFIX template 400 and a matching data record.
    Private Shared ReadOnly V9Template As Byte() = FlowSet(0, Pack(300, 2, 6, 2, 8, 2, 4, 2, 12, 2, 4, 2, 7, 2, 2, 2, 11, 2, 2, 2, 1, 2, 4, 2, 22, 2, 4, 2))
    Private Shared ReadOnly V9Data As Byte() = FlowSet(300, Join(Pack(&HA000009, 4, &HA000010, 4, 5000, 2, 53, 2, 777, 4, 95000, 4), {0, 0}))
    Private Shared ReadOnly IpfixTemplate As Byte() = FlowSet(2, Pack(400, 2, 6, 2, 8, 2, 4, 2, 12, 2, 4, 2, 7, 2, 2, 2, 11, 2, 2, 2, 1, 2, 8, 2, 152, 2, 8, 2))
    Private Shared ReadOnly IpfixData As Byte() = FlowSet(400, Pack(&HA000011, 4, &HA000012, 4, 6000, 2, 443, 2, 42, 8, ExportSecs * 1000 - 5000, 8))

    Private Shared Function Parse(reader As FlowReader, packet As Byte(), Optional from As IPAddress = Nothing) As List(Of FlowRecord)
        Dim handle As GCHandle = GCHandle.Alloc(packet, GCHandleType.Pinned)
        Try
            Return reader.ParseFlowPacket(handle.AddrOfPinnedObject(), packet.Length, If(from, Exporter))
        Finally
            handle.Free()
        End Try
    End Function

    Private Shared Function FromUnix(secs As Long) As DateTime
        Return New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(secs).ToLocalTime()
    End Function

    ' ---- the collector as the service configures it ----

    Private Shared Function FreePort() As Integer
        Using probe As New UdpClient(0)
            Return DirectCast(probe.Client.LocalEndPoint, IPEndPoint).Port
        End Using
    End Function

    Private Shared Function NewConfig(mode As FlowCollectorConfig.CompressionModeEnum) As FlowCollectorConfig
        Dim config As New FlowCollectorConfig()
        config.ServiceID = "flowtest"
        config.Ports = FreePort().ToString()
        config.BinLogPath = Path.Combine(Path.GetTempPath(), "flowtests-" & Guid.NewGuid().ToString("N"))
        config.CompressionMode = mode
        Return config
    End Function

    Private Shared Function StartCollector(config As FlowCollectorConfig, storage As FlowsStorage) As FlowPacketCollector
        Dim collector As New FlowPacketCollector(storage, New ManualResetEvent(False))
        collector.SetConfig(config)
        collector._excludedAddresses = New List(Of IPAddress)
        collector.Start()
        Return collector
    End Function

    Private Shared Sub Send(config As FlowCollectorConfig, ParamArray packets As Byte()())
        Using client As New UdpClient()
            For Each packet As Byte() In packets
                client.Send(packet, packet.Length, "127.0.0.1", CInt(config.Ports))
                Thread.Sleep(50)
            Next
        End Using
    End Sub

    Private Shared Function WaitFor(storage As FlowsStorage, count As Integer) As List(Of FlowRecord)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
        While storage.RecordsCount < count AndAlso DateTime.Now < deadline
            Thread.Sleep(50)
        End While
        Return storage.GetRecords()
    End Function

    ''' <summary>The binary log as it stands on disk, read beside the collector's open stream.</summary>
    Private Shared Function ReadLog(config As FlowCollectorConfig) As Byte()
        Using f As New FileStream(Directory.GetFiles(config.BinLogPath).Single(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), m As New MemoryStream()
            f.CopyTo(m)
            Return m.ToArray()
        End Using
    End Function

    Private Shared Function Frame(packet As Byte()) As Byte()
        Return Join(BitConverter.GetBytes(4), {127, 0, 0, 1}, BitConverter.GetBytes(packet.Length), packet)
    End Function

    <Fact>
    Public Sub PacketsOnThePortBecomeRecordsAndANewExporterIsAdded()
        Dim config As FlowCollectorConfig = NewConfig(FlowCollectorConfig.CompressionModeEnum.None)
        Dim storage As New FlowsStorage()
        Dim collector As FlowPacketCollector = StartCollector(config, storage)
        Dim added As Integer = 0
        collector.AddSourceAddedHandler(Sub(s, e) added += 1)

        Send(config, V5(2), V9(1, V9Template), V9(1, V9Data), Ipfix(1, IpfixTemplate), Ipfix(1, IpfixData))
        Dim records As List(Of FlowRecord) = WaitFor(storage, 4)

        Assert.Equal(4, records.Count)
        Assert.Equal("10.0.0.2", records(1).srcIP.ToString())
        Assert.Equal("192.168.1.1", records(1).dstIP.ToString())
        Assert.Equal(New UShort() {1001, 80}, {records(1).SrcPort, records(1).DstPort})
        Assert.Equal(New Long() {2000, 20}, {records(1).inBytes, records(1).InPKTS})
        Assert.Equal(FromUnix(ExportSecs - 10), records(1).RecordDate)
        Assert.Equal(9UI, records(1).GetDeltaSeconds())
        Assert.Equal("10.0.0.9:5000 10.0.0.16:53 777", String.Format("{0}:{1} {2}:{3} {4}", records(2).srcIP, records(2).SrcPort, records(2).dstIP, records(2).DstPort, records(2).inBytes))
        Assert.Equal(FromUnix(ExportSecs - 5), records(2).RecordDate)
        Assert.Equal("10.0.0.17:6000 10.0.0.18:443 42", String.Format("{0}:{1} {2}:{3} {4}", records(3).srcIP, records(3).SrcPort, records(3).dstIP, records(3).DstPort, records(3).inBytes))
        Assert.Equal(FromUnix(ExportSecs - 5), records(3).RecordDate)
        Assert.Equal(IPAddress.Loopback, records(3).FlowExporter)

        ' S11: one inactive source for the new exporter, and the service is told once.
        Dim source As FlowSource = config.FlowSources.Single()
        Assert.Equal("127.0.0.1", source.Address)
        Assert.False(source.IsActive)
        Assert.Equal(1, added)
    End Sub

    <Fact>
    Public Sub MalformedAndUnknownPacketsAreDroppedAndTheListenerGoesOn()
        Dim config As FlowCollectorConfig = NewConfig(FlowCollectorConfig.CompressionModeEnum.None)
        Dim storage As New FlowsStorage()
        StartCollector(config, storage)

        Send(config, V5(2).Take(50).ToArray(), Pack(7, 2, 0, 20), V5(1))

        Assert.Single(WaitFor(storage, 1))
        Thread.Sleep(200)
        Assert.Equal(0, storage.RecordsCount)
    End Sub

    <Fact>
    Public Sub BinaryLogFramesEachPacketAndRotatesPastMaxSize()
        Dim config As FlowCollectorConfig = NewConfig(FlowCollectorConfig.CompressionModeEnum.None)
        config.MaxBinFileSize = 100
        Dim storage As New FlowsStorage()
        StartCollector(config, storage)
        Dim small As Byte() = V5(1)

        Send(config, small, small, V5(2))
        WaitFor(storage, 4)

        ' 72 payload bytes stay in a file, 72 + 72 pass the limit, and so does one packet of 120.
        ' The next file takes the same name (the time format is hidden text) and is appended to,
        ' so no packet is lost.
        Assert.Equal(Join(Frame(small), Frame(small), Frame(V5(2))), ReadLog(config))
    End Sub

    ' S4 compression: a closed gzip log holds its frames. (A zip log can't be read back here: the
    ' next file takes the same name and ZipOutputStream holds it unshared.)
    <Fact>
    Public Sub GZipLogHoldsTheFrames()
        Dim config As FlowCollectorConfig = NewConfig(FlowCollectorConfig.CompressionModeEnum.GZip)
        config.MaxBinFileSize = 1
        Dim storage As New FlowsStorage()
        StartCollector(config, storage)
        Send(config, V5(2))
        WaitFor(storage, 2)
        Using packed As New Ionic.Zlib.GZipStream(New MemoryStream(ReadLog(config)), Ionic.Zlib.CompressionMode.Decompress), m As New MemoryStream()
            packed.CopyTo(m)
            Assert.Equal(Frame(V5(2)), m.ToArray())
        End Using
    End Sub

    ' S5, as the README starts it: the licence refusal stops the collector, but the replay it began
    ' runs on, its records reach the storage before the stop ends, and then the process ends. A
    ' last record cut short (a crash while writing) is not replayed.
    <Fact>
    Public Sub ReplayProcessFeedsTheStorageBehindTheLicenceRefusalAndEnds()
        Dim config As FlowCollectorConfig = NewConfig(FlowCollectorConfig.CompressionModeEnum.None)
        Dim csv As String = Path.Combine(config.BinLogPath, "replayed.csv")
        Dim options As New FlowCollector.Aggregator.Standalone.StandaloneAggregatorConfiguration
        options.Storage.Type = FlowCollector.Aggregator.Standalone.EnumStorageType.Csv
        options.Storage.ConnectionString = csv
        options.Storage.Fields.AddRange({"IPV4_SRC_ADDR", "IPV4_DST_ADDR", "IN_BYTES"})
        config.AggregatorSpecialOptions = SerializeExtensions.Serializer.ToXML(options)
        config.DatabaseFlushInterval = 1000
        Dim dataFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), LocalizedText.GetDataFolderName())
        Dim replaySwitch As String = LocalizedText.GetReplaySwitch()
        SerializeExtensions.Serializer.ToXMLFile(config, Path.Combine(dataFolder, replaySwitch & ".v3.xml"))
        Dim binFile As String = Path.Combine(Directory.CreateDirectory(config.BinLogPath).FullName, "recorded.bin")
        File.WriteAllBytes(binFile, Join(Frame(V5(2)), Frame(V9(1, V9Template)), Frame(V9(1, V9Data)), Frame(V5(1)).Take(60).ToArray()))

        Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" {1} {1} ""{2}"" ""{3}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App.exe"),
                                                               replaySwitch, binFile, binFile & ".missing")) With {.UseShellExecute = False}
        Using app As Process = Process.Start(info)
            Dim ended As Boolean = app.WaitForExit(120000)
            If Not ended Then app.Kill()
            Assert.True(ended)
        End Using

        Assert.Contains("License loading failed", File.ReadAllText(Path.Combine(dataFolder, replaySwitch & ".log")))
        Assert.Equal({"10.0.0.1,192.168.1.1,1000", "10.0.0.2,192.168.1.1,2000", "10.0.0.9,10.0.0.16,777"}, File.ReadAllLines(csv).OrderBy(Function(l) l).ToArray())
        File.Delete(Path.Combine(dataFolder, replaySwitch & ".v3.xml"))
    End Sub

    ' The aggregator writes the flows it holds when it stops, with no timed flush due.
    <Fact>
    Public Sub AggregatorStopWritesTheFlowsItHolds()
        Dim csv As String = Path.GetTempFileName()
        Dim options As New FlowCollector.Aggregator.Standalone.StandaloneAggregatorConfiguration
        options.Storage.Type = FlowCollector.Aggregator.Standalone.EnumStorageType.Csv
        options.Storage.ConnectionString = csv
        options.Storage.Fields.AddRange({"IPV4_SRC_ADDR", "IN_BYTES"})
        Dim config As New FlowCollectorConfig With {.DatabaseFlushInterval = 600000, .AggregatorSpecialOptions = SerializeExtensions.Serializer.ToXML(options)}
        Dim storage As New FlowsStorage()
        Dim aggregator As New FlowAggregator(storage, New ManualResetEvent(False)) With {.Configuration = config}
        aggregator.Start()
        Parse(New FlowReader(), V5(2)).ForEach(AddressOf storage.AddRecord)
        While storage.RecordsCount > 0
            Thread.Sleep(50)
        End While

        aggregator.Stop()
        Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
        While File.ReadAllLines(csv).Length < 2 AndAlso DateTime.Now < deadline
            Thread.Sleep(50)
        End While
        Assert.Equal({"10.0.0.1,1000", "10.0.0.2,2000"}, File.ReadAllLines(csv).OrderBy(Function(l) l).ToArray())
    End Sub

    ' S9: in Tcp mode each packet's records go out as a line each to the broadcaster's clients,
    ' also after a stop and start.
    <Fact>
    Public Sub TcpModeSendsALinePerRecordToConnectedClients()
        Dim config As FlowCollectorConfig = NewConfig(FlowCollectorConfig.CompressionModeEnum.None)
        config.AggregateType = FlowCollectorConfig.AggregatorTypeEnum.Tcp
        Dim collector As FlowPacketCollector = StartCollector(config, New FlowsStorage())
        Using client As New TcpClient("127.0.0.1", 10888), reader As New StreamReader(client.GetStream())
            client.ReceiveTimeout = 10000
            Thread.Sleep(500)
            Send(config, V5(2))
            Assert.Equal(StringTable.GetString(1658659479), reader.ReadLine())
            Assert.Equal(StringTable.GetString(1658659479), reader.ReadLine())
            ' A stop closes the client and frees the port, so a restart (a reload) accepts anew.
            collector.Stop()
            Assert.Null(reader.ReadLine())
        End Using
        collector.Start()
        Using client As New TcpClient("127.0.0.1", 10888), reader As New StreamReader(client.GetStream())
            client.ReceiveTimeout = 10000
            Thread.Sleep(500)
            Send(config, V5(1))
            Assert.Equal(StringTable.GetString(1658659479), reader.ReadLine())
        End Using
    End Sub

    ' ---- the parser's rules ----

    <Fact>
    Public Sub V5HeaderAndRecordsAreDecodedAndATruncatedPacketGivesNone()
        Dim reader As New FlowReader()
        Dim packet As Byte() = V5(3)

        Dim records As List(Of FlowRecord) = Parse(reader, packet)

        Assert.Equal(3, records.Count)
        Dim r As FlowRecord = records(2)
        Assert.Equal("10.0.0.3 192.168.1.1 0.0.0.0", String.Join(" ", r.srcIP, r.dstIP, r.NextHopIP))
        Assert.Equal(New Integer() {1, 2}, {r.InputInterfaceID, r.OutputInterfaceID})
        Assert.Equal(New Long() {3000, 30, 6, 1002, 80}, {r.inBytes, r.InPKTS, r.ProtocolID, r.SrcPort, r.DstPort})
        Assert.Equal(&HA000003UI, r.ipv4SrcAddr)
        Assert.Equal(FromUnix(ExportSecs - 10), r.RecordDate)
        Assert.Empty(Parse(reader, packet.Take(packet.Length - 1).ToArray()))
        Assert.Empty(Parse(reader, packet.Take(10).ToArray()))
    End Sub

    <Fact>
    Public Sub TemplatesAreKeptPerExporterAndDomainAndOptionTemplatesSkipped()
        Dim reader As New FlowReader()
        Dim other As IPAddress = IPAddress.Parse("192.0.2.2")
        Dim optionsTemplate As Byte() = FlowSet(1, Pack(301, 2, 4, 2, 4, 2, 1, 2, 4, 2, 34, 2, 4, 2))

        Assert.Empty(Parse(reader, V9(1, V9Data)))
        Assert.Empty(Parse(reader, V9(1, V9Template, optionsTemplate)))
        Assert.Single(Parse(reader, V9(1, V9Data)))
        Assert.Empty(Parse(reader, V9(1, V9Data), other))
        Assert.Empty(Parse(reader, V9(2, V9Data)))
        Assert.Empty(Parse(reader, Ipfix(1, IpfixData)))
        Assert.Single(Parse(reader, Ipfix(1, IpfixTemplate, IpfixData)))
        ' A template set that ends inside a field gives nothing.
        Assert.Empty(Parse(reader, V9(1, FlowSet(0, Pack(302, 2, 2, 2, 8, 2, 4, 2, 12, 2)))))
    End Sub

    <Fact>
    Public Sub IpfixVariableLengthAndEnterpriseFieldsAreReadAndOverrunsGiveNone()
        Dim reader As New FlowReader()
        ' sourceIPv4Address, an enterprise field (PEN 9) and interfaceName (82), both variable.
        Dim template As Byte() = FlowSet(2, Pack(500, 2, 3, 2, 8, 2, 4, 2, &H8001, 2, 65535, 2, 9, 4, 82, 2, 65535, 2))
        Dim longName As Byte() = Enumerable.Repeat(CByte(65), 300).ToArray()
        Dim data As Byte() = FlowSet(500, Join(Pack(&HA000001, 4, 2, 1, 0, 2, 3, 1), {65, 66, 67},
                                               Pack(&HA000002, 4, 0, 1, 255, 1, 300, 2), longName))

        Dim records As List(Of FlowRecord) = Parse(reader, Ipfix(5, template, data))

        Assert.Equal(2, records.Count)
        Assert.Equal("ABC", Text.Encoding.ASCII.GetString(records(0).Fields(CType(82, TemplateType))))
        Assert.Equal(longName, records(1).Fields(CType(82, TemplateType)))
        Assert.Equal("10.0.0.2", records(1).srcIP.ToString())
        Assert.Equal(4, records(0).Fields.Count)
        ' The message length says more than arrived; a field runs past its set.
        Dim whole As Byte() = Ipfix(5, data)
        Assert.Empty(Parse(reader, whole.Take(whole.Length - 1).ToArray()))
        Assert.Empty(Parse(reader, Ipfix(5, FlowSet(500, Pack(&HA000001, 4, 9, 1, 0, 2)))))
    End Sub

    <Fact>
    Public Sub FilterKeepsRecordsWhoseTermsAllHold()
        Dim r As FlowRecord = Parse(New FlowReader(), V5(1)).Single()

        Assert.True(FilterValidator.TestPacket(Nothing, r))
        Assert.True(FilterValidator.TestPacket("PROTOCOL=6;IPV4_SRC_ADDR=10.0.0.1;L4_DST_PORT!=443", r))
        Assert.False(FilterValidator.TestPacket("PROTOCOL=17", r))
        Assert.False(FilterValidator.TestPacket("IPV4_SRC_ADDR!=10.0.0.1", r))
        Assert.False(FilterValidator.TestPacket("IPV6_SRC_ADDR=::1", r))
    End Sub

End Class
