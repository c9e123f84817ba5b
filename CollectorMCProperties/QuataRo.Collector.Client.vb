''' <summary>
''' Holds fifteen shared strings, each fetched from ResourceStrings.GetString by a numeric key
''' during the class's shared initialization. All fifteen lookups therefore happen together when the
''' class is first initialized, and the results are reused for the life of the application domain.
''' </summary>
Friend NotInheritable Class StringConstants
    Public Shared Text01 As String = ResourceStrings.GetString(1691005750)
    Public Shared Text02 As String = ResourceStrings.GetString(1691005754)
    Public Shared Text03 As String = ResourceStrings.GetString(1690999587)
    Public Shared Text04 As String = ResourceStrings.GetString(1691006031)
    Public Shared Text05 As String = ResourceStrings.GetString(1691006041)
    Public Shared Text06 As String = ResourceStrings.GetString(1691005711)
    Public Shared Text07 As String = ResourceStrings.GetString(1691005713)
    Public Shared Text08 As String = ResourceStrings.GetString(1691005923)
    Public Shared Text09 As String = ResourceStrings.GetString(1691005943)
    Public Shared Text10 As String = ResourceStrings.GetString(1691005892)
    Public Shared Text11 As String = ResourceStrings.GetString(1691005910)
    Public Shared Text12 As String = ResourceStrings.GetString(1691005912)
    Public Shared Text13 As String = ResourceStrings.GetString(1691005866)
    Public Shared Text14 As String = ResourceStrings.GetString(1691005883)
    Public Shared Text15 As String = ResourceStrings.GetString(1691008119)
End Class
