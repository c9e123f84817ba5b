Option Strict On
Option Explicit On


'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")> _
Friend Module Resources2

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(ResourceStrings.GetString(1691003312), GetType(Resources2).Assembly)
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

    Friend Function GetText01() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003498), resourceCulture)
    End Function

    Friend Function GetText02() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003505), resourceCulture)
    End Function

    Friend Function GetText03() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003480), resourceCulture)
    End Function

    Friend Function GetText04() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003451), resourceCulture)
    End Function

    Friend Function GetText05() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003423), resourceCulture)
    End Function

    Friend Function GetText06() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003646), resourceCulture)
    End Function

    Friend Function GetText07() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003601), resourceCulture)
    End Function

    Friend Function GetText08() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003570), resourceCulture)
    End Function

    Friend Function GetText09() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003523), resourceCulture)
    End Function

    Friend Function GetText10() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003536), resourceCulture)
    End Function

    Friend Function GetText11() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003770), resourceCulture)
    End Function

    Friend Function GetText12() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003727), resourceCulture)
    End Function

    Friend Function GetText13() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003743), resourceCulture)
    End Function

    Friend Function GetText14() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003650), resourceCulture)
    End Function

    Friend Function GetImage01() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(1691003671), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

    Friend Function GetText15() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003674), resourceCulture)
    End Function

    Friend Function GetText16() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003884), resourceCulture)
    End Function

    Friend Function GetImage02() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(1691003900), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

    Friend Function GetText17() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003840), resourceCulture)
    End Function

    Friend Function GetText18() As String
        Return GetResourceManager().GetString(ResourceStrings.GetString(1691003859), resourceCulture)
    End Function

    Friend Function GetImage03() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(ResourceStrings.GetString(1691003811), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

End Module
