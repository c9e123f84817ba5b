Namespace FlowCollector.Aggregator.Standalone

    ''' <summary>
    ''' Where the aggregated flows are written.
    ''' </summary>
    <Serializable()>
    Public Class StorageProperties
        Public Property Type As EnumStorageType
        ''' <summary>Database connection string, or the file path for Csv.</summary>
        Public Property ConnectionString As String = String.Empty
        Public Property TargetTableName As String = String.Empty
        Public Property ColumnDelimiter As String = ","
        ''' <summary>Command text shown by the storage settings applet; the targets build their own INSERT from TargetTableName and Fields.</summary>
        Public Property CommandText As String = String.Empty
        ''' <summary>Stored columns in order, each "column type,field name".</summary>
        Public Property Fields As New List(Of String)
        Public Property PresetType As EnumPresetType
    End Class

    ''' <summary>Order of the storage type combo of the storage settings applet.</summary>
    Public Enum EnumStorageType
        SqlDatabase
        MySqlDatabase
        Csv
    End Enum

    ''' <summary>Order of the template preset combo of the storage settings applet; None is no preset.</summary>
    Public Enum EnumPresetType
        None
        Preset1
        Preset2
        Preset3
        Preset4
        Preset5
        Preset6
        Preset7
    End Enum

End Namespace
