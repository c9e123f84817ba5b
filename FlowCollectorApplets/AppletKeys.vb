''' <summary>Tree node keys of the log viewer.</summary>
Public NotInheritable Class TreeKeys
    ''' <summary>Joins a node key and a service/profile name; the services applet joins with the same value.</summary>
    Public Shared ReadOnly KeySeparator As String = ResourceStrings.LoadString(1695751416)
    ''' <summary>The services applet's log node: its tag, this log suffix, then the separator and profile.</summary>
    Public Shared ReadOnly ServiceLogPattern As String = "*" & ResourceStrings.LoadString(1695753721) & "*"
    Public Const ServerLog As String = "LOG_SERVER"
    Public Const ClientLog As String = "LOG_CLIENT"
    Public Const ClientLogPattern As String = ClientLog & "*"
    Public Const AdmServicesLog As String = "LOG_ADMSERVICES"
    Public Const AdmServicesLogPattern As String = AdmServicesLog & "*"
End Class

''' <summary>Toolbar button keys (upper case: the applets upper-case the pressed key).</summary>
Public NotInheritable Class ToolbarKeys
    Public Const ClearLog As String = "LOG_CLEAR"
    Public Const OpenFolder As String = "LOG_OPENFOLDER"
    Public Const Refresh As String = "LOG_REFRESH"
End Class

Public NotInheritable Class ManagementButtonKeys
    Public Const Splitter As String = "LOG_SPLIT"
End Class

''' <summary>Host option names.</summary>
Public NotInheritable Class OptionKeys
    Public Const DataFolder As String = "DataFolder"
    Public Const ServiceBaseName As String = "ServiceBaseName"
End Class

''' <summary>Log file names in the services' data folder.</summary>
Public NotInheritable Class ProtocolLogKeys
    ''' <summary>Appended to a service name, as the collector's logger names its file.</summary>
    Public Const LogFileTypeTag As String = ".log"
    Public Const MasterServiceLog As String = "MasterService.log"
    Public Const AdmServiceLog As String = "AdmServices.log"
    ''' <summary>{0} = service base name.</summary>
    Public Const GUILogBaseName As String = "{0}.GUI.log"
End Class

''' <summary>Display names of the log nodes.</summary>
Public NotInheritable Class LocalizedStringConstants
    Public Const ServiceLog As String = "Service log"
    Public Const ServerLog As String = "Server log"
    Public Const ClientLog As String = "Client log"
    Public Const AdmServiceLog As String = "Administration services log"
End Class

''' <summary>Keys of the aggregation applet.</summary>
Public Module AggregationKeys
    Public Const ADMINISTRATION_AGGREGATION As String = "ADMINISTRATION_AGGREGATION"
    Public Const ADMINSTRATION_OPTION_PATH As String = "AdministrationOptionPath"
    Public Const STR_REFRESH As String = "AGGR_REFRESH"
    Public Const STR_APPLY As String = "AGGR_APPLY"
    Public Const STR_SPLIT1 As String = "AGGR_SPLIT1"
End Module
