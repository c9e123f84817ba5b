'''<summary>
'''  Classe di risorse fortemente tipizzata per la ricerca di stringhe localizzate e così via.
'''</summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")>
Friend NotInheritable Class LocalizedText

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Restituisce l'istanza di ResourceManager nella cache utilizzata da questa classe.
    '''</summary>
    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("FlowCollector.Resources", GetType(LocalizedText).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    '''<summary>
    '''  Esegue l'override della proprietà CurrentUICulture del thread corrente per tutte le
    '''  ricerche di risorse eseguite utilizzando questa classe di risorse fortemente tipizzata.
    '''</summary>
    Friend Shared Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    Friend Shared Sub SetResourceCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    Friend Shared Function GetBinFileNameFormat() As String
        Return GetResourceManager().GetString("FORMAT_ERROR_OPERATIONAL", resourceCulture)
    End Function

    Friend Shared Function GetZipEntryName() As String
        Return GetResourceManager().GetString("FORMAT_MISSING_TEMPLATE_FIELDS", resourceCulture)
    End Function

    Friend Shared Function GetGZipFileNameFormat() As String
        Return GetResourceManager().GetString("FORMAT_MISSING_TEMPLATES", resourceCulture)
    End Function

    Friend Shared Function GetDataFolderName() As String
        Return GetResourceManager().GetString("FORMAT_MISSING_TEMPLATES_FIELDS", resourceCulture)
    End Function

    Friend Shared Function GetConsoleSwitch() As String
        Return GetResourceManager().GetString("LOCAL_INTERFACES", resourceCulture)
    End Function

    Friend Shared Function GetDefaultServiceID() As String
        Return GetResourceManager().GetString("STORE_ENABLED", resourceCulture)
    End Function

    Friend Shared Function GetReplaySwitch() As String
        Return GetResourceManager().GetString("TEMPLATE_FIELD_EXISTS", resourceCulture)
    End Function

    Friend Shared Function GetMessageEight() As String
        Return GetResourceManager().GetString("TEMPLATE_WRITER_SAVED", resourceCulture)
    End Function

    Friend Shared Function GetZipFileNameFormat() As String
        Return GetResourceManager().GetString("MESSAGE_NINE", resourceCulture)
    End Function

    Friend Shared Function GetMessageTen() As String
        Return GetResourceManager().GetString("MESSAGE_TEN", resourceCulture)
    End Function
End Class
