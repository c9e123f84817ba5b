' Lists a ReportViewer's local report parameters in a grid and writes edited values back into that
' report. SetReportViewer and SetParameterValues must both be called before the load handler runs,
' because loading reads the report's parameters and fills the value column from the stored list.
' The validate handler rebuilds parameters from the grid rows and passes them to SetParameters.
Imports Microsoft.Reporting.WinForms

Friend NotInheritable Class ReportParametersForm

    Private _aceReportViewer As ReportViewer

    Private _aceParameters As List(Of ReportParameter)
    Friend Function GetParameterValues() As List(Of ReportParameter)
        Return Me._aceParameters
    End Function
    Friend Sub SetParameterValues(ByVal aceValue As List(Of ReportParameter))
        _aceParameters = aceValue
    End Sub

    Public Sub SetReportViewer(ByVal aceReportViewer As ReportViewer)
        Me._aceReportViewer = aceReportViewer
    End Sub

    Private Sub vrvr_FrmLoad(ByVal sender As Object, ByVal e As EventArgs)
        Dim aceParms As ReportParameterInfoCollection = Me._aceReportViewer.LocalReport.GetParameters

        For ixx As Integer = 0 To aceParms.Count - 1

            vrvr_dgvParameters.Rows.Add()
            ' The row's Tag holds its ReportParameterInfo so the validate handler can recover the
            ' parameter name from each row.
            vrvr_dgvParameters.Rows(ixx).Tag = aceParms(ixx)
            vrvr_dgvParameters.Rows(ixx).Cells(0).Value = aceParms(ixx).Prompt
            vrvr_dgvParameters.Rows(ixx).Cells(1).Value = aceParms(ixx).DataType.ToString
            ' The first stored parameter with a matching name and a non-empty value list supplies
            ' the value column, and only its Values(0) is shown.
            For Each aceParm As ReportParameter In Me.GetParameterValues()
                If aceParm.Name = aceParms(ixx).Name AndAlso Not aceParm.Values Is Nothing AndAlso aceParm.Values.Count > 0 Then
                    vrvr_dgvParameters.Rows(ixx).Cells(2).Value = aceParm.Values.Item(0)
                    Exit For
                End If
            Next
        Next
    End Sub

    Private Sub vrvr_btnValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Only visible rows are counted, and rows 0 to rowCount-1 are read as if they are those
        ' rows.
        Dim rowCount As Integer = vrvr_dgvParameters.Rows.GetRowCount(DataGridViewElementStates.Visible)

        Dim aryParms(rowCount - 1) As ReportParameter

        For iyy As Integer = 0 To rowCount - 1
            aryParms(iyy) = New ReportParameter

            Dim aceParamInfo As ReportParameterInfo = CType(vrvr_dgvParameters.Rows(iyy).Tag, ReportParameterInfo)

            aryParms(iyy).Name = aceParamInfo.Name
            aryParms(iyy).Values.Clear()
            Dim aceObj As Object = vrvr_dgvParameters.Rows(iyy).Cells(2).Value
            ' An empty cell leaves Values cleared, so the parameter is sent with no value; any
            ' other value is sent as its ToString text.
            If Not aceObj Is Nothing Then
                aryParms(iyy).Values.Add(aceObj.ToString)
            End If
        Next

        Me._aceReportViewer.LocalReport.SetParameters(aryParms)
    End Sub

End Class
