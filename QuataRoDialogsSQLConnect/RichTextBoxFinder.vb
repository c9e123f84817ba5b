' Runs a modeless find dialog over one RichTextBox. Show creates the frmFind when none exists or
' the old one was disposed, wires its Find and Close buttons here, resets the options and shows it
' owned by the caller's form. Find turns the dialog options into RichTextBoxFinds flags and a
' start offset, searches, and selects the match. HideFindForm closes the dialog and raises
' FindClosed, and Dispose closes and releases it.
Imports System.Windows.Forms

Public Class RichTextBoxFinder
    Implements IDisposable


    Private frm As frmFind
    Private rtf As RichTextBox
    Public DefaultDirection As SearchDirectionHint = SearchDirectionHint.Down
    Public Event FindClosed()
    ''' <summary>
    ''' Stays True until a search succeeds after the dialog was shown. Find then enables and checks
    ''' the last-found option.
    ''' </summary>
    Public FirstSearch As Boolean = True

    Public Sub New(ByVal rtfObject As RichTextBox)
        Me.rtf = rtfObject
    End Sub

    Public Sub Show(ByVal parentForm As Form)
        ' Handlers are attached only to a newly created form, so repeated Show calls on a live
        ' form add no duplicate Click handlers.
        If frm Is Nothing OrElse frm.IsDisposed Then
            'Load new find form
            frm = New frmFind
            AddHandler frm.cmdFind.Click, AddressOf Find
            AddHandler frm.cmdClose.Click, AddressOf HideFindForm
        End If
        With frm
            ' Setup initial value sof checkboxes and directions buttons
            .cmdStop.Visible = False
            .optUp.Checked = Me.DefaultDirection = SearchDirectionHint.Up
            .optDown.Checked = Me.DefaultDirection = SearchDirectionHint.Down
            .optStartLastFound.Enabled = False
            ' Reset on every Show, so the last-found option stays disabled until a new match is
            ' found.
            Me.FirstSearch = True
            .optStartCurrent.Checked = True

            .Show(parentForm)
        End With

    End Sub

    ''' <summary>
    ''' frm is cleared after disposal, so a second Dispose call does nothing.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        If Not frm Is Nothing Then
            frm.Close()
            frm.Dispose()
            frm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Downward searches start after the current selection so the same match is not found again;
    ''' upward searches end at the selection start. For example, with selection start 10 and length
    ''' 4, down searches from 14 and up searches the range 0 to 10.
    ''' </summary>
    Private Sub Find(ByVal sender As Object, ByVal e As EventArgs)

        Dim intFlags As RichTextBoxFinds = RichTextBoxFinds.None
        Dim intStart As Integer = 0
        Dim intLoc As Integer

        With frm
            'intFlags and other options
            If .chkMatchCase.Checked = True Then intFlags = intFlags Or RichTextBoxFinds.MatchCase
            If .chkWholeWord.Checked = True Then intFlags = intFlags Or RichTextBoxFinds.WholeWord
            If .optUp.Checked = True Then intFlags = intFlags Or RichTextBoxFinds.Reverse

            'Setup intStart location
            If .optStartTop.Checked = True Then
                If .optDown.Checked = True Then
                    intStart = 0
                Else
                    intStart = rtf.TextLength
                End If
            ElseIf .optStartCurrent.Checked = True Then
                If .optDown.Checked = True Then
                    intStart = rtf.SelectionStart + rtf.SelectionLength
                Else
                    intStart = rtf.SelectionStart
                End If
            ElseIf .optStartLastFound.Checked = True Then
                If .optDown.Checked = True Then
                    intStart = rtf.SelectionStart + rtf.SelectionLength
                Else
                    intStart = rtf.SelectionStart
                End If
            End If

            'Find the string
            intLoc = 0
            ' A reverse search needs the overload with an end bound, searching from 0 up to
            ' intStart.
            If (intFlags And RichTextBoxFinds.Reverse) <> 0 Then
                intLoc = rtf.Find(.txtFindText.Text, 0, intStart, intFlags)
            Else
                intLoc = rtf.Find(.txtFindText.Text, intStart, intFlags)
            End If
            ' RichTextBox.Find returns -1 when there is no match.
            If intLoc < 0 Then
                MsgBox(Localize.TextNotFound, MsgBoxStyle.Exclamation)
            Else
                ' Mono's Find does not select the match, so it is selected here.
                rtf.Select(intLoc, .txtFindText.Text.Length)
                If Me.FirstSearch Then  'it worked, enable the optStartLastFound
                    Me.FirstSearch = False
                    frm.optStartLastFound.Enabled = True
                    frm.optStartLastFound.Checked = True
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Closing a form that was opened with Show disposes it, so the next Show builds a fresh form.
    ''' </summary>
    Private Sub HideFindForm(ByVal sender As Object, ByVal e As EventArgs)
        frm.Close()
        'also tell form that opened us
        RaiseEvent FindClosed()

    End Sub
End Class
