<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ReportViewerApplet
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not Me.components Is Nothing Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Private WithEvents fReportViewer As Microsoft.Reporting.WinForms.ReportViewer
    Private fToolstrip As System.Windows.Forms.ToolStrip
    Private WithEvents fTbAbrirClip As System.Windows.Forms.ToolStripButton
    Private WithEvents fListaClips As System.Windows.Forms.ToolStripDropDownButton
    Private WithEvents fAbrirOtroClip As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents fClipList As System.Windows.Forms.ToolStripComboBox
    Private fclipLabel As System.Windows.Forms.ToolStripLabel
    Private WithEvents Label1 As System.Windows.Forms.Label

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportViewerApplet))
        Me.fReportViewer = New Microsoft.Reporting.WinForms.ReportViewer
        Me.fToolstrip = New System.Windows.Forms.ToolStrip
        Me.fclipLabel = New System.Windows.Forms.ToolStripLabel
        Me.fClipList = New System.Windows.Forms.ToolStripComboBox
        Me.fTbAbrirClip = New System.Windows.Forms.ToolStripButton
        Me.fListaClips = New System.Windows.Forms.ToolStripDropDownButton
        Me.fAbrirOtroClip = New System.Windows.Forms.ToolStripMenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.fToolstrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'fReportViewer
        '
        resources.ApplyResources(Me.fReportViewer, "fReportViewer")
        Me.fReportViewer.AllowDrop = True
        Me.fReportViewer.LocalReport.EnableExternalImages = True
        Me.fReportViewer.LocalReport.EnableHyperlinks = True
        Me.fReportViewer.Name = "fReportViewer"
        '
        'fToolstrip
        '
        Me.fToolstrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.fclipLabel, Me.fClipList, Me.fTbAbrirClip, Me.fListaClips})
        resources.ApplyResources(Me.fToolstrip, "fToolstrip")
        Me.fToolstrip.Name = "fToolstrip"
        '
        'fclipLabel
        '
        Me.fclipLabel.Name = "fclipLabel"
        resources.ApplyResources(Me.fclipLabel, "fclipLabel")
        '
        'fClipList
        '
        Me.fClipList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fClipList.Name = "fClipList"
        resources.ApplyResources(Me.fClipList, "fClipList")
        '
        'fTbAbrirClip
        '
        Me.fTbAbrirClip.Image = LocalizedResources.GetErrorImage()
        Me.fTbAbrirClip.Name = "fTbAbrirClip"
        resources.ApplyResources(Me.fTbAbrirClip, "fTbAbrirClip")
        '
        'fListaClips
        '
        Me.fListaClips.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.fAbrirOtroClip})
        Me.fListaClips.Image = LocalizedResources.GetInfoImage()
        resources.ApplyResources(Me.fListaClips, "fListaClips")
        Me.fListaClips.Name = "fListaClips"
        '
        'fAbrirOtroClip
        '
        Me.fAbrirOtroClip.Name = "fAbrirOtroClip"
        resources.ApplyResources(Me.fAbrirOtroClip, "fAbrirOtroClip")
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Name = "Label1"
        '
        'ReportViewerApplet
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.fReportViewer)
        Me.Controls.Add(Me.fToolstrip)
        Me.Name = "cReportCubo"
        Me.fToolstrip.ResumeLayout(False)
        Me.fToolstrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
