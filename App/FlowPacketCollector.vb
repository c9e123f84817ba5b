' Collects flow export packets from one or more UDP ports, appends each raw packet to a rotating
' binary log, parses it into flow records for the storage, and can rebroadcast stored records as
' text lines over TCP. SetConfig must be called before Start, because Start reads the ports, log
' period, path, compression and aggregation mode from the configuration. Each listener calls
' OnPacketReceived on its own thread, so writes to the shared log are serialised by one lock and
' new sender addresses are recorded under another. In replay mode a background thread reads
' earlier log files back through the same parser.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Runtime.InteropServices
Imports QuataRo.FlowCollector.Configuration
Imports QuataRo.FlowCollector.Protocols
Imports QuataRo.FlowCollector.Aggregator
Imports QuataRo.FlowCollector.Storage
Imports QuataRo.Shared.Components
Imports QuataRo.Shared.Components2

''' <summary>
''' Receives flow packets, writes them to binary log files and passes parsed records to the storage
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class FlowPacketCollector

    ''' <summary>
    ''' One listener for each port entry that converted to an integer; filled by Start and emptied
    ''' by Stop.
    ''' </summary>
    Private _listeners As List(Of FlowListener)
    Private _broadcaster As TcpBroadcaster
    Private _binFileName As String
    ''' <summary>
    ''' Time after which the next packet closes the current log file and opens a new one.
    ''' </summary>
    Private _nextFileTime As DateTime
    Private _binStream As Stream
    Private _binWriter As BinaryWriter
    ''' <summary>
    ''' Payload bytes counted since the current file was opened; compared against MaxBinFileSize and
    ''' reset to 0 by OpenBinStream.
    ''' </summary>
    Private _binFileSize As Long
    Private _stopEvent As ManualResetEvent
    Private _storage As FlowsStorage
    Private _reader As FlowReader
    ''' <summary>
    ''' Set by Start, and cleared by Stop and at the end of a replay.
    ''' </summary>
    Private _isCollecting As Boolean

    ''' <summary>
    ''' Raised when packets arrive from an address that was not seen before
    ''' </summary>
    ''' <remarks></remarks>
    Public Event SourceAdded As EventHandler

    ''' <summary>
    ''' A handler equal to one already added replaces it, so each reload that adds the same handler
    ''' leaves it added once.
    ''' </summary>
    Public Sub AddSourceAddedHandler(handler As EventHandler)
        RemoveHandler SourceAdded, handler
        AddHandler SourceAdded, handler
    End Sub

    ''' <summary>
    ''' Senders in this list are never added as new sources, but their packets are still logged and
    ''' parsed. It must be assigned before packets arrive, because OnPacketReceived calls Contains
    ''' on it directly.
    ''' </summary>
    Public _excludedAddresses As List(Of IPAddress)
    Private _config As IPCollector.FlowCollectorConfig
    ''' <summary>
    ''' Addresses reported during this object's lifetime. The list is kept apart from the
    ''' configuration, so a later SetConfig whose source list lacks an address does not make
    ''' SourceAdded fire for it again.
    ''' </summary>
    Private _knownAddresses As New List(Of IPAddress)

    ''' <summary>
    ''' Shared, so it serialises log writes across every collector instance, not only this one.
    ''' </summary>
    Private Shared _writeLock As New Object()

    Public Sub New(storage As FlowsStorage, stopEvent As ManualResetEvent)
        _stopEvent = stopEvent
        _storage = storage
    End Sub

    Private Function GetServiceID() As String
        Return GetConfig().ServiceID
    End Function

    Public Function GetConfig() As IPCollector.FlowCollectorConfig
        Return _config
    End Function

    Public Sub SetConfig(config As IPCollector.FlowCollectorConfig)
        _config = config
    End Sub

    ''' <summary>
    ''' Returns Nothing unless the aggregation type is Tcp, and also when the broadcaster fails to
    ''' start accepting; that failure is only logged, and callers treat Nothing as broadcasting
    ''' turned off.
    ''' </summary>
    Private Function CreateBroadcaster() As TcpBroadcaster
        If GetConfig().AggregateType = IPCollector.FlowCollectorConfig.AggregatorTypeEnum.Tcp Then
            Try
                Dim broadcaster As New TcpBroadcaster()
                broadcaster.StartAccepting()
                Logger.Status(Messages.LocalizedMessage02())
                Return broadcaster
            Catch ex As Exception
                Logger.Exception(StringTable.GetString(1658659448), ex)
                Return Nothing
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Hourly, Daily and Monthly add one period counted from the given time, not from a clock
    ''' boundary: 10:15 with Hourly gives 11:15. Any other setting yields a time fifty years ahead,
    ''' so in practice only the size limit rotates files.
    ''' </summary>
    Private Function GetNextFileTime(current As DateTime) As DateTime
        Select Case GetConfig().NewLogPeriod
            Case IPCollector.FlowCollectorConfig.NewLogPeriodEnum.Hourly
                Return current.AddHours(1)
            Case IPCollector.FlowCollectorConfig.NewLogPeriodEnum.Daily
                Return current.AddDays(1)
            Case IPCollector.FlowCollectorConfig.NewLogPeriodEnum.Monthly
                Return current.AddMonths(1)
        End Select
        Return current.AddYears(50)
    End Function

    ''' <summary>
    ''' The log stream is opened before any listener starts, because OnPacketReceived writes to
    ''' _binWriter as soon as packets arrive.
    ''' </summary>
    Public Sub Start()
        _reader = New FlowReader()
        _broadcaster = CreateBroadcaster()
        _nextFileTime = GetNextFileTime(DateTime.Now)
        _binStream = OpenBinStream(Nothing, _binFileName)
        _binWriter = New BinaryWriter(_binStream)
        _listeners = New List(Of FlowListener)()

        Dim ports As String = GetConfig().Ports
        ' An entry that does not convert to an integer, or whose listener cannot be constructed,
        ' is skipped without logging; for example "2055,x,9995" yields two listeners.
        For Each port As String In ports.Split(New Char() {","c})
            Try
                Dim listener As New FlowListener(Convert.ToInt32(port))
                AddHandler listener.DataReceived, AddressOf OnPacketReceived
                _listeners.Add(listener)
            Catch
            End Try
        Next

        Dim startedPorts As New List(Of String)()
        ' A port that fails to start is logged as critical and left out of startedPorts, but its
        ' listener stays in _listeners, and Stop calls StopListening on it as well.
        For Each listener As FlowListener In _listeners
            Try
                listener.StartListening()
                startedPorts.Add(listener.GetPort().ToString())
            Catch ex As Exception
                Logger.CriticalError(Of String)(StringTable.GetString(1658659415), listener.GetPort().ToString(), ex.Message)
            End Try
        Next

        _isCollecting = True
        ' When the configured service ID equals the replay switch, the command-line files are
        ' replayed on a separate thread, so Start returns while the listeners keep running.
        If GetServiceID() = LocalizedText.GetReplaySwitch() Then
            Call New Thread(Sub() ReplayBinFiles(Environment.GetCommandLineArgs())).Start()
        End If
        Logger.Status(Of String)(StringTable.GetString(1658659390), String.Join(StringTable.GetString(1658659559), startedPorts.ToArray()))
        ' With no port started, the application exits.
        If startedPorts.Count = 0 Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Listeners stop first, so no new packet reaches OnPacketReceived. The ten-second pause then
    ''' gives handlers already in progress time to finish before the writer and stream they use are
    ''' closed.
    ''' </summary>
    Public Sub [Stop]()
        _isCollecting = False
        If _listeners IsNot Nothing Then
            If _listeners.Count > 0 Then
                _listeners.ForEach(Sub(listener As FlowListener) listener.StopListening())
                _listeners.Clear()
            End If
        End If
        If _broadcaster IsNot Nothing Then _broadcaster.StopAccepting()

        Thread.Sleep(10000)

        If _binWriter IsNot Nothing Then
            _binWriter.Close()
            _binStream.Close()
            _binStream.Dispose()
        End If

        Logger.Status(StringTable.GetString(1658659567))
    End Sub

    Public Function IsCollecting() As Boolean
        Return _isCollecting
    End Function

    ''' <summary>
    ''' For each packet: register a new sender, append the packet to the log, rotate the file if
    ''' needed, parse it into storage, then broadcast. Any exception ends the handling of this
    ''' packet only and is logged.
    ''' </summary>
    Private Sub OnPacketReceived(packet As UDPPacketBuffer)
        Dim records As List(Of FlowRecord) = Nothing
        Try
            Dim endPoint As IPEndPoint = DirectCast(packet.RemoteEndPoint, IPEndPoint)
            Dim addressBytes As Byte() = endPoint.Address.GetAddressBytes()

            ' The first packet from each address that is not excluded adds an inactive source to
            ' the configured list and raises SourceAdded, under a lock, since each listener port
            ' runs on its own thread. Excluded addresses are still logged and parsed.
            If Not _excludedAddresses.Contains(endPoint.Address) Then
                SyncLock _knownAddresses
                    ' The check against FlowSources compares address strings, so a sender already
                    ' present in the configuration is not added again.
                    If Not _knownAddresses.Contains(endPoint.Address) AndAlso Not GetConfig().FlowSources.Exists(Function(known) known.Address = endPoint.Address.ToString()) Then
                        Logger.Status(String.Format(StringTable.GetString(1658659520), endPoint.Address))
                        _knownAddresses.Add(endPoint.Address)

                        Dim sources As List(Of IPCollector.FlowSource) = GetConfig().FlowSources
                        Dim source As New IPCollector.FlowSource()
                        source.Address = endPoint.Address.ToString()
                        source.Description = String.Empty
                        source.IsActive = False
                        ' The source is appended to the list held by the current configuration
                        ' object, which changes that configuration in place.
                        sources.Add(source)

                        RaiseEvent SourceAdded(Me, New EventArgs())
                    End If
                End SyncLock
            End If

            SyncLock _writeLock
                Try
                    If packet.DataLength > 0 Then
                        ' Each log record is an Int32 address length (4 for IPv4, 16 for IPv6),
                        ' the address bytes, an Int32 payload length, then the payload, which is
                        ' the layout ReplayBinFiles reads back. An IPv4 packet of 1464 bytes takes
                        ' 4+4+4+1464 = 1476 bytes. Empty packets are not written.
                        _binWriter.Write(addressBytes.Length)
                        _binWriter.Write(addressBytes)
                        _binWriter.Write(packet.DataLength)
                        _binWriter.Write(packet.Data, 0, packet.DataLength)
                    End If
                Catch ex As Exception
                    Logger.Exception(ex)
                End Try

                Try
                    ' Only payload bytes count toward MaxBinFileSize, so a file can exceed it by
                    ' the 12-byte IPv4 prefixes and by the last packet before rotation. In the
                    ' compressed modes the count is of uncompressed bytes.
                    _binFileSize = _binFileSize + packet.DataLength
                Catch
                End Try

                ' The next time advances by one period per rotation, and past the current time
                ' after a long silence, so the next packet does not rotate again.
                If _binFileSize > GetConfig().MaxBinFileSize OrElse DateTime.Now > _nextFileTime Then
                    ' Closing the writer flushes it. OpenBinStream then closes and disposes the
                    ' old stream and creates the next file, whose name carries the current time.
                    _binWriter.Close()
                    ' Example with Hourly: if the next time is 11:15 and a packet comes at 13:40,
                    ' the loop steps through 12:15 and 13:15 to 14:15.
                    Do
                        _nextFileTime = GetNextFileTime(_nextFileTime)
                    Loop While DateTime.Now > _nextFileTime
                    _binStream = OpenBinStream(_binStream, _binFileName)
                    _binWriter = New BinaryWriter(_binStream)
                End If
            End SyncLock

            ' Parsing runs after the write lock is released, so log writes from other listeners do
            ' not wait on it.
            ParsePacket(packet.Data, packet.DataLength, endPoint.Address, _storage)

            ' When broadcasting, the records returned by GetRecordsCopy are formatted into one
            ' line each and sent in list order after every packet. A failure while sending stops
            ' the remaining lines for this packet but leaves storage as it is.
            If GetConfig().AggregateType = IPCollector.FlowCollectorConfig.AggregatorTypeEnum.Tcp AndAlso _broadcaster IsNot Nothing Then
                records = _storage.GetRecordsCopy()
                If records IsNot Nothing Then
                    If records.Count > 0 Then
                        Try
                            For i As Integer = 0 To records.Count - 1
                                Dim format As String = StringTable.GetString(1658659479)
                                Dim line As String = String.Format(format, _
                                    records(i).FlowExporter, _
                                    records(i).InputInterfaceID, _
                                    records(i).OutputInterfaceID, _
                                    records(i).srcIP, _
                                    records(i).dstIP, _
                                    records(i).SrcPort, _
                                    records(i).DstPort, _
                                    records(i).inBytes, _
                                    records(i).outBytes, _
                                    records(i).InPKTS, _
                                    records(i).OutPKTS, _
                                    records(i).ProtocolID, _
                                    records(i).GetDeltaSeconds(), _
                                    records(i).RecordDate.ToString(StringTable.GetString(1658659665)))
                                _broadcaster.Broadcast(line)
                            Next
                        Catch ex As Exception
                            Logger.Exception(StringTable.GetString(1658659657), ex)
                        End Try
                    End If
                End If
                records = Nothing
            End If
        Catch ex As Exception
            Logger.Exception(StringTable.GetString(1658659615), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replays binary log files given on the command line
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReplayBinFiles(args As String())
        Thread.Sleep(1000)
        _reader = New FlowReader()

        ' The first three command-line entries are dropped, so files start at the fourth: "app.exe
        ' a b x.bin y.bin" replays x.bin, then y.bin.
        Dim files As New List(Of String)(args)
        files.RemoveAt(0)
        files.RemoveAt(0)
        files.RemoveAt(0)

        For Each fileName As String In files
            ' Files that do not exist are skipped without logging.
            If Not File.Exists(fileName) Then
                Continue For
            End If

            Using inputStream As Stream = OpenBinStreamForRead(fileName)
                Dim reader As New BinaryReader(inputStream)
                Dim packetCount As Integer = 0
                Dim startTime As DateTime = DateTime.Now
                Try
                    Do
                        packetCount += 1
                        ' Reads the record layout written in OnPacketReceived. A truncated payload
                        ' ends the file, and an EndOfStreamException from the length reads is the
                        ' normal end. Because packetCount is incremented before reading, a file
                        ' holding 3 records reports 4.
                        Dim addressLength As Integer = reader.ReadInt32()
                        Dim addressBytes As Byte() = reader.ReadBytes(addressLength)
                        Dim dataLength As Integer = reader.ReadInt32()
                        Dim data As Byte() = reader.ReadBytes(dataLength)
                        If data.Length < dataLength Then
                            Exit Do
                        End If

                        Logger.Debug(Of IPAddress)(StringTable.GetString(1658659599), New IPAddress(addressBytes))
                        ParsePacket(data, dataLength, New IPAddress(addressBytes), _storage)

                        ' Throttles replay: while storage holds more than ten times
                        ' MaxRecordsInBuffer, each parsed packet is followed by a one-second
                        ' pause. With a limit of 5000, pauses begin above 50000 records.
                        If _storage.RecordsCount > GetConfig().MaxRecordsInBuffer * 10 Then
                            Logger.Info(String.Format(StringTable.GetString(1658659814), _storage.RecordsCount))
                            Thread.Sleep(1000)
                        End If
                    Loop
                Catch ex As EndOfStreamException
                Catch ex As Exception
                    Logger.Exception(ex)
                End Try

                Logger.Info(String.Format(StringTable.GetString(1658659773), fileName, DateTime.Now - startTime, packetCount))
            End Using
        Next

        ' After all files are read, storage is marked terminated and _isCollecting is cleared to
        ' show that replay has finished.
        _storage.IsCollectorTerminated = True
        _isCollecting = False
    End Sub

    ''' <summary>
    ''' Pins the array so FlowReader can read it through a raw pointer; only the first length bytes
    ''' are parsed. Records that fail the configured filter are dropped. The handle is freed after
    ''' the Try block, so the array is unpinned even when parsing fails.
    ''' </summary>
    Private Sub ParsePacket(data As Byte(), length As Integer, address As IPAddress, storage As FlowsStorage)
        Dim dataPtr As IntPtr = IntPtr.Zero
        Dim handle As GCHandle = GCHandle.Alloc(data, GCHandleType.Pinned)
        Try
            dataPtr = handle.AddrOfPinnedObject()
            Dim records As List(Of FlowRecord) = _reader.ParseFlowPacket(dataPtr, length, address)
            For Each record As FlowRecord In records
                If FlowRecordExtensions.FilterValidator.TestPacket(GetConfig().Filter, record) Then
                    storage.AddRecord(record)
                End If
            Next
        Catch ex As Exception
            Logger.Exception(ex)
        End Try
        handle.Free()
    End Sub

    ''' <summary>
    ''' The name is built from the service ID and the current time, using a format chosen by
    ''' compression mode. An unknown mode uses the uncompressed format, and the log folder is
    ''' created if it is missing.
    ''' </summary>
    Private Function CreateBinFileName() As String
        Dim format As String = String.Empty
        Select Case GetConfig().CompressionMode
            Case IPCollector.FlowCollectorConfig.CompressionModeEnum.None
                format = LocalizedText.GetBinFileNameFormat()
            Case IPCollector.FlowCollectorConfig.CompressionModeEnum.Zip
                format = LocalizedText.GetZipFileNameFormat()
            Case IPCollector.FlowCollectorConfig.CompressionModeEnum.GZip
                format = LocalizedText.GetGZipFileNameFormat()
            Case Else
                format = LocalizedText.GetBinFileNameFormat()
        End Select

        PathHelpers.EnsurePathExists(GetConfig().BinLogPath)
        Return Path.Combine(GetConfig().BinLogPath, String.Format(format, GetServiceID(), DateTime.Now.ToString(StringTable.GetString(1658659717))))
    End Function

    ''' <summary>
    ''' Resets _binFileSize for the new file. An existing file of the same name is appended to, so
    ''' its packets are kept.
    ''' </summary>
    Private Function OpenBinStream(oldStream As Stream, ByRef fileName As String) As Stream
        If oldStream IsNot Nothing Then
            oldStream.Close()
            oldStream.Dispose()
        End If

        fileName = CreateBinFileName()
        _binFileSize = 0

        Select Case GetConfig().CompressionMode
            Case IPCollector.FlowCollectorConfig.CompressionModeEnum.None
                ' FileShare.Read lets other processes read the log while it is being written.
                Return New FileStream(fileName, FileMode.Append, FileAccess.Write, FileShare.Read)
            Case IPCollector.FlowCollectorConfig.CompressionModeEnum.Zip
                ' Zip mode writes a single entry per file and, unlike the other modes, does not
                ' open the file with FileMode.Append.
                Dim zip As New Ionic.Zip.ZipOutputStream(fileName)
                zip.CompressionLevel = Ionic.Zlib.CompressionLevel.BestSpeed
                zip.PutNextEntry(LocalizedText.GetZipEntryName())
                Return zip
            Case IPCollector.FlowCollectorConfig.CompressionModeEnum.GZip
                ' The GZip stream is created with leaveOpen set to False, so closing it also
                ' closes the FileStream beneath it.
                Return New Ionic.Zlib.GZipStream(New FileStream(fileName, FileMode.Append, FileAccess.Write, FileShare.Read), Ionic.Zlib.CompressionMode.Compress, False)
        End Select

        ' An unknown compression mode falls back to an uncompressed file, matching the Case Else
        ' in CreateBinFileName.
        Return New FileStream(fileName, FileMode.Append, FileAccess.Write, FileShare.Read)
    End Function

    ''' <summary>
    ''' Mirrors OpenBinStream, so a replayed file is read with the compression mode configured now,
    ''' not the one it was written with. In Zip mode the stream is positioned at the first entry.
    ''' </summary>
    Private Function OpenBinStreamForRead(fileName As String) As Stream
        Select Case GetConfig().CompressionMode
            Case IPCollector.FlowCollectorConfig.CompressionModeEnum.None
                Return New FileStream(fileName, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read)
            Case IPCollector.FlowCollectorConfig.CompressionModeEnum.Zip
                Dim zip As New Ionic.Zip.ZipInputStream(fileName)
                zip.GetNextEntry()
                Return zip
            Case IPCollector.FlowCollectorConfig.CompressionModeEnum.GZip
                Return New Ionic.Zlib.GZipStream(New FileStream(fileName, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read), Ionic.Zlib.CompressionMode.Decompress, False)
        End Select

        Return New FileStream(fileName, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read)
    End Function

End Class
