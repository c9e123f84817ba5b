<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class Messages

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(StringTable.fx(1658659208), GetType(Messages).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    Friend Shared Function GetCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    Friend Shared Sub SetCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    Friend Shared Function LocalizedMessage01() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660461), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage02() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660421), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage03() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660410), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage04() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660352), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage05() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660607), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage06() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660560), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage07() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660559), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage08() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660513), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage09() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660496), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage10() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660486), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage11() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660723), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage12() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660712), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage13() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660697), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage14() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660670), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage15() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660649), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage16() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660611), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage17() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660838), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage18() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660828), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage19() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660814), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage20() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660794), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage21() As String
        Return GetResourceManager().GetString(StringTable.fx(1658660759), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage22() As String
        Return GetResourceManager().GetString(StringTable.fx(1658659958), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage23() As String
        Return GetResourceManager().GetString(StringTable.fx(1658659939), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage24() As String
        Return GetResourceManager().GetString(StringTable.fx(1658659929), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage25() As String
        Return GetResourceManager().GetString(StringTable.fx(1658659898), resourceCulture)
    End Function

    Friend Shared Function LocalizedMessage26() As String
        Return GetResourceManager().GetString(StringTable.fx(1658659859), resourceCulture)
    End Function
End Class
