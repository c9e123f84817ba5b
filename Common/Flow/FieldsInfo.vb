Imports IPCollector

Namespace FlowCollector.Aggregator.Standalone

    ''' <summary>
    ''' The field catalogue (ConfigFiles\Aggregation*.xml), read with the XmlSerializer.
    ''' </summary>
    Public Class FieldsInfo
        Public Fields As New List(Of FieldInfo)
    End Class

    Public Class FieldInfo
        Public Type As TemplateType
        Public Name As String
        Public Description As String
        Public DataType As String
    End Class

End Namespace
