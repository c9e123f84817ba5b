' Builds a FlowKey by concatenating the raw bytes of the requested fields in list order.
Imports QuataRo.FlowCollector.Aggregator
Imports QuataRo.FlowCollector.Storage
Imports QuataRo.FlowCollector.Protocols


Public Module FlowKeyBuilder

    Public Function BuildFlowKey(f As FlowRecord, templateList As List(Of TemplateType)) As FlowKey
        Dim offset As Integer = 0
        Dim buff As Byte() = New Byte(1499) {}

        For Each templateToExtract As TemplateType In templateList
            Try
                Dim v As Byte()
                ' Absent fields add nothing, and a failed copy skips its field; for example, IPv4
                ' source and destination of 4 bytes each give an 8-byte key.
                If f.Fields.TryGetValue(templateToExtract, v) Then
                    System.Buffer.BlockCopy(v, 0, buff, offset, v.Length)
                    offset = offset + v.Length
                End If
            Catch
            End Try
        Next

        Dim res As New FlowKey
        ' When no field is found, offset is 0 and the key gets an empty array.
        res.Bytes = New Byte(offset - 1) {}
        System.Buffer.BlockCopy(buff, 0, res.Bytes, 0, offset)

        Return res
    End Function

End Module
