Imports System.Data.Common
Imports System.Data.SqlClient
Imports FlowCollector.Aggregator.Standalone

Namespace QuataRo.FlowCollector.Storage

    ''' <summary>Writes the records into a SQL Server table through SqlClient.</summary>
    Public NotInheritable Class SqlDatabaseStorage
        Inherits DatabaseStorage

        Public Sub New(ByVal properties As StorageProperties)
            MyBase.New(properties)
        End Sub

        Protected Overrides Function CreateConnection(ByVal connectionString As String) As DbConnection
            Return New SqlConnection(connectionString)
        End Function

        Protected Overrides Function QuoteName(ByVal name As String) As String
            Return "[" & name.Replace("]", "]]") & "]"
        End Function

    End Class

End Namespace
