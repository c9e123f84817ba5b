<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportParametersForm
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ' NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    ' Se puede modificar usando el Diseñador de Windows Forms.  
    ' No lo modifique con el editor de código.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportParametersForm))
        Me.vrvr_dgvParameters = New System.Windows.Forms.DataGridView()
        Me.vrvr_pnlParametros = New System.Windows.Forms.Panel()
        Me.vrvr_lblViewName = New System.Windows.Forms.Label()
        Me.vrvr_btnValidate = New System.Windows.Forms.Button()
        Me.vrvr_btnCancel = New System.Windows.Forms.Button()
        Me.vrvr_pnlButtons = New System.Windows.Forms.Panel()
        Me.vrvr_dgvColumnPrompt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vrvr_dgvColumnDataType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vrvr_dgvColumnValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.vrvr_dgvParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.vrvr_pnlParametros.SuspendLayout()
        Me.vrvr_pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'vrvr_dgvParameters
        '
        resources.ApplyResources(Me.vrvr_dgvParameters, "vrvr_dgvParameters")
        Me.vrvr_dgvParameters.AllowUserToAddRows = False
        Me.vrvr_dgvParameters.AllowUserToDeleteRows = False
        Me.vrvr_dgvParameters.AllowUserToResizeRows = False
        Me.vrvr_dgvParameters.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.vrvr_dgvParameters.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.vrvr_dgvColumnPrompt, Me.vrvr_dgvColumnDataType, Me.vrvr_dgvColumnValue})
        Me.vrvr_dgvParameters.Name = "vrvr_dgvParameters"
        Me.vrvr_dgvParameters.RowHeadersVisible = False
        '
        'vrvr_pnlParametros
        '
        resources.ApplyResources(Me.vrvr_pnlParametros, "vrvr_pnlParametros")
        Me.vrvr_pnlParametros.Controls.Add(Me.vrvr_lblViewName)
        Me.vrvr_pnlParametros.Name = "vrvr_pnlParametros"
        '
        'vrvr_lblViewName
        '
        resources.ApplyResources(Me.vrvr_lblViewName, "vrvr_lblViewName")
        Me.vrvr_lblViewName.Name = "vrvr_lblViewName"
        '
        'vrvr_btnValidate
        '
        resources.ApplyResources(Me.vrvr_btnValidate, "vrvr_btnValidate")
        Me.vrvr_btnValidate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.vrvr_btnValidate.Name = "vrvr_btnValidate"
        AddHandler Me.vrvr_btnValidate.Click, AddressOf Me.vrvr_btnValidate_Click
        '
        'vrvr_btnCancel
        '
        resources.ApplyResources(Me.vrvr_btnCancel, "vrvr_btnCancel")
        Me.vrvr_btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.vrvr_btnCancel.Name = "vrvr_btnCancel"
        '
        'vrvr_pnlButtons
        '
        resources.ApplyResources(Me.vrvr_pnlButtons, "vrvr_pnlButtons")
        Me.vrvr_pnlButtons.Controls.Add(Me.vrvr_btnCancel)
        Me.vrvr_pnlButtons.Controls.Add(Me.vrvr_btnValidate)
        Me.vrvr_pnlButtons.Name = "vrvr_pnlButtons"
        '
        'vrvr_dgvColumnPrompt
        '
        Me.vrvr_dgvColumnPrompt.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        resources.ApplyResources(Me.vrvr_dgvColumnPrompt, "vrvr_dgvColumnPrompt")
        Me.vrvr_dgvColumnPrompt.Name = "vrvr_dgvColumnPrompt"
        Me.vrvr_dgvColumnPrompt.ReadOnly = True
        '
        'vrvr_dgvColumnDataType
        '
        Me.vrvr_dgvColumnDataType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        resources.ApplyResources(Me.vrvr_dgvColumnDataType, "vrvr_dgvColumnDataType")
        Me.vrvr_dgvColumnDataType.Name = "vrvr_dgvColumnDataType"
        Me.vrvr_dgvColumnDataType.ReadOnly = True
        '
        'vrvr_dgvColumnValue
        '
        Me.vrvr_dgvColumnValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.vrvr_dgvColumnValue, "vrvr_dgvColumnValue")
        Me.vrvr_dgvColumnValue.Name = "vrvr_dgvColumnValue"
        '
        'ReportParametersForm
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.vrvr_dgvParameters)
        Me.Controls.Add(Me.vrvr_pnlParametros)
        Me.Controls.Add(Me.vrvr_pnlButtons)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VistaRvdrView"
        Me.ShowIcon = False
        AddHandler Me.Load, AddressOf Me.vrvr_FrmLoad
        CType(Me.vrvr_dgvParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.vrvr_pnlParametros.ResumeLayout(False)
        Me.vrvr_pnlParametros.PerformLayout()
        Me.vrvr_pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private vrvr_dgvParameters As System.Windows.Forms.DataGridView
    Private vrvr_pnlParametros As System.Windows.Forms.Panel
    Private vrvr_lblViewName As System.Windows.Forms.Label
    Private vrvr_btnValidate As System.Windows.Forms.Button
    Private vrvr_btnCancel As System.Windows.Forms.Button
    Private vrvr_pnlButtons As System.Windows.Forms.Panel
    Private vrvr_dgvColumnPrompt As System.Windows.Forms.DataGridViewTextBoxColumn
    Private vrvr_dgvColumnDataType As System.Windows.Forms.DataGridViewTextBoxColumn
    Private vrvr_dgvColumnValue As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
