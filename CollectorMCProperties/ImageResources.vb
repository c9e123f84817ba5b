''' <summary>
''' The console's toolbar images: one per toolbar key the applets add as a button, plus the search
''' and down arrows of the main toolbar.
''' </summary>
Friend NotInheritable Class ImageResources

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If resourceMan Is Nothing Then
            resourceMan = New Global.System.Resources.ResourceManager("CollectorMC.Properties.ImageResources", GetType(ImageResources).Assembly)
        End If
        Return resourceMan
    End Function

    Friend Shared Function GetSearchImage() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject("search"), System.Drawing.Bitmap)
    End Function

    Friend Shared Function GetDownImage() As System.Drawing.Bitmap
        Return CType(GetResourceManager().GetObject("down"), System.Drawing.Bitmap)
    End Function

End Class
