Imports System.Globalization

''' <summary>
''' The accessor of the program's hidden strings. Nothing is decoded: each id stands for itself.
''' </summary>
Public Module StringTable

    Public Function GetString(ByVal id As Integer) As String
        Return id.ToString(CultureInfo.InvariantCulture)
    End Function

    Public Function fx(ByVal id As Integer) As String
        Return GetString(id)
    End Function

End Module

''' <summary>The hidden-string accessor under the name the applets use.</summary>
Public NotInheritable Class ResourceStrings

    Public Shared Function LoadString(ByVal id As Integer) As String
        Return StringTable.GetString(id)
    End Function

    Public Shared Function GetString(ByVal id As Integer) As String
        Return StringTable.GetString(id)
    End Function

End Class

''' <summary>The hidden-string accessor under the name the dialogs use.</summary>
Public NotInheritable Class StringResources

    Public Shared Function GetString(ByVal id As Integer) As String
        Return StringTable.GetString(id)
    End Function

End Class
