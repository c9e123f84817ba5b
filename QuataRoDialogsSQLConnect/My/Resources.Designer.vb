Namespace My.Resources

    ''' <summary>
    ''' The project's own resources (My/Resources.resx).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QuataRo.Dialogs.SQLConnect.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property search_threeballs2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("search_threeballs2"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
