Imports System.IO

''' <summary>
''' Folders the applets share with the collector service: its data folder (configuration and
''' logs, CommonApplicationData\DataFolderName as the service builds it) and the user's local
''' folder for list layouts.
''' </summary>
Public NotInheritable Class CollectorCommonPath

    ''' <summary>The service's data folder name (its LocalizedText folder value).</summary>
    Friend Const DataFolderName As String = "FlowCollector"

    Public Shared Function GetQuataRoCommonFolder() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), DataFolderName)
    End Function

    ''' <summary>Where the services write their logs: the service's data folder.</summary>
    Public Shared Function GetCollectorCommonFolder() As String
        Return GetQuataRoCommonFolder()
    End Function

    Public Shared Function GetCollectorLocalFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), DataFolderName)).FullName
    End Function

End Class
