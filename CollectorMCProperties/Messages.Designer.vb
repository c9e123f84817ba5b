Option Strict On
Option Explicit On


'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Module Messages

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(ResourceStrings.GetString(1691000067), GetType(Messages).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    '''<summary>
    '''  Returns the culture used for all resource lookups using this class.
    '''</summary>
    Friend Function GetCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    Friend Sub SetCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    Friend Function GetMessage01() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000290), resourceCulture)
    End Function

    Friend Function GetMessage02() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000308), resourceCulture)
    End Function

    Friend Function GetMessage03() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000315), resourceCulture)
    End Function

    Friend Function GetMessage04() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000272), resourceCulture)
    End Function

    Friend Function GetMessage05() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000232), resourceCulture)
    End Function

    Friend Function GetMessage06() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000207), resourceCulture)
    End Function

    Friend Function GetMessage07() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000221), resourceCulture)
    End Function

    Friend Function GetMessage08() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000427), resourceCulture)
    End Function

    Friend Function GetMessage09() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000444), resourceCulture)
    End Function

    Friend Function GetMessage10() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000395), resourceCulture)
    End Function

    Friend Function GetMessage11() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000415), resourceCulture)
    End Function

    Friend Function GetMessage12() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000354), resourceCulture)
    End Function

    Friend Function GetMessage13() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000373), resourceCulture)
    End Function

    Friend Function GetMessage14() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000325), resourceCulture)
    End Function

    Friend Function GetMessage15() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000340), resourceCulture)
    End Function

    Friend Function GetMessage16() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000550), resourceCulture)
    End Function

    Friend Function GetMessage17() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000557), resourceCulture)
    End Function

    Friend Function GetMessage18() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000572), resourceCulture)
    End Function

    Friend Function GetMessage19() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000520), resourceCulture)
    End Function

    Friend Function GetMessage20() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000538), resourceCulture)
    End Function

    Friend Function GetMessage21() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000495), resourceCulture)
    End Function

    Friend Function GetMessage22() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000511), resourceCulture)
    End Function

    Friend Function GetMessage23() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000463), resourceCulture)
    End Function

    Friend Function GetMessage24() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000478), resourceCulture)
    End Function

    Friend Function GetMessage25() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000685), resourceCulture)
    End Function

    Friend Function GetMessage26() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000689), resourceCulture)
    End Function

    Friend Function GetMessage27() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000655), resourceCulture)
    End Function

    Friend Function GetMessage28() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000669), resourceCulture)
    End Function

    Friend Function GetMessage29() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000623), resourceCulture)
    End Function

    Friend Function GetMessage30() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000636), resourceCulture)
    End Function

    Friend Function GetMessage31() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000588), resourceCulture)
    End Function

    Friend Function GetMessage32() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000602), resourceCulture)
    End Function

    Friend Function GetMessage33() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000801), resourceCulture)
    End Function

    Friend Function GetMessage34() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000772), resourceCulture)
    End Function

    Friend Function GetMessage35() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000787), resourceCulture)
    End Function

    Friend Function GetMessage36() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000736), resourceCulture)
    End Function

    Friend Function GetMessage37() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000759), resourceCulture)
    End Function

    Friend Function GetMessage38() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000710), resourceCulture)
    End Function

    Friend Function GetMessage39() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000717), resourceCulture)
    End Function

    Friend Function GetMessage40() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691000730), resourceCulture)
    End Function

    Friend Function GetMessage41() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1690998881), resourceCulture)
    End Function

End Module
