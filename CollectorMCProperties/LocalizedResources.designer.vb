Option Strict On
Option Explicit On


<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend NotInheritable Class LocalizedResources

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    '<summary>
    '  Retourne l'instance ResourceManager mise en cache utilisée par cette classe.
    '</summary>
    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(ResourceStrings.GetString(1690999991), GetType(LocalizedResources).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    '<summary>
    '  Retourne la culture utilisée pour les recherches de ressources.
    '</summary>
    Friend Shared Function GetCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    '<summary>
    '  Remplace la propriété CurrentUICulture du thread actuel pour toutes
    '  les recherches de ressources à l'aide de cette classe de ressource fortement typée.
    '</summary>
    Friend Shared Sub SetCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    '<summary>
    '  Recherche une chaîne localisée.
    '</summary>
    Friend Shared Function GetText() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690999966), resourceCulture)
    End Function

    '<summary>
    '  Recherche une ressource localisée de type System.Drawing.Bitmap.
    '</summary>
    Friend Shared Function GetIconImage() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(1691000162), resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '<summary>
    '  Recherche une ressource localisée de type System.Drawing.Bitmap.
    '</summary>
    Friend Shared Function GetLogoImage() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(1691000178), resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '<summary>
    '  Recherche une ressource localisée de type System.Drawing.Bitmap.
    '</summary>
    Friend Shared Function GetBannerImage() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(1691000129), resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '<summary>
    '  Recherche une ressource localisée de type System.Drawing.Bitmap.
    '</summary>
    Friend Shared Function GetWarningImage() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(1691000156), resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '<summary>
    '  Recherche une ressource localisée de type System.Drawing.Bitmap.
    '</summary>
    Friend Shared Function GetErrorImage() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(1691000106), resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '<summary>
    '  Recherche une ressource localisée de type System.Drawing.Bitmap.
    '</summary>
    Friend Shared Function GetInfoImage() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(1691000124), resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

End Class
