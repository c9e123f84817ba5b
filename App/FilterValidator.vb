Imports IPCollector
Imports System.Net

Namespace QuataRo.FlowCollector.Protocols.FlowRecordExtensions

    ''' <summary>
    ''' The configuration's flow filter: terms separated by ';', each FIELD=VALUE or FIELD!=VALUE,
    ''' where FIELD is a TemplateType name or id and VALUE a number or an IP address, e.g.
    ''' "PROTOCOL=6;IPV4_SRC_ADDR!=10.0.0.1". A record passes when every term holds; an empty
    ''' filter passes all. A term whose field name is unknown is ignored.
    ''' </summary>
    Public NotInheritable Class FilterValidator

        Public Shared Function TestPacket(filter As String, record As FlowRecord) As Boolean
            If String.IsNullOrEmpty(filter) Then Return True
            For Each term As String In filter.Split(";"c)
                Dim parts As String() = term.Split(New String() {"!=", "="}, 2, StringSplitOptions.None)
                Dim field As TemplateType
                If parts.Length <> 2 OrElse Not [Enum].TryParse(parts(0).Trim(), True, field) Then Continue For
                Dim value As Byte() = record.TryGetField(field)
                Dim text As String = parts(1).Trim()
                Dim address As IPAddress = Nothing
                Dim number As ULong
                Dim equal As Boolean
                If value Is Nothing Then
                    equal = False
                ElseIf (text.Contains(".") OrElse text.Contains(":")) AndAlso IPAddress.TryParse(text, address) Then
                    equal = address.GetAddressBytes().SequenceEqual(value)
                Else
                    equal = ULong.TryParse(text, number) AndAlso record.GetNumber(field) = number
                End If
                If equal = term.Contains("!=") Then Return False
            Next
            Return True
        End Function

    End Class

End Namespace
