Public NotInheritable Class PathHelpers

  ''' <summary>
  ''' Creates the folder when missing; False when it can't be made.
  ''' </summary>
  Public Shared Function EnsurePathExists(ByVal path As String) As Boolean
    Try
      If String.IsNullOrEmpty(path) Then Return False
      IO.Directory.CreateDirectory(path)
      Return True
    Catch
      Return False
    End Try
  End Function

End Class
