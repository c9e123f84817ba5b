Imports System.Net
Imports IPCollector

''' <summary>
''' Edits one flow source (exporter): its address, description and whether it is active. The
''' source is handed over through txtAddress.DataSource and written back only on OK.
''' </summary>
Public Class frmExporterEdit
    Inherits Form

    ''' <summary>The address box; it carries the source being edited.</summary>
    Public Class SourceAddressBox
        Inherits TextBox
        Private _source As FlowSource

        Public Property DataSource As FlowSource
            Get
                Return _source
            End Get
            Set(ByVal value As FlowSource)
                _source = value
                Text = value.Address
                Dim form = TryCast(FindForm(), frmExporterEdit)
                If form IsNot Nothing Then form.ShowSource(value)
            End Set
        End Property
    End Class

    Public WithEvents txtAddress As New SourceAddressBox
    Friend txtDescription As New TextBox
    Friend chkActive As New CheckBox With {.Text = "Active", .AutoSize = True}
    Friend WithEvents cmdOK As New Button With {.Text = "OK"}
    Friend cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
    Private ReadOnly _errors As New ErrorProvider

    Public Sub New()
        Text = "Flow source"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 150)
        Controls.Add(New Label With {.Text = "Address", .Location = New Point(12, 15), .AutoSize = True})
        txtAddress.SetBounds(100, 12, 240, 20)
        Controls.Add(New Label With {.Text = "Description", .Location = New Point(12, 45), .AutoSize = True})
        txtDescription.SetBounds(100, 42, 240, 20)
        chkActive.Location = New Point(100, 72)
        cmdOK.SetBounds(184, 110, 75, 25)
        cmdCancel.SetBounds(265, 110, 75, 25)
        Controls.AddRange(New Control() {txtAddress, txtDescription, chkActive, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Friend Sub ShowSource(ByVal source As FlowSource)
        txtDescription.Text = source.Description
        chkActive.Checked = source.IsActive
    End Sub

    ''' <summary>An address that isn't an IP address is refused.</summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim ip As IPAddress = Nothing
        If Not IPAddress.TryParse(txtAddress.Text.Trim(), ip) Then
            _errors.SetError(txtAddress, "Not an IP address.")
            Return
        End If
        With txtAddress.DataSource
            .Address = ip.ToString()
            .Description = txtDescription.Text
            .IsActive = chkActive.Checked
        End With
        DialogResult = DialogResult.OK
    End Sub

End Class
