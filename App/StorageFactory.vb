Imports FlowCollector.Aggregator.Standalone

Namespace QuataRo.FlowCollector.Storage

    Public NotInheritable Class StorageFactory

        ''' <summary>The storage target of the configured type.</summary>
        Public Shared Function GetStorage(ByVal properties As StorageProperties) As StorageBase
            Select Case properties.Type
                Case EnumStorageType.MySqlDatabase
                    Return New MySqlDatabaseStorage(properties)
                Case EnumStorageType.Csv
                    Return New CsvStorage(properties)
                Case Else
                    Return New SqlDatabaseStorage(properties)
            End Select
        End Function

    End Class

End Namespace
