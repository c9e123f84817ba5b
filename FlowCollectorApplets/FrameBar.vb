Namespace Global.QuataRo.Shared.Components.UI

    ''' <summary>A section header: its text over a line across the width.</summary>
    Public Class FrameBar
        Inherits Control

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)
            Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, Text, Font, New Point(0, 2), ForeColor)
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, Height - 2, Width, Height - 2)
        End Sub

    End Class

End Namespace
