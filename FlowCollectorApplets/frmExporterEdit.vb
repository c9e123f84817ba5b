Imports System.Net
Imports IPCollector

''' <summary>
''' Edits one flow source (exporter): its address, description and whether it is active. The
''' source is handed over through txtAddress.DataSource and written back only on OK.
''' </summary>
Public Class frmExporterEdit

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
