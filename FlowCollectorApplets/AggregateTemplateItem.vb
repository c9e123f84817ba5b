Imports IPCollector

''' <summary>
''' One flow field offered for aggregation or storage templates; two items are equal when they
''' stand for the same flow field.
''' </summary>
Public Class AggregateTemplateItem

    Public Sub New(ByVal field As TemplateType)
        FlowField = field
    End Sub

    Public Property FlowField As TemplateType
    Public Property Description As String
    Public Property DisplayName As String
    Public Property TargetColumn As String
    Public Property TargetColumnType As String

    ''' <summary>The key ListViewState stores for the selected row.</summary>
    Public ReadOnly Property ID As String
        Get
            Return FlowField.ToString()
        End Get
    End Property

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other = TryCast(obj, AggregateTemplateItem)
        Return other IsNot Nothing AndAlso other.FlowField = FlowField
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return FlowField.GetHashCode()
    End Function

End Class
