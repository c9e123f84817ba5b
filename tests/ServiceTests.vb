Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports FlowCollector.Aggregator
Imports IPCollector

Public Class ServiceTests
    Implements IDisposable

    Private ReadOnly _id As String = "svctest" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly _dataFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), LocalizedText.GetDataFolderName())

    Private Shared Function Field(Of T)(target As Object, name As String) As T
        Return CType(target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target), T)
    End Function

    Private Shared Sub Invoke(target As Object, name As String, ParamArray args As Object())
        target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Sub

    Private Function ReadLog() As String
        Using reader As New StreamReader(New FileStream(Path.Combine(_dataFolder, _id & ".log"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each name As String In {_id & ".v3.xml", _id & ".log"}
            File.Delete(Path.Combine(_dataFolder, name))
        Next
        For Each binFile As String In Directory.GetFiles(New FlowCollectorConfig().BinLogPath, _id & "_*")
            File.Delete(binFile)
        Next
    End Sub

    <Fact>
    Public Sub ConsoleStartWritesTheDefaultConfigurationThenTheLicenceCheckStopsIt()
        Dim service As New IpFlowCollectorService(_id)
        service.RunConsole()

        Dim saved As FlowCollectorConfig = SerializeExtensions.Serializer.FromXMLFile(New FlowCollectorConfig(), Path.Combine(_dataFolder, _id & ".v3.xml"))
        Assert.Equal(FlowCollectorConfig.AggregatorTypeEnum.AggregateOnWrite, saved.AggregateType)
        Assert.Contains("WebBasic", saved.AggregatorSpecialOptions)
        Dim log As String = ReadLog()
        Assert.Contains(Messages.LocalizedMessage23(), log)
        Assert.Contains("License loading failed", log)
        Assert.False(Field(Of FlowPacketCollector)(service, "_BinProcessor").IsCollecting())
        Assert.False(Field(Of IFlowAggregator)(service, "_FlowAggregator").IsRunning())
    End Sub

    <Fact>
    Public Sub ContinueCommand129AndAPipeMessageEachStartANewAggregatorAndStopTheOld()
        Dim service As New IpFlowCollectorService(_id)
        service.RunConsole()

        Invoke(service, "OnContinue")
        Dim first As IFlowAggregator = Field(Of IFlowAggregator)(service, "_FlowAggregator")
        Assert.True(first.IsRunning())
        Assert.True(Field(Of FlowPacketCollector)(service, "_BinProcessor").IsCollecting())

        Invoke(service, "OnCustomCommand", 129)
        Dim second As IFlowAggregator = Field(Of IFlowAggregator)(service, "_FlowAggregator")
        Assert.NotSame(first, second)
        Assert.False(first.IsRunning())
        Assert.True(second.IsRunning())

        Dim pipe As NamedPipes.Server = Field(Of NamedPipes.Server)(service, "_PipeServer")
        pipe.Start()
        NamedPipes.Server.Send(Messages.LocalizedMessage18() & _id, "129")
        Dim waited As Integer = 0
        While Field(Of IFlowAggregator)(service, "_FlowAggregator") Is second AndAlso waited < 30000
            Thread.Sleep(100)
            waited += 100
        End While
        Dim third As IFlowAggregator = Field(Of IFlowAggregator)(service, "_FlowAggregator")
        Assert.NotSame(second, third)
        Assert.False(second.IsRunning())
        Assert.True(third.IsRunning())

        Invoke(service, "OnPause")
        Assert.False(third.IsRunning())
        Assert.False(Field(Of FlowPacketCollector)(service, "_BinProcessor").IsCollecting())
        pipe.Stop()
    End Sub

    <Fact>
    Public Sub TheConsoleSwitchWithoutAnIdFails()
        Assert.Throws(Of IndexOutOfRangeException)(Sub() ServiceLauncher.Run({LocalizedText.GetConsoleSwitch()}))
    End Sub

    <Fact>
    Public Sub ALoadedFileRunsAggregateOnWriteAndAnUnreadableOneKeepsTheDefaults()
        Dim folder As String = Path.Combine(Path.GetTempPath(), _id)
        Dim file As String = Path.Combine(folder, "tariscope.v3.xml")
        Directory.CreateDirectory(folder)
        Try
            Dim service As New IpFlowCollectorService("tariscope")
            service.GetType().GetField("configBasePath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(service, folder)
            Dim written As New FlowCollectorConfig With {.AggregateType = FlowCollectorConfig.AggregatorTypeEnum.LegacyBAM, .Ports = "9999", .ServiceID = "other"}
            Assert.True(SerializeExtensions.Serializer.ToXMLFile(written, file))

            Invoke(service, "LoadServiceConfiguration")
            Dim loaded As FlowCollectorConfig = Field(Of FlowCollectorConfig)(service, "configuration")
            Assert.Equal(FlowCollectorConfig.AggregatorTypeEnum.AggregateOnWrite, loaded.AggregateType)
            Assert.Equal("9999", loaded.Ports)
            Assert.Equal("tariscope", loaded.ServiceID)

            IO.File.WriteAllText(file, "not xml")
            Invoke(service, "LoadServiceConfiguration")
            loaded = Field(Of FlowCollectorConfig)(service, "configuration")
            Assert.Equal(FlowCollectorConfig.AggregatorTypeEnum.LegacyBAM, loaded.AggregateType)
            Assert.Equal(New FlowCollectorConfig().Ports, loaded.Ports)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub SerializerRoundTripsTheConfigurationAndReportsMissingOrUnwritableFiles()
        Dim file As String = Path.Combine(Path.GetTempPath(), _id & ".xml")
        Dim config As New FlowCollectorConfig With {.CompressionMode = FlowCollectorConfig.CompressionModeEnum.GZip, .LogLevel = LogLevels.Debug}
        config.FlowSources.Add(New FlowSource With {.Address = "127.0.0.1", .Description = "r1", .IsActive = True})
        Try
            Assert.True(SerializeExtensions.Serializer.ToXMLFile(config, file))
            Dim back As FlowCollectorConfig = SerializeExtensions.Serializer.FromXMLFile(New FlowCollectorConfig(), file)
            Assert.Equal(FlowCollectorConfig.CompressionModeEnum.GZip, back.CompressionMode)
            Assert.Equal(LogLevels.Debug, back.LogLevel)
            Assert.Equal("r1", back.FlowSources.Single().Description)
            Assert.True(back.FlowSources.Single().IsActive)
        Finally
            IO.File.Delete(file)
        End Try
        Assert.ThrowsAny(Of Exception)(Function() SerializeExtensions.Serializer.FromXMLFile(New FlowCollectorConfig(), file))
        Assert.False(SerializeExtensions.Serializer.ToXMLFile(config, Path.Combine(file, "no", "such.xml")))
    End Sub

    <Fact>
    Public Sub TheLicenceCheckRefusesAMissingUnreadableOrUnsignedLicence()
        Dim file As String = Path.Combine(Path.GetTempPath(), _id & ".dat")
        Try
            Dim store As New ConfigurationStore()
            Assert.Equal(ConfigSection.NotLoaded, store.GetConfigSection())
            Assert.Throws(Of FileNotFoundException)(Sub() store.Load(file, True))

            IO.File.WriteAllText(file, "no licence")
            store.Load(file, True)
            Assert.Equal(ConfigSection.NotLoaded, store.GetConfigSection())

            IO.File.WriteAllText(file, "<licence><MachineId /></licence>")
            store.Load(file, True)
            Assert.Equal(ConfigSection.InvalidSignature, store.GetConfigSection())
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
