Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.ServiceProcess
Imports System.Threading
Imports System.Timers
Imports FlowCollector.Aggregator
Imports FlowCollector.Aggregator.Standalone
Imports AggregatorTypeEnum = IPCollector.FlowCollectorConfig.AggregatorTypeEnum

#Region " FlowCollectorService "

Public NotInheritable Class IpFlowCollectorService
  Inherits ServiceBase
#Region " Attributes "

  ''' <summary>
  ''' The configuration store used for the startup check
  ''' </summary>
  ''' <remarks></remarks>
  Private _configurationStore As ConfigurationStore

  ''' <summary>
  ''' Configuration object
  ''' </summary>
  ''' <remarks></remarks>
  Private configuration As IPCollector.FlowCollectorConfig

  ''' <summary>
  ''' The collector
  ''' </summary>
  ''' <remarks></remarks>
  Friend _flowsStorage As FlowsStorage

  ''' <summary>
  ''' The bin processor
  ''' </summary>
  ''' <remarks></remarks>
  Private _BinProcessor As FlowPacketCollector

  ''' <summary>
  ''' The flows aggregator
  ''' </summary>
  ''' <remarks></remarks>
  Private _FlowAggregator As IFlowAggregator

  ''' <summary>
  ''' The memory size timer
  ''' </summary>
  ''' <remarks></remarks>
  Private _MemorySizeTimer As System.Timers.Timer

  ''' <summary>
  ''' The named pipe server
  ''' </summary>
  ''' <remarks></remarks>
  Private _PipeServer As NamedPipes.Server

  ''' <summary>
  ''' Configuration base path
  ''' </summary>
  ''' <remarks></remarks>
  Private configBasePath As String

  ''' <summary>
  ''' Configuration file
  ''' </summary>
  ''' <remarks></remarks>
  Private configurationFile As String

  ''' <summary>
  ''' Service ID
  ''' </summary>
  ''' <remarks></remarks>
  Private ServiceID As String

  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' Schedules the exit of the service when the startup check fails
  ''' </summary>
  ''' <remarks></remarks>
  Private _exitTimer As New RandomExitTimer()

  ''' <summary>
  ''' Signals the processing threads to stop
  ''' </summary>
  ''' <remarks></remarks>
  Private _ThreadStop As New ManualResetEvent(False)
#End Region

#Region " Initialization "

  ''' <summary>
  ''' Creates an instance for the specified service ID
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New(ByVal SID As String)
    MyBase.New()
    Me.ServiceID = SID

    InitializeComponent(Messages.LocalizedMessage18() & SID)

    'Long term Interval timer
    Try
      ' 3,600,000 ms, so one tick per hour.
      _MemorySizeTimer = New System.Timers.Timer(3600000.0)
      AddHandler _MemorySizeTimer.Elapsed, AddressOf HandleMemoryTimerElapsed

      'Initializing services
      _flowsStorage = New FlowsStorage()
      _BinProcessor = New FlowPacketCollector(_flowsStorage, _ThreadStop)
      ' For this ID no pipe server is created and _PipeServer stays Nothing, so OnStart skips
      ' starting it.
      If SID <> LocalizedText.GetReplaySwitch() Then
        _PipeServer = New NamedPipes.Server()
        ' Any message on the pipe, whatever its text, triggers a full reload of configuration and
        ' processors.
        AddHandler _PipeServer.MessageReceived, _
        Sub(ByVal c As NamedPipes.Server.Client, ByVal m As String)
          RestartProcessors()
          Logger.Status("Processing done, at least one hour of history is uploaded.")
        End Sub

        ' Same text as the service name, so each service ID listens on its own pipe.
        _PipeServer.PipeName = Messages.LocalizedMessage18() & SID
      End If
    Catch generalEx As Exception
      ' Construction errors are only logged; the instance is still returned and may have fields
      ' left Nothing.
      Logger.Exception("Constructing FlowCollectorV3Service in a namespace", generalEx)
    End Try
  End Sub

  Private Sub InitializeComponent(ByVal name As String)
    components = New System.ComponentModel.Container()
    Me.ServiceName = name
    Me.CanPauseAndContinue = True
  End Sub

  ''' <summary>
  ''' Handles the Elapsed event of the MemorySizeTimer control.
  ''' </summary>
  ''' <param name="sender">The source of the event.</param>
  ''' <param name="e">The <see cref="T:System.Timers.ElapsedEventArgs"/> instance containing the event data.</param>
  ''' <remarks></remarks>
  Private Sub HandleMemoryTimerElapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)
    ' LegacyBAM and ComplexAllInOne skip this check on the hourly tick.
    If configuration.AggregateType = AggregatorTypeEnum.LegacyBAM Then Exit Sub
    If configuration.AggregateType = AggregatorTypeEnum.ComplexAllInOne Then Exit Sub
    Try
      ' _configurationStore is created only in OnStart for AggregateOnWrite, so other types never
      ' reach the check.
      If _configurationStore IsNot Nothing Then
        ' A nonzero section value counts as failure: the error is logged and an exit is scheduled
        ' instead of stopping now.
        If CInt(_configurationStore.GetConfigSection()) <> 0 Then
          Logger.Error(LicenseManager.Decrypt(StringTable.fx(1658666829)), EventLogEntryType.Error)
          _exitTimer.ScheduleExit()
        End If
      End If
    Catch
    End Try

  End Sub

