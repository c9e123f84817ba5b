' Adds two members with empty bodies to the partial frmFind class.
Imports System.Windows.Forms

Partial Public Class frmFind

    Public Sub ShowDialogTextBox(ByVal textbox As TextBox)

    End Sub

    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click

    End Sub
End Class
