Namespace Global

    ''' <summary>Images of the applets: blank placeholders.</summary>
    Friend NotInheritable Class ImageResources
        Friend Shared ReadOnly Property CopyIcon As Image = New Bitmap(16, 16)
        Friend Shared ReadOnly Property FindIcon As Image = New Bitmap(16, 16)
        Friend Shared ReadOnly Property SaveIcon As Image = New Bitmap(16, 16)
        Friend Shared ReadOnly Property RefreshIcon As Image = New Bitmap(16, 16)
        Friend Shared ReadOnly Property alert As Image = New Bitmap(16, 16)
        Friend Shared ReadOnly Property emotion_sad As Image = New Bitmap(16, 16)
    End Class

End Namespace