#End Region

#Region " Control Service Events "

  ''' <summary>
  ''' Fires when Service is Started
  ''' </summary>
  ''' <param name="args">The args.</param>
  ''' <remarks></remarks>
  Protected Overrides Sub OnStart(ByVal args() As String)
    'Stopping the service if a fatal error occurs without escalating exceptions

    'Initializing loger 

    configBasePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), LocalizedText.GetDataFolderName())
    ' Default level until ConfigureServiceEnvironmentInit reapplies the level from the loaded
    ' configuration.
    Logger.Configure(configBasePath, ServiceID, LogLevels.Default)
    Logger.Status(Messages.LocalizedMessage23(), Me.ServiceID)

    Try
      'Loading Configuration
      If _PipeServer IsNot Nothing Then
        _PipeServer.Start()
        Logger.Status(Messages.LocalizedMessage13())
      End If

      ' Order matters: configuration must be loaded before environment init, which creates
      ' _FlowAggregator; both processors are started only after that.
      LoadServiceConfiguration()
      ConfigureServiceEnvironmentInit()
      Logger.Status(Messages.LocalizedMessage07())

      ' Both processors share _flowsStorage and the _ThreadStop event created with the service.
      _BinProcessor.Start()
      Logger.Status(Messages.LocalizedMessage06())

      _FlowAggregator.Start()
      Logger.Status(Messages.LocalizedMessage01())
      Logger.Status(Messages.LocalizedMessage20())
      If ServiceID <> LocalizedText.GetReplaySwitch() Then
        Logger.Status(Messages.LocalizedMessage11(), configuration.LogLevel.ToString())
        Logger.Status(Messages.LocalizedMessage12(), configuration.TextLogPath)
        Logger.Status(Messages.LocalizedMessage10(), configuration.CompressionMode.ToString())
        Logger.Status(If(configuration.AggregateType = AggregatorTypeEnum.ComplexAllInOne, String.Format(Messages.LocalizedMessage24(), configuration.MaxRecordsInBuffer), Messages.LocalizedMessage14()))
      End If
      ' Loading the XML file always forces AggregateOnWrite, so this check runs whenever the file
      ' was read successfully.
      If configuration.AggregateType = AggregatorTypeEnum.AggregateOnWrite Then
        _configurationStore = New ConfigurationStore()
        _configurationStore.LoadFromDisk(String.Empty)
        _MemorySizeTimer.Start()
        ' Same nonzero-means-failure rule as the hourly timer; the service keeps running until the
        ' scheduled exit.
        If CInt(_configurationStore.GetConfigSection()) <> 0 Then
          Logger.Error(LicenseManager.Decrypt(StringTable.fx(1658666829)), EventLogEntryType.Error)
          _exitTimer.ScheduleExit()
        End If
      End If
    Catch serviceStartException As Exception
      Logger.Exception("Failed to start FlowCollector (V3). Unloading the service", serviceStartException)
      ' Start failures stop the service instead of rethrowing, so the service manager sees a stop
      ' rather than a crash.
      Me.Stop()
    End Try
  End Sub

  ''' <summary>
  ''' Called when [stop].
  ''' </summary>
  ''' <remarks></remarks>
  Protected Overrides Sub OnStop()
    Try
      Logger.Info(Messages.LocalizedMessage26())
      ' Bin processor stops first, then the aggregator, then the pipe; _ThreadStop is closed only
      ' after both processors that hold it.
      _BinProcessor.Stop()
      Logger.Info(Messages.LocalizedMessage25())

      If _FlowAggregator IsNot Nothing Then
        _FlowAggregator.Stop()
      End If
      ' Pipe errors, including when no pipe server exists, are ignored so the rest of shutdown
      ' still runs.
      Try
        _PipeServer.Stop()
      Catch
      End Try

      If _ThreadStop IsNot Nothing Then
        _ThreadStop.Close()
      End If
    Catch serviceStopException As Exception
      Logger.Exception("Unable to stop FlowCollector Service", serviceStopException)
    End Try

    Logger.Status(Messages.LocalizedMessage22())
    ' Exit code is 0 even when stopping failed; failures appear only in the log.
    Me.ExitCode = 0
  End Sub

  ''' <summary>
  ''' Pause Service
  ''' </summary>
  ''' <remarks></remarks>
  Protected Overrides Sub OnPause()
    ' Asks the service manager for 3,000 ms of extra time to stop both processors (Mono's host
    ' does not implement the request).
    Try
      RequestAdditionalTime(1000 * 3)
    Catch ex As NotImplementedException
    End Try
    ' No Try here, so an exception from either Stop propagates to the service manager.
    _BinProcessor.Stop()
    _FlowAggregator.Stop()
    Logger.Status(Messages.LocalizedMessage19())
  End Sub

  ''' <summary>
  ''' Resume Service
  ''' </summary>
  ''' <remarks></remarks>
  Protected Overrides Sub OnContinue()
    Try
      ' Resume reloads configuration from disk, so changes made while paused take effect.
      LoadServiceConfiguration()
      ' This replaces _FlowAggregator with a new instance, which is the one started below.
      ConfigureServiceEnvironmentInit()
      _BinProcessor.Start()
      _FlowAggregator.Start()
      Logger.Status(Messages.LocalizedMessage21())
    Catch serviceStartException As Exception
      Logger.Exception(Messages.LocalizedMessage17(), serviceStartException)
    End Try
  End Sub


  Protected Overrides Sub OnCustomCommand(ByVal command As Integer)
    Select Case command
      ' Custom command codes range from 128 to 255; 129 reloads like a pipe message, other codes
      ' are ignored.
      Case 129
        RestartProcessors()
    End Select
    MyBase.OnCustomCommand(command)
  End Sub

#End Region

#Region " Configuration "

  Private Sub RestartProcessors()
    Dim flag As Boolean = False
    Try
      Logger.Status(Messages.LocalizedMessage16())
      ' Reload from disk first so the new values reach the bin processor below.
      LoadServiceConfiguration()

      ' flag is always True, so every reload restarts the bin processor.
      flag = True
      ' Applies the reloaded configuration and address list before the bin processor restarts.
      ConfigureBinProcessor()
      If flag Then
        Logger.Status(Messages.LocalizedMessage04())
        _BinProcessor.Stop()
        _BinProcessor.Start()
        Logger.Status(Messages.LocalizedMessage05())
      End If
      ' Replaces the aggregator with a new instance for the reloaded aggregation type.
      _FlowAggregator.Stop()
      CreateFlowAggregator()
      _FlowAggregator.Start()
      Logger.Status(Messages.LocalizedMessage15())
    Catch ex As Exception
      Logger.Exception("Restarting Processing has failed", ex)
    End Try
  End Sub


  ''' <summary>
  ''' Saves the service configuration.
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub SaveServiceConfiguration()
    ' A missing folder throws to the caller; only the file write below is guarded.
    If Not PathHelpers.EnsurePathExists(configBasePath) Then Throw New Exception("Configuration path does not exist")

    ' e.g. service ID "a" gives "a.v3.xml" inside configBasePath.
    configurationFile = Path.Combine(configBasePath, ServiceID & ".v3.xml")

    Try
      ' Write errors are logged, not thrown, so a failed save does not propagate into the bin
      ' processor event that calls this.
      SerializeExtensions.Serializer.ToXMLFile(Of IPCollector.FlowCollectorConfig)(configuration, configurationFile)
    Catch ex As Exception
      Logger.Error(String.Format("Unable to save configuration file: {0}", ex.Message))
    End Try
  End Sub

  ''' <summary>
  ''' Loads the service configuration.
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub LoadServiceConfiguration()

    ' configBasePath is set only in OnStart, so this must not run before OnStart.
    If Not PathHelpers.EnsurePathExists(configBasePath) Then Throw New Exception("Configuration path does not exist")

    configurationFile = Path.Combine(configBasePath, ServiceID & ".v3.xml")
    Logger.Debug(String.Format("Configuration file: {0}", configurationFile))

    ' Fresh defaults, so a failed read below never keeps values from the previous load.
    configuration = New IPCollector.FlowCollectorConfig()
    configuration.ServiceID = ServiceID

    Try
      'Trying to load configuration from XML
      configuration = SerializeExtensions.Serializer.FromXMLFile(Of IPCollector.FlowCollectorConfig)(configuration, configurationFile)

      ' Whatever the file says, a successful load always uses AggregateOnWrite and the running
      ' service ID.
      configuration.AggregateType = AggregatorTypeEnum.AggregateOnWrite
      configuration.ServiceID = ServiceID
      PathHelpers.EnsurePathExists(configuration.BinLogPath)
    Catch
      'On error load defaults

      If ServiceID = "tariscope" Then
        ' Only the ID "tariscope" gets a fixed local connection and LegacyBAM on a failed read;
        ' other IDs keep the defaults.
        configuration.ConnectionString = "Data Source=localhost;Initial Catalog=Flow;integrated security=true"
        configuration.AggregateType = AggregatorTypeEnum.LegacyBAM
      End If

    End Try

    Try
      'Trying to ammend the configuration by setting default values for description fields and trying to enable asynch connections
      Dim seed As New SqlConnectionStringBuilder(configuration.ConnectionString)
      ' ApplicationName identifies these connections, with the product version, in SQL Server
      ' session lists.
      seed.ApplicationName = String.Format("FlowCollector ({0})", System.Windows.Forms.Application.ProductVersion)
      ' On .NET Framework, SqlCommand Begin/End asynchronous methods require this setting.
      seed.AsynchronousProcessing = True
      configuration.ConnectionString = seed.ConnectionString
    Catch
      'Do not ammend configuration on exception
    End Try

    'Out-of-the-box assembly configuration handling
    If Not File.Exists(configurationFile) Then
      ' Runs on first start when no file exists; the file written here makes later loads succeed
      ' and thus use AggregateOnWrite. A write error here is not caught.
      Dim defaultStAggregatorConfig As New StandaloneAggregatorConfiguration()
      defaultStAggregatorConfig.AggregateKeyFields.Add(TemplateType.WebBasic.ToString())
      defaultStAggregatorConfig.AggregateKeyFields.Add(TemplateType.WebExtended.ToString())
      defaultStAggregatorConfig.AggregateKeyFields.Add(TemplateType.MailBasic.ToString())
      defaultStAggregatorConfig.AggregateKeyFields.Add(TemplateType.MailExtended.ToString())
      defaultStAggregatorConfig.Storage = New StorageProperties()

      ' Aggregator options are stored as an XML string embedded in the configuration file.
      configuration.AggregatorSpecialOptions = SerializeExtensions.Serializer.ToXML(Of StandaloneAggregatorConfiguration)(defaultStAggregatorConfig)
      SerializeExtensions.Serializer.ToXMLFile(Of IPCollector.FlowCollectorConfig)(configuration, configurationFile)
    End If
  End Sub

  ''' <summary>
  ''' Configures the service environment initialization.
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub ConfigureServiceEnvironmentInit()
    ' Must follow loading, since the level comes from the loaded configuration.
    Logger.Configure(configBasePath, ServiceID, configuration.LogLevel)

    ' The bin processor is configured before the aggregator is created from the same
    ' configuration.
    ConfigureBinProcessor()
    CreateFlowAggregator()

  End Sub


  ''' <summary>
  ''' Configures the processors with global configuration elements
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub ConfigureBinProcessor()
    ' A missing storage path aborts start, resume or reload.
    If Not PathHelpers.EnsurePathExists(configuration.BinLogPath) Then
      Throw New Exception(String.Format("Storage path does not exist: {0}", configuration.BinLogPath))
    End If

    _BinProcessor.SetConfig(configuration)

    'when the _BinProcessor updates the configuration, the configuration is saved
    _BinProcessor.AddSourceAddedHandler(New EventHandler(Sub(s, e) SaveServiceConfiguration()))

    'Configure the IP Addresses and the isActive flags
    _BinProcessor._excludedAddresses = New List(Of IPAddress)

    ' Only active sources with a parseable address are added; an unparseable one is logged and
    ' skipped, and the rest still load.
    For Each sourceItem As IPCollector.FlowSource In Me.configuration.FlowSources
      Try
        If sourceItem.IsActive Then
          _BinProcessor._excludedAddresses.Add(IPAddress.Parse(sourceItem.Address))
        End If
      Catch ipaddEx As Exception
        Logger.Error(String.Format("Error initializing one of the AggregateKeyField {0}, Exception message: {1}", sourceItem.Address, ipaddEx.Message))
      End Try

    Next
  End Sub

  ''' <summary>
  ''' Creates the flow aggregator for the configured aggregation type
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CreateFlowAggregator()
    ' Only AggregateOnWrite gets FlowAggregator; every other value, including unknown ones, gets
    ' TariscopeAggregator.
    Select Case configuration.AggregateType
      Case AggregatorTypeEnum.AggregateOnWrite
        _FlowAggregator = New FlowAggregator(_flowsStorage, _ThreadStop)
      Case AggregatorTypeEnum.LegacyBAM
        _FlowAggregator = New TariscopeAggregator(_flowsStorage, _ThreadStop)
      Case AggregatorTypeEnum.ComplexAllInOne
        _FlowAggregator = New TariscopeAggregator(_flowsStorage, _ThreadStop)
      Case Else
        _FlowAggregator = New TariscopeAggregator(_flowsStorage, _ThreadStop)
    End Select

    ' The aggregator holds the same configuration object the bin processor received.
    _FlowAggregator.Configuration = configuration
  End Sub


#End Region

#Region " DEBUGGING "

  ''' <summary>
  ''' Starts the service from the console.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub RunConsole()
    ' OnStart does not read its arguments, so a single empty one is enough.
    Dim args As String() = New String(0) {}
    args(0) = String.Empty
    OnStart(args)
  End Sub
#End Region

#Region " IDisposable Members "

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

#End Region

End Class


#End Region
