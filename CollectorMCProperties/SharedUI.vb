Namespace Global.QuataRo.Shared.Components.UI

    ''' <summary>The console's toolbar look: the system style without the border line.</summary>
    Public Class ToolbarRenderer
        Inherits ToolStripSystemRenderer

        Protected Overrides Sub OnRenderToolStripBorder(ByVal e As ToolStripRenderEventArgs)
        End Sub
    End Class

    ''' <summary>Shows a grey hint over an empty text box that does not have the focus.</summary>
    Public Class CueProvider

        Public Sub SetCueText(ByVal box As TextBox, ByVal text As String)
            Dim cue As New Label With {.Text = text, .ForeColor = SystemColors.GrayText, .BackColor = box.BackColor, .Dock = DockStyle.Fill, .Cursor = Cursors.IBeam}
            Dim update As EventHandler = Sub(sender, e) cue.Visible = box.TextLength = 0 AndAlso Not box.Focused
            box.Controls.Add(cue)
            AddHandler box.TextChanged, update
            AddHandler box.GotFocus, update
            AddHandler box.LostFocus, update
            AddHandler cue.Click, Sub(sender, e) box.Focus()
            update(box, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A button whose image sits on the left at the chosen height, beside its text.</summary>
    Public Class CommandLink
        Inherits Button

        Public Enum VerticalAlign
            Top
            Middle
            Bottom
        End Enum

        Private _imageVerticalAlign As VerticalAlign = VerticalAlign.Middle

        Public Property ImageVerticalAlign As VerticalAlign
            Get
                Return _imageVerticalAlign
            End Get
            Set(ByVal value As VerticalAlign)
                _imageVerticalAlign = value
                ImageAlign = If(value = VerticalAlign.Top, ContentAlignment.TopLeft, If(value = VerticalAlign.Bottom, ContentAlignment.BottomLeft, ContentAlignment.MiddleLeft))
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The options dialog. The console has no options of its own yet, so it holds only the OK and
    ''' Cancel buttons; the page name picks the caption.
    ''' </summary>
    Public Class OptionsDialog
        Inherits Form

        Public Sub New(ByVal pageName As String)
            Text = If(pageName = String.Empty, "Options", pageName)
            FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(360, 240)
            Dim ok As New Button With {.Text = "OK", .DialogResult = Windows.Forms.DialogResult.OK, .Location = New Point(192, 205), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = Windows.Forms.DialogResult.Cancel, .Location = New Point(275, 205), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
            Controls.AddRange(New Control() {ok, cancel})
            AcceptButton = ok
            CancelButton = cancel
        End Sub
    End Class

End Namespace

Namespace Global.QuataRo.Shared.Components.Helpers

    Public NotInheritable Class Validators

        Public Shared Function IsEmail(ByVal text As String) As Boolean
            Return text IsNot Nothing AndAlso System.Text.RegularExpressions.Regex.IsMatch(text, "^[^@\s]+@[^@\s]+\.[^@\s]+$")
        End Function
    End Class

End Namespace
