Imports System.Data.Common
Imports MySql.Data.MySqlClient
Imports FlowCollector.Aggregator.Standalone

Namespace QuataRo.FlowCollector.Storage

    ''' <summary>Writes the records into a MySQL (or MariaDB) table through MySql.Data.</summary>
    Public NotInheritable Class MySqlDatabaseStorage
        Inherits DatabaseStorage

        Public Sub New(ByVal properties As StorageProperties)
            MyBase.New(properties)
        End Sub

        Protected Overrides Function CreateConnection(ByVal connectionString As String) As DbConnection
            Return New MySqlConnection(connectionString)
        End Function

        Protected Overrides Function QuoteName(ByVal name As String) As String
            Return "`" & name.Replace("`", "``") & "`"
        End Function

    End Class

End Namespace
