Namespace Global.QuataRo.Dialogs.vDialog

    Public Enum VDialogResult
        None
        Close
    End Enum

    Public Enum VDialogIcon
        None
        [Error]
    End Enum

    Public Class VDialogButton
        Public ReadOnly Result As VDialogResult

        Public Sub New(ByVal result As VDialogResult)
            Me.Result = result
        End Sub
    End Class

    ''' <summary>
    ''' A message box with a details area: ExpandedInformation is shown below the content once the
    ''' collapsed-control link is clicked.
    ''' </summary>
    Public Class VDialog
        Public Property Content As String
        Public Property WindowTitle As String
        Public Property ExpandedInformation As String
        Public Property ExpandFooterArea As Boolean
        Public Property ExpandedControlText As String
        Public Property CollapsedControlText As String
        Public Property MainIcon As VDialogIcon
        Public Property Buttons As VDialogButton()

        Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function

        Public Function Show() As VDialogResult
            Dim result As VDialogResult = VDialogResult.None
            Using dlg As New Form With {.Text = WindowTitle, .ClientSize = New Size(460, 150), .StartPosition = FormStartPosition.CenterParent, .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
                Dim picIcon As New PictureBox With {.Image = If(MainIcon = VDialogIcon.Error, SystemIcons.Error.ToBitmap(), Nothing), .Location = New Point(10, 10), .Size = New Size(32, 32)}
                Dim lblContent As New Label With {.Text = Me.Content, .Location = New Point(52, 10), .Size = New Size(398, 60)}
                Dim toggle As New LinkLabel With {.Text = CollapsedControlText, .Location = New Point(52, 75), .AutoSize = True}
                Dim details As New TextBox With {.Text = ExpandedInformation, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Location = New Point(10, 150), .Size = New Size(440, 150), .Visible = False}
                Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
                For Each b As VDialogButton In If(Buttons, New VDialogButton() {})
                    Dim button As New Button With {.Text = b.Result.ToString()}
                    Dim value As VDialogResult = b.Result
                    AddHandler button.Click, Sub(sender, e)
                                                 result = value
                                                 dlg.Close()
                                             End Sub
                    bar.Controls.Add(button)
                Next
                AddHandler toggle.LinkClicked, Sub(sender, e)
                                                   details.Visible = Not details.Visible
                                                   toggle.Text = If(details.Visible, ExpandedControlText, CollapsedControlText)
                                                   dlg.ClientSize = New Size(460, If(details.Visible, 346, 150))
                                               End Sub
                toggle.Visible = Not String.IsNullOrEmpty(ExpandedInformation)
                dlg.Controls.AddRange(New Control() {picIcon, lblContent, toggle, details, bar})
                dlg.ShowDialog()
            End Using
            Return result
        End Function
    End Class

End Namespace
