Namespace QuataRo.Shared.Components

    Public NotInheritable Class NetworkConverter

        ''' <summary>
        ''' The bytes as hex digits, e.g. {&amp;H0A, &amp;HFF} gives "0AFF". Nothing gives Nothing.
        ''' </summary>
        Public Shared Function GetHexString(bytes As Byte()) As String
            If bytes Is Nothing Then
                Return Nothing
            End If
            Return BitConverter.ToString(bytes).Replace("-", String.Empty)
        End Function

    End Class

End Namespace
