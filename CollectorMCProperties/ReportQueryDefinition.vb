''' <summary>
''' The query that fills one data set of a report, as ReportDataLoader reads it from the report's
''' configuration. ReportData keeps the loaded table.
''' </summary>
Friend NotInheritable Class ReportQueryDefinition
    Public ReadOnly Property DataSourceName As String
    Public ReadOnly Property SqlCommand As String
    Public Property ParametersSettings As IList(Of QueryParameter)
    Public Property ReportData As DataTable

    Public Sub New(ByVal dataSourceName As String, ByVal sqlCommand As String)
        Me.DataSourceName = dataSourceName
        Me.SqlCommand = sqlCommand
    End Sub
End Class

''' <summary>One query parameter and the report parameter expression that gives its value.</summary>
Friend NotInheritable Class QueryParameter
    Public ReadOnly Property ReportParameterName As String
    Public ReadOnly Property SqlParameterName As String

    Public Sub New(ByVal reportParameterName As String, ByVal sqlParameterName As String)
        Me.ReportParameterName = reportParameterName
        Me.SqlParameterName = sqlParameterName
    End Sub
End Class
