' Wraps the UDP server base for a single port and turns its receive and send callbacks into the
' DataReceived and DataSent events. The collector creates one listener per configured port and
' attaches its handler before calling StartListening.
Imports QuataRo.FlowCollector.Protocols
Imports QuataRo.Shared.Components
Imports QuataRo.Shared.Components2

''' <summary>
''' Listens for flow packets on one UDP port
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class FlowListener
    Inherits UDPServer

    Public Delegate Sub PacketReceivedHandler(packet As UDPPacketBuffer)
    Public Delegate Sub PacketSentHandler(packet As UDPPacketBuffer, bytesSent As Integer)

    Public Event DataReceived As PacketReceivedHandler
    Public Event DataSent As PacketSentHandler

    Private _port As Integer

    Friend Sub New(port As Integer)
        MyBase.New(port)
        _port = port
    End Sub

    Protected Overrides Sub PacketReceived(packet As UDPPacketBuffer)
        ' The packet is logged and raised only when a handler is attached; with no subscriber it
        ' is dropped without logging.
        If DataReceivedEvent IsNot Nothing Then
            Logger.Debug(Of String)(StringTable.GetString(1658660291), packet.DataLength.ToString(), packet.RemoteEndPoint.ToString())
            RaiseEvent DataReceived(packet)
        End If
    End Sub

    Protected Overrides Sub PacketSent(packet As UDPPacketBuffer, bytesSent As Integer)
        RaiseEvent DataSent(packet, bytesSent)
    End Sub

    Public Sub StartListening()
        MyBase.Start()
    End Sub

    Public Sub StopListening()
        MyBase.Stop()
    End Sub

    Public Function GetPort() As Integer
        Return _port
    End Function

End Class
