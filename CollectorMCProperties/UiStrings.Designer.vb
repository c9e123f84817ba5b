Option Strict On
Option Explicit On

'''<summary>
'''  A strongly-typed resource class, for looking up localized strings.
'''</summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")>  _
Friend NotInheritable Class UiStrings

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(ResourceStrings.GetString(1690993946), GetType(UiStrings).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    Friend Shared Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    Friend Shared Sub SetResourceCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    Friend Shared Function GetResourceString01() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994160), resourceCulture)
    End Function

    Friend Shared Function GetResourceString02() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994123), resourceCulture)
    End Function

    Friend Shared Function GetResourceString03() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994089), resourceCulture)
    End Function

    Friend Shared Function GetResourceString04() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994106), resourceCulture)
    End Function

    Friend Shared Function GetResourceString05() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994070), resourceCulture)
    End Function

    Friend Shared Function GetResourceString06() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994285), resourceCulture)
    End Function

    Friend Shared Function GetResourceString07() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994245), resourceCulture)
    End Function

    Friend Shared Function GetResourceString08() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994218), resourceCulture)
    End Function

    Friend Shared Function GetResourceString09() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994188), resourceCulture)
    End Function

    Friend Shared Function GetResourceString10() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994403), resourceCulture)
    End Function

    Friend Shared Function GetResourceString11() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994417), resourceCulture)
    End Function

    Friend Shared Function GetResourceString12() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994338), resourceCulture)
    End Function

    Friend Shared Function GetResourceString13() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994319), resourceCulture)
    End Function

    Friend Shared Function GetResourceString14() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994533), resourceCulture)
    End Function

    Friend Shared Function GetResourceString15() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994553), resourceCulture)
    End Function

    Friend Shared Function GetResourceString16() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994471), resourceCulture)
    End Function

    Friend Shared Function GetResourceString17() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994489), resourceCulture)
    End Function

    Friend Shared Function GetResourceString18() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994457), resourceCulture)
    End Function

    Friend Shared Function GetResourceString19() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994672), resourceCulture)
    End Function

    Friend Shared Function GetResourceString20() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994631), resourceCulture)
    End Function

    Friend Shared Function GetResourceString21() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994641), resourceCulture)
    End Function

    Friend Shared Function GetResourceString22() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994604), resourceCulture)
    End Function

    Friend Shared Function GetResourceString23() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994609), resourceCulture)
    End Function

    Friend Shared Function GetResourceString24() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690994576), resourceCulture)
    End Function

    Friend Shared Function GetResourceString25() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690992744), resourceCulture)
    End Function

    Friend Shared Function GetResourceString26() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690992711), resourceCulture)
    End Function

    Friend Shared Function GetResourceString27() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690992712), resourceCulture)
    End Function

    Friend Shared Function GetResourceString28() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690992673), resourceCulture)
    End Function

    Friend Shared Function GetResourceString29() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690992700), resourceCulture)
    End Function

    Friend Shared Function GetResourceString30() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690992668), resourceCulture)
    End Function
End Class
