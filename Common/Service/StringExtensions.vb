Imports System.Runtime.CompilerServices

Namespace QuataRo.Shared.Components

  Public Module StringExtensions

    <Extension()>
    Public Function IsNullOrWhitespace(ByVal value As String) As Boolean
      Return value Is Nothing OrElse value.Trim().Length = 0
    End Function

  End Module

End Namespace
