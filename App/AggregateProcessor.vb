Imports QuataRo.FlowCollector.Protocols
Imports QuataRo.FlowCollector.Storage

Namespace FlowCollector.Aggregator.Standalone

    ''' <summary>
    ''' Merges one flow into another that shares its key.
    ''' </summary>
    Public NotInheritable Class AggregateProcessor

        Private Shared ReadOnly Counters As TemplateType() = {TemplateType.IN_BYTES, TemplateType.IN_PKTS, TemplateType.OUT_BYTES, TemplateType.OUT_PKTS}
        Private Shared ReadOnly Starts As TemplateType() = {TemplateType.FIRST_SWITCHED, TemplateType.FLOW_START_SECONDS, TemplateType.FLOW_START_MILLISECONDS, TemplateType.RECORD_DATE}
        Private Shared ReadOnly Ends As TemplateType() = {TemplateType.LAST_SWITCHED, TemplateType.FLOW_END_SECONDS, TemplateType.FLOW_END_MILLISECONDS}

        ''' <summary>
        ''' Adds the byte and packet counters of from to into, and widens the time span of into to
        ''' cover both (earliest start fields, latest end fields).
        ''' </summary>
        Public Shared Sub Aggregate(ByVal into As FlowRecord, ByVal from As FlowRecord)
            For Each field As TemplateType In Counters
                Dim a As Byte() = Nothing, b As Byte() = Nothing
                If Not from.Fields.TryGetValue(field, b) Then Continue For
                If into.Fields.TryGetValue(field, a) Then
                    into.Fields(field) = ToBytes(ToNumber(a) + ToNumber(b), a.Length)
                Else
                    into.Fields(field) = b
                End If
            Next
            For Each field As TemplateType In Starts
                Merge(into, from, field, False)
            Next
            For Each field As TemplateType In Ends
                Merge(into, from, field, True)
            Next
        End Sub

        Private Shared Sub Merge(ByVal into As FlowRecord, ByVal from As FlowRecord, ByVal field As TemplateType, ByVal latest As Boolean)
            Dim a As Byte() = Nothing, b As Byte() = Nothing
            If Not from.Fields.TryGetValue(field, b) Then Return
            If Not into.Fields.TryGetValue(field, a) OrElse (ToNumber(b) > ToNumber(a)) = latest Then
                into.Fields(field) = b
            End If
        End Sub

        ''' <summary>Reads a big-endian unsigned value of up to 8 bytes.</summary>
        Friend Shared Function ToNumber(ByVal value As Byte()) As Decimal
            Dim result As Decimal = 0
            For Each b As Byte In value
                result = result * 256 + b
            Next
            Return result
        End Function

        ''' <summary>Writes a big-endian value in length bytes, or in 8 when it does not fit.</summary>
        Private Shared Function ToBytes(ByVal value As Decimal, ByVal length As Integer) As Byte()
            If length < 8 AndAlso value >= CDec(2 ^ (8 * length)) Then length = 8
            Dim result(length - 1) As Byte
            For i As Integer = length - 1 To 0 Step -1
                result(i) = CByte(Decimal.Remainder(value, 256))
                value = Decimal.Truncate(value / 256)
            Next
            Return result
        End Function

    End Class

End Namespace
