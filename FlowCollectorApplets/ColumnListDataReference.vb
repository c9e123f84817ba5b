''' <summary>Display texts for the stored values of one list column.</summary>
Friend Class ColumnListDataReference

    Private ReadOnly _texts As IDictionary(Of String, String)

    Public Sub New(ByVal texts As IDictionary(Of String, String))
        _texts = texts
    End Sub

    ''' <summary>The text for the value, or the value itself when it has none.</summary>
    Public Function Lookup(ByVal value As String) As String
        Dim text As String = Nothing
        Return If(_texts.TryGetValue(value, text), text, value)
    End Function

End Class
