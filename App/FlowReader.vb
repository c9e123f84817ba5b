Imports IPCollector
Imports System.Net
Imports System.Runtime.InteropServices

Namespace QuataRo.FlowCollector.Protocols

    ''' <summary>
    ''' Decodes NetFlow v5, NetFlow v9 and IPFIX packets into flow records. Templates are kept per
    ''' exporter, source id / observation domain and template id across packets; option templates
    ''' are skipped. A truncated or unknown packet gives no records.
    ''' </summary>
    Public Class FlowReader

        Private Const VariableLength As Integer = 65535

        Private ReadOnly _templates As New Dictionary(Of String, List(Of KeyValuePair(Of Integer, Integer)))

        Public Function ParseFlowPacket(data As IntPtr, length As Integer, address As IPAddress) As List(Of FlowRecord)
            Dim records As New List(Of FlowRecord)
            If length < 4 Then
                Logger.Error(String.Format("Flow packet of {0} bytes from {1} dropped", length, address))
                Return records
            End If
            Dim packet(length - 1) As Byte
            Marshal.Copy(data, packet, 0, length)

            Dim version As Integer = ReadInt(packet, 0, 2)
            Dim ok As Boolean
            Select Case version
                Case 5
                    ok = ParseV5(packet, address, records)
                Case 9, 10
                    ok = ParseTemplated(packet, version, address, records)
                Case Else
                    Logger.Error(String.Format("Flow packet version {0} from {1} dropped", version, address))
                    Return records
            End Select
            If Not ok Then
                Logger.Error(String.Format("Malformed NetFlow v{0} packet of {1} bytes from {2} dropped", version, length, address))
                records.Clear()
            End If
            Return records
        End Function

        Private Shared Function ReadInt(packet As Byte(), offset As Integer, size As Integer) As Long
            Dim value As Long = 0
            For i As Integer = offset To offset + size - 1
                value = (value << 8) Or packet(i)
            Next
            Return value
        End Function

        Private Shared Function NewRecord(address As IPAddress) As FlowRecord
            Dim record As New FlowRecord()
            record.FlowExporter = address
            record.Fields(If(address.AddressFamily = Sockets.AddressFamily.InterNetworkV6, TemplateType.EXPORTER_IPV6_ADDRESS, TemplateType.EXPORTER_IPV4_ADDRESS)) = address.GetAddressBytes()
            Return record
        End Function

        ''' <summary>
        ''' The flow start from the record's own time fields; uptime is -1 where the header has none.
        ''' </summary>
        Private Shared Sub SetRecordDate(record As FlowRecord, exportMs As Long, uptime As Long)
            Dim startMs As Long = exportMs
            If record.Fields.ContainsKey(TemplateType.FLOW_START_MILLISECONDS) Then
                startMs = CLng(record.GetNumber(TemplateType.FLOW_START_MILLISECONDS))
            ElseIf record.Fields.ContainsKey(TemplateType.FLOW_START_SECONDS) Then
                startMs = CLng(record.GetNumber(TemplateType.FLOW_START_SECONDS)) * 1000
            ElseIf uptime >= 0 AndAlso record.Fields.ContainsKey(TemplateType.FIRST_SWITCHED) Then
                startMs = exportMs - ((uptime - CLng(record.GetNumber(TemplateType.FIRST_SWITCHED))) And &HFFFFFFFFL)
            End If
            record.RecordDate = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddMilliseconds(startMs)
        End Sub

        Private Shared ReadOnly V5Layout As Integer(,) = {
            {TemplateType.IPV4_SRC_ADDR, 0, 4}, {TemplateType.IPV4_DST_ADDR, 4, 4}, {TemplateType.IPV4_NEXT_HOP, 8, 4},
            {TemplateType.INPUT_SNMP, 12, 2}, {TemplateType.OUTPUT_SNMP, 14, 2}, {TemplateType.IN_PKTS, 16, 4},
            {TemplateType.IN_BYTES, 20, 4}, {TemplateType.FIRST_SWITCHED, 24, 4}, {TemplateType.LAST_SWITCHED, 28, 4},
            {TemplateType.L4_SRC_PORT, 32, 2}, {TemplateType.L4_DST_PORT, 34, 2}, {TemplateType.TCP_FLAGS, 37, 1},
            {TemplateType.PROTOCOL, 38, 1}, {TemplateType.IP_TOS, 39, 1}, {TemplateType.SRC_AS, 40, 2},
            {TemplateType.DST_AS, 42, 2}, {TemplateType.SRC_MASK, 44, 1}, {TemplateType.DST_MASK, 45, 1}}

        ''' <summary>
        ''' A 24-byte header (count, uptime, UNIX seconds and nanoseconds) and count 48-byte records.
        ''' </summary>
        Private Function ParseV5(packet As Byte(), address As IPAddress, records As List(Of FlowRecord)) As Boolean
            If packet.Length < 24 Then Return False
            Dim count As Integer = CInt(ReadInt(packet, 2, 2))
            If packet.Length < 24 + count * 48 Then Return False
            Dim uptime As Long = ReadInt(packet, 4, 4)
            Dim exportMs As Long = ReadInt(packet, 8, 4) * 1000 + ReadInt(packet, 12, 4) \ 1000000
            For i As Integer = 0 To count - 1
                Dim offset As Integer = 24 + i * 48
                Dim record As FlowRecord = NewRecord(address)
                For f As Integer = 0 To V5Layout.GetUpperBound(0)
                    Dim value(V5Layout(f, 2) - 1) As Byte
                    Buffer.BlockCopy(packet, offset + V5Layout(f, 1), value, 0, value.Length)
                    record.Fields(CType(V5Layout(f, 0), TemplateType)) = value
                Next
                SetRecordDate(record, exportMs, uptime)
                records.Add(record)
            Next
            Return True
        End Function

        ''' <summary>
        ''' NetFlow v9 (20-byte header, template set 0, options 1) and IPFIX (16-byte header with the
        ''' message length, template set 2, options 3, enterprise fields, variable-length fields).
        ''' Data sets have ids from 256.
        ''' </summary>
        Private Function ParseTemplated(packet As Byte(), version As Integer, address As IPAddress, records As List(Of FlowRecord)) As Boolean
            Dim ipfix As Boolean = (version = 10)
            Dim headerLength As Integer = If(ipfix, 16, 20)
            If packet.Length < headerLength Then Return False
            Dim length As Integer = packet.Length
            Dim uptime As Long = -1
            Dim exportMs As Long
            Dim domain As Long
            If ipfix Then
                length = CInt(ReadInt(packet, 2, 2))
                If length < headerLength OrElse length > packet.Length Then Return False
                exportMs = ReadInt(packet, 4, 4) * 1000
                domain = ReadInt(packet, 12, 4)
            Else
                uptime = ReadInt(packet, 4, 4)
                exportMs = ReadInt(packet, 8, 4) * 1000
                domain = ReadInt(packet, 16, 4)
            End If
            Dim keyPrefix As String = String.Format("{0}/{1}/{2}/", address, version, domain)

            Dim offset As Integer = headerLength
            While offset + 4 <= length
                Dim setId As Integer = CInt(ReadInt(packet, offset, 2))
                Dim setLength As Integer = CInt(ReadInt(packet, offset + 2, 2))
                If setLength < 4 OrElse offset + setLength > length Then Return False
                Dim setEnd As Integer = offset + setLength
                offset += 4
                If setId = If(ipfix, 2, 0) Then
                    While offset + 4 <= setEnd
                        Dim templateId As Integer = CInt(ReadInt(packet, offset, 2))
                        Dim fieldCount As Integer = CInt(ReadInt(packet, offset + 2, 2))
                        offset += 4
                        Dim template As New List(Of KeyValuePair(Of Integer, Integer))
                        For i As Integer = 1 To fieldCount
                            If offset + 4 > setEnd Then Return False
                            Dim fieldId As Integer = CInt(ReadInt(packet, offset, 2))
                            Dim fieldLength As Integer = CInt(ReadInt(packet, offset + 2, 2))
                            offset += 4
                            If ipfix AndAlso fieldId >= &H8000 Then
                                ' An enterprise field: its number follows; the field is read and not kept.
                                If offset + 4 > setEnd Then Return False
                                offset += 4
                                fieldId = -1
                            End If
                            template.Add(New KeyValuePair(Of Integer, Integer)(fieldId, fieldLength))
                        Next
                        SyncLock _templates
                            If fieldCount = 0 Then
                                _templates.Remove(keyPrefix & templateId)
                            Else
                                _templates(keyPrefix & templateId) = template
                            End If
                        End SyncLock
                    End While
                ElseIf setId >= 256 Then
                    Dim template As List(Of KeyValuePair(Of Integer, Integer)) = Nothing
                    SyncLock _templates
                        _templates.TryGetValue(keyPrefix & setId, template)
                    End SyncLock
                    If template Is Nothing Then
                        Logger.Debug(String.Format("No template {0} for the data from {1}", setId, address))
                    Else
                        Dim minLength As Integer = template.Sum(Function(f) If(f.Value = VariableLength, 1, f.Value))
                        While minLength > 0 AndAlso offset + minLength <= setEnd
                            Dim record As FlowRecord = NewRecord(address)
                            For Each field As KeyValuePair(Of Integer, Integer) In template
                                Dim fieldLength As Integer = field.Value
                                If ipfix AndAlso fieldLength = VariableLength Then
                                    If offset + 1 > setEnd Then Return False
                                    fieldLength = packet(offset)
                                    offset += 1
                                    If fieldLength = 255 Then
                                        If offset + 2 > setEnd Then Return False
                                        fieldLength = CInt(ReadInt(packet, offset, 2))
                                        offset += 2
                                    End If
                                End If
                                If offset + fieldLength > setEnd Then Return False
                                If field.Key >= 0 Then
                                    Dim value(fieldLength - 1) As Byte
                                    Buffer.BlockCopy(packet, offset, value, 0, fieldLength)
                                    record.Fields(CType(field.Key, TemplateType)) = value
                                End If
                                offset += fieldLength
                            Next
                            SetRecordDate(record, exportMs, uptime)
                            records.Add(record)
                        End While
                    End If
                End If
                ' Option templates (v9 set 1, IPFIX set 3), padding and anything else are skipped.
                offset = setEnd
            End While
            Return True
        End Function

    End Class

End Namespace
