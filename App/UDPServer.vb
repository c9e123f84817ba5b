Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace QuataRo.Shared.Components2

    ''' <summary>
    ''' One received datagram and its sender.
    ''' </summary>
    Public Class UDPPacketBuffer
        Public Data As Byte()
        Public DataLength As Integer
        Public RemoteEndPoint As EndPoint
    End Class

    ''' <summary>
    ''' A UDP socket on a port of every local address; each datagram goes to PacketReceived on the
    ''' receive thread.
    ''' </summary>
    Public Class UDPServer

        Private ReadOnly _port As Integer
        Private _socket As Socket
        Private _thread As Thread

        Public Sub New(port As Integer)
            If port < IPEndPoint.MinPort OrElse port > IPEndPoint.MaxPort Then
                Throw New ArgumentOutOfRangeException("port")
            End If
            _port = port
        End Sub

        ''' <summary>
        ''' Binds the port (throws when it is taken) and starts receiving.
        ''' </summary>
        Public Sub Start()
            _socket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            _socket.Bind(New IPEndPoint(IPAddress.Any, _port))
            _thread = New Thread(AddressOf ReceiveLoop)
            _thread.IsBackground = True
            _thread.Start(_socket)
        End Sub

        Public Sub [Stop]()
            If _socket IsNot Nothing Then
                _socket.Close()
                _socket = Nothing
            End If
        End Sub

        Private Sub ReceiveLoop(state As Object)
            Dim socket As Socket = DirectCast(state, Socket)
            Do
                Dim packet As New UDPPacketBuffer()
                packet.Data = New Byte(65535) {}
                packet.RemoteEndPoint = New IPEndPoint(IPAddress.Any, 0)
                Try
                    packet.DataLength = socket.ReceiveFrom(packet.Data, packet.RemoteEndPoint)
                Catch ex As SocketException
                    If _socket IsNot socket Then Return
                    Continue Do
                Catch ex As ObjectDisposedException
                    Return
                End Try
                Try
                    PacketReceived(packet)
                Catch
                End Try
            Loop
        End Sub

        Protected Overridable Sub PacketReceived(packet As UDPPacketBuffer)
        End Sub

        Protected Overridable Sub PacketSent(packet As UDPPacketBuffer, bytesSent As Integer)
        End Sub

    End Class

End Namespace
