' Chooses how the collector runs from the command line, after hooking domain-wide logging of
' unhandled exceptions. With no arguments nothing else happens. When the first argument is the
' console or replay switch, one IpFlowCollectorService runs inside this process. Any other first
' argument becomes the service ID registered with the service control manager.
Imports System.IO
Imports System.ServiceProcess
Imports System.Threading

Friend Module ServiceLauncher

    ''' <summary>
    ''' Starts the collector either in console mode or as a Windows service
    ''' </summary>
    ''' <param name="args">The command line arguments.</param>
    ''' <remarks></remarks>
    Friend Sub Run(ByVal args As String())
        Dim serviceId As String = LocalizedText.GetDefaultServiceID()
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnhandledException

        If args.Length > 0 Then
            serviceId = args(0)
            Dim logPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), LocalizedText.GetDataFolderName())
            Logger.Configure(logPath, serviceId, LogLevels.Default)

            Dim service As IpFlowCollectorService
            If serviceId = LocalizedText.GetConsoleSwitch() OrElse serviceId = LocalizedText.GetReplaySwitch() Then
                'Console mode: the service ID is the second argument
                serviceId = args(1)
                ' In these two modes the service ID is the second argument, so a switch given
                ' alone fails with an index error.
                service = New IpFlowCollectorService(serviceId)
                service.RunConsole()
                ' Polls every 10 ms until the storage reports the collector terminated, then calls
                ' Stop to shut the service down.
                While Not service._flowsStorage.IsCollectorTerminated
                    Thread.Sleep(10)
                End While
                service.Stop()
                Return
            End If

            Logger.Status(StringTable.fx(1658661229))
            Dim servicesToRun As ServiceBase() = New ServiceBase(0) {}
            servicesToRun(0) = New IpFlowCollectorService(serviceId)
            ServiceBase.Run(servicesToRun)
        End If
    End Sub

    Private Sub HandleUnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Logger.Exception(CType(e.ExceptionObject, Exception))
    End Sub

End Module
