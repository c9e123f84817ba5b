Imports IPCollector
Imports System.Net

Namespace QuataRo.FlowCollector.Protocols

    ''' <summary>
    ''' One flow: the template fields as received (network byte order), keyed by field id.
    ''' </summary>
    Public Class FlowRecord

        Private Shared ReadOnly Epoch As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

        Public Fields As New Dictionary(Of TemplateType, Byte())
        Public FlowExporter As IPAddress

        Public Function TryGetField(field As TemplateType) As Byte()
            Dim value As Byte() = Nothing
            Fields.TryGetValue(field, value)
            Return value
        End Function

        ''' <summary>
        ''' The field as an unsigned big-endian number; 0 when missing.
        ''' </summary>
        Public Function GetNumber(field As TemplateType) As ULong
            Dim value As ULong = 0
            Dim bytes As Byte() = TryGetField(field)
            If bytes IsNot Nothing Then
                For Each b As Byte In bytes
                    value = (value << 8) Or b
                Next
            End If
            Return value
        End Function

        Private Sub SetNumber(field As TemplateType, value As ULong, size As Integer)
            Dim bytes(size - 1) As Byte
            For i As Integer = size - 1 To 0 Step -1
                bytes(i) = CByte(value And &HFFUL)
                value = value >> 8
            Next
            Fields(field) = bytes
        End Sub

        Private Function GetAddress(v4 As TemplateType, v6 As TemplateType) As IPAddress
            Dim bytes As Byte() = If(TryGetField(v4), TryGetField(v6))
            Return If(bytes Is Nothing, Nothing, New IPAddress(bytes))
        End Function

        Public ReadOnly Property srcIP As IPAddress
            Get
                Return GetAddress(TemplateType.IPV4_SRC_ADDR, TemplateType.IPV6_SRC_ADDR)
            End Get
        End Property

        Public ReadOnly Property dstIP As IPAddress
            Get
                Return GetAddress(TemplateType.IPV4_DST_ADDR, TemplateType.IPV6_DST_ADDR)
            End Get
        End Property

        Public ReadOnly Property NextHopIP As IPAddress
            Get
                Return GetAddress(TemplateType.IPV4_NEXT_HOP, TemplateType.IPV6_NEXT_HOP)
            End Get
        End Property

        Public ReadOnly Property ipv4SrcAddr As UInt32
            Get
                Return CUInt(GetNumber(TemplateType.IPV4_SRC_ADDR))
            End Get
        End Property

        Public ReadOnly Property ipv4DstAddr As UInt32
            Get
                Return CUInt(GetNumber(TemplateType.IPV4_DST_ADDR))
            End Get
        End Property

        Public ReadOnly Property SrcPort As UInt16
            Get
                Return CUShort(GetNumber(TemplateType.L4_SRC_PORT))
            End Get
        End Property

        Public ReadOnly Property DstPort As UInt16
            Get
                Return CUShort(GetNumber(TemplateType.L4_DST_PORT))
            End Get
        End Property

        Public ReadOnly Property ProtocolID As Byte
            Get
                Return CByte(GetNumber(TemplateType.PROTOCOL) And &HFFUL)
            End Get
        End Property

        Public ReadOnly Property TypeOfService As Byte
            Get
                Return CByte(GetNumber(TemplateType.IP_TOS) And &HFFUL)
            End Get
        End Property

        Public ReadOnly Property InputInterfaceID As Integer
            Get
                Return CInt(GetNumber(TemplateType.INPUT_SNMP) And &H7FFFFFFFUL)
            End Get
        End Property

        Public ReadOnly Property OutputInterfaceID As Integer
            Get
                Return CInt(GetNumber(TemplateType.OUTPUT_SNMP) And &H7FFFFFFFUL)
            End Get
        End Property

        ''' <summary>
        ''' False for ingress (or missing), True for egress.
        ''' </summary>
        Public ReadOnly Property Direction As Boolean
            Get
                Return GetNumber(TemplateType.DIRECTION) <> 0
            End Get
        End Property

        Public ReadOnly Property inBytes As Long
            Get
                Return CLng(GetNumber(TemplateType.IN_BYTES))
            End Get
        End Property

        Public ReadOnly Property outBytes As Long
            Get
                Return CLng(GetNumber(TemplateType.OUT_BYTES))
            End Get
        End Property

        Public ReadOnly Property InPKTS As Long
            Get
                Return CLng(GetNumber(TemplateType.IN_PKTS))
            End Get
        End Property

        Public ReadOnly Property OutPKTS As Long
            Get
                Return CLng(GetNumber(TemplateType.OUT_PKTS))
            End Get
        End Property

        ''' <summary>
        ''' The flow start (local time, whole seconds), kept in the RECORD_DATE field.
        ''' </summary>
        Public Property RecordDate As DateTime
            Get
                Return Epoch.AddSeconds(GetNumber(TemplateType.RECORD_DATE)).ToLocalTime()
            End Get
            Set(value As DateTime)
                SetNumber(TemplateType.RECORD_DATE, CULng(Math.Max(0, Math.Floor((value.ToUniversalTime() - Epoch).TotalSeconds))), 4)
            End Set
        End Property

        ''' <summary>
        ''' Flow duration in seconds, from the start and end fields the exporter sent.
        ''' </summary>
        Public Function GetDeltaSeconds() As UInt32
            Dim ms As Long
            If Fields.ContainsKey(TemplateType.LAST_SWITCHED) Then
                ms = CLng(GetNumber(TemplateType.LAST_SWITCHED)) - CLng(GetNumber(TemplateType.FIRST_SWITCHED))
            ElseIf Fields.ContainsKey(TemplateType.FLOW_END_MILLISECONDS) Then
                ms = CLng(GetNumber(TemplateType.FLOW_END_MILLISECONDS)) - CLng(GetNumber(TemplateType.FLOW_START_MILLISECONDS))
            Else
                ms = (CLng(GetNumber(TemplateType.FLOW_END_SECONDS)) - CLng(GetNumber(TemplateType.FLOW_START_SECONDS))) * 1000
            End If
            Return CUInt(Math.Max(0, ms \ 1000))
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("{0} {1}:{2} > {3}:{4} proto {5} {6} bytes {7} pkts", FlowExporter, srcIP, SrcPort, dstIP, DstPort, ProtocolID, inBytes, InPKTS)
        End Function

    End Class

End Namespace
