Namespace Global.QuataRo.Shared.Components.WizardBuilder

    Public Enum enumOverrideBoolean
        [Default]
        Show
        Hide
    End Enum

    Public Enum WizardPageStyle
        [Default]
        Finish
    End Enum

    ''' <summary>
    ''' One page of a Wizard. NextPage and PreviousPage, when set, replace the neighbour in Pages.
    ''' </summary>
    Public Class WizardPage
        Inherits Panel

        Public Property BackVisible As enumOverrideBoolean
        Public Property NextVisible As enumOverrideBoolean
        Public Property CancelVisible As enumOverrideBoolean
        Public Property NextPage As WizardPage
        Public Property PreviousPage As WizardPage
        Public Property Style As WizardPageStyle
    End Class

    ''' <summary>
    ''' Shows one page of Pages at a time above a Back / Next / Cancel bar. Every switch, also one
    ''' asked for through ActivatePage, raises BeforeSwitchPages (which can cancel it) and then
    ''' AfterSwitchPages.
    ''' </summary>
    Public Class Wizard
        Inherits ContainerControl

        Public Class BeforeSwitchPagesEventArgs
            Inherits EventArgs
            Public Property OldPage As WizardPage
            Public Property NewPage As WizardPage
            Public Property OldIndex As Integer
            Public Property NewIndex As Integer
            Public Property Cancel As Boolean
        End Class

        Public Class AfterSwitchPagesEventArgs
            Inherits EventArgs
            Public Property NewPage As WizardPage
        End Class

        Public Event BeforeSwitchPages As EventHandler(Of BeforeSwitchPagesEventArgs)
        Public Event AfterSwitchPages As EventHandler(Of AfterSwitchPagesEventArgs)

        Private ReadOnly _pages As New List(Of WizardPage)
        Private ReadOnly _header As New PictureBox With {.Dock = DockStyle.Top, .Height = 48, .SizeMode = PictureBoxSizeMode.StretchImage}
        Private ReadOnly _buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        Private ReadOnly _cancel As New Button With {.Text = "Cancel"}
        Private ReadOnly _next As New Button With {.Text = "Next >"}
        Private ReadOnly _back As New Button With {.Text = "< Back"}
        Private _selected As WizardPage

        Public Sub New()
            _buttons.Controls.AddRange(New Control() {_cancel, _next, _back})
            Controls.Add(_header)
            Controls.Add(_buttons)
            AddHandler _back.Click, Sub() SwitchTo(If(_selected.PreviousPage, PageAt(_pages.IndexOf(_selected) - 1)))
            AddHandler _next.Click, Sub() SwitchTo(If(_selected.NextPage, PageAt(_pages.IndexOf(_selected) + 1)))
            AddHandler _cancel.Click, AddressOf Cancel_Click
        End Sub

        Public ReadOnly Property Pages As List(Of WizardPage)
            Get
                Return _pages
            End Get
        End Property

        Public ReadOnly Property SelectedPage As WizardPage
            Get
                Return _selected
            End Get
        End Property

        Public Property NextEnabled As Boolean
            Get
                Return _next.Enabled
            End Get
            Set(ByVal value As Boolean)
                _next.Enabled = value
            End Set
        End Property

        Public Property HeaderImage As Image
            Get
                Return _header.Image
            End Get
            Set(ByVal value As Image)
                _header.Image = value
            End Set
        End Property

        ''' <summary>Shown in the header instead of HeaderImage while the first page is shown.</summary>
        Public Property WelcomeImage As Image

        Public Sub ActivatePage(ByVal page As WizardPage)
            SwitchTo(page)
        End Sub

        Private Function PageAt(ByVal index As Integer) As WizardPage
            If index < 0 OrElse index >= _pages.Count Then Return Nothing
            Return _pages(index)
        End Function

        Private Sub SwitchTo(ByVal page As WizardPage)
            If page Is Nothing Then Return
            Dim before As New BeforeSwitchPagesEventArgs With {.OldPage = _selected, .NewPage = page, .OldIndex = _pages.IndexOf(_selected), .NewIndex = _pages.IndexOf(page)}
            RaiseEvent BeforeSwitchPages(Me, before)
            If before.Cancel Then Return
            _selected = page
            For Each p As WizardPage In _pages
                p.Visible = p Is page
            Next
            page.Dock = DockStyle.Fill
            page.BringToFront()
            _header.Image = If(_pages.IndexOf(page) = 0 AndAlso WelcomeImage IsNot Nothing, WelcomeImage, HeaderImage)
            _back.Visible = Shown(page.BackVisible, _pages.IndexOf(page) > 0)
            _next.Visible = Shown(page.NextVisible, page.Style <> WizardPageStyle.Finish)
            _next.Enabled = True
            _cancel.Visible = Shown(page.CancelVisible, True)
            _cancel.Text = If(page.Style = WizardPageStyle.Finish, "Finish", "Cancel")
            RaiseEvent AfterSwitchPages(Me, New AfterSwitchPagesEventArgs With {.NewPage = page})
        End Sub

        Private Shared Function Shown(ByVal value As enumOverrideBoolean, ByVal byDefault As Boolean) As Boolean
            Return value = enumOverrideBoolean.Show OrElse (value = enumOverrideBoolean.Default AndAlso byDefault)
        End Function

        Private Sub Cancel_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim owner As Form = FindForm()
            If owner IsNot Nothing Then
                owner.DialogResult = If(_selected IsNot Nothing AndAlso _selected.Style = WizardPageStyle.Finish, DialogResult.OK, DialogResult.Cancel)
                owner.Close()
            End If
        End Sub

    End Class

End Namespace
