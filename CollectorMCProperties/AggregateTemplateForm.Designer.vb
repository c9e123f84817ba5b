Partial NotInheritable Class AggregateTemplateForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AggregateTemplateForm))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtTableName = New System.Windows.Forms.TextBox()
        Me.olvQueryColumns = New BrightIdeasSoftware.ObjectListView()
        Me.ColumnHeader1 = New BrightIdeasSoftware.OLVColumn()
        Me.ColumnHeader2 = New BrightIdeasSoftware.OLVColumn()
        Me.dlgError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbPrimaryKeys = New System.Windows.Forms.ComboBox()
        Me.chkIsAggregate = New System.Windows.Forms.CheckBox()
        Me.chkDropIfExists = New System.Windows.Forms.CheckBox()
        CType(Me.olvQueryColumns, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dlgError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.dlgError.SetError(Me.btnCancel, resources.GetString("btnCancel.Error"))
        Me.dlgError.SetIconAlignment(Me.btnCancel, CType(resources.GetObject("btnCancel.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dlgError.SetIconPadding(Me.btnCancel, CType(resources.GetObject("btnCancel.IconPadding"), Integer))
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.dlgError.SetError(Me.btnOK, resources.GetString("btnOK.Error"))
        Me.dlgError.SetIconAlignment(Me.btnOK, CType(resources.GetObject("btnOK.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dlgError.SetIconPadding(Me.btnOK, CType(resources.GetObject("btnOK.IconPadding"), Integer))
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.dlgError.SetError(Me.Label1, resources.GetString("Label1.Error"))
        Me.dlgError.SetIconAlignment(Me.Label1, CType(resources.GetObject("Label1.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dlgError.SetIconPadding(Me.Label1, CType(resources.GetObject("Label1.IconPadding"), Integer))
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.dlgError.SetError(Me.Label2, resources.GetString("Label2.Error"))
        Me.dlgError.SetIconAlignment(Me.Label2, CType(resources.GetObject("Label2.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dlgError.SetIconPadding(Me.Label2, CType(resources.GetObject("Label2.IconPadding"), Integer))
        Me.Label2.Name = "Label2"
        '
        'txtTableName
        '
        resources.ApplyResources(Me.txtTableName, "txtTableName")
        Me.dlgError.SetError(Me.txtTableName, resources.GetString("txtTableName.Error"))
        Me.dlgError.SetIconAlignment(Me.txtTableName, CType(resources.GetObject("txtTableName.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dlgError.SetIconPadding(Me.txtTableName, CType(resources.GetObject("txtTableName.IconPadding"), Integer))
        Me.txtTableName.Name = "txtTableName"
        '
        'olvQueryColumns
        '
        resources.ApplyResources(Me.olvQueryColumns, "olvQueryColumns")
        Me.olvQueryColumns.AllColumns.Add(Me.ColumnHeader1)
        Me.olvQueryColumns.AllColumns.Add(Me.ColumnHeader2)
        Me.olvQueryColumns.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.dlgError.SetError(Me.olvQueryColumns, resources.GetString("olvQueryColumns.Error"))
        Me.olvQueryColumns.FullRowSelect = True
        Me.dlgError.SetIconAlignment(Me.olvQueryColumns, CType(resources.GetObject("olvQueryColumns.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dlgError.SetIconPadding(Me.olvQueryColumns, CType(resources.GetObject("olvQueryColumns.IconPadding"), Integer))
        Me.olvQueryColumns.Name = "olvQueryColumns"
        Me.olvQueryColumns.OverlayText.Text = resources.GetString("olvQueryColumns.OverlayText.Text")
        Me.olvQueryColumns.ShowGroups = False
        Me.olvQueryColumns.UseCompatibleStateImageBehavior = False
        Me.olvQueryColumns.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.FillsFreeSpace = True
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.FillsFreeSpace = True
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'dlgError
        '
        Me.dlgError.ContainerControl = Me
        resources.ApplyResources(Me.dlgError, "dlgError")
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.dlgError.SetError(Me.Label3, resources.GetString("Label3.Error"))
        Me.dlgError.SetIconAlignment(Me.Label3, CType(resources.GetObject("Label3.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dlgError.SetIconPadding(Me.Label3, CType(resources.GetObject("Label3.IconPadding"), Integer))
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.dlgError.SetError(Me.Label4, resources.GetString("Label4.Error"))
        Me.dlgError.SetIconAlignment(Me.Label4, CType(resources.GetObject("Label4.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dlgError.SetIconPadding(Me.Label4, CType(resources.GetObject("Label4.IconPadding"), Integer))
        Me.Label4.Name = "Label4"
        '
        'cmbPrimaryKeys
        '
        resources.ApplyResources(Me.cmbPrimaryKeys, "cmbPrimaryKeys")
        Me.cmbPrimaryKeys.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dlgError.SetError(Me.cmbPrimaryKeys, resources.GetString("cmbPrimaryKeys.Error"))
        Me.cmbPrimaryKeys.FormattingEnabled = True
        Me.dlgError.SetIconAlignment(Me.cmbPrimaryKeys, CType(resources.GetObject("cmbPrimaryKeys.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dlgError.SetIconPadding(Me.cmbPrimaryKeys, CType(resources.GetObject("cmbPrimaryKeys.IconPadding"), Integer))
        Me.cmbPrimaryKeys.Items.AddRange(New Object() {resources.GetString("cmbPrimaryKeys.Items"), resources.GetString("cmbPrimaryKeys.Items1"), resources.GetString("cmbPrimaryKeys.Items2")})
        Me.cmbPrimaryKeys.Name = "cmbPrimaryKeys"
        '
        'chkIsAggregate
        '
        resources.ApplyResources(Me.chkIsAggregate, "chkIsAggregate")
        Me.dlgError.SetError(Me.chkIsAggregate, resources.GetString("chkIsAggregate.Error"))
        Me.dlgError.SetIconAlignment(Me.chkIsAggregate, CType(resources.GetObject("chkIsAggregate.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dlgError.SetIconPadding(Me.chkIsAggregate, CType(resources.GetObject("chkIsAggregate.IconPadding"), Integer))
        Me.chkIsAggregate.Name = "chkIsAggregate"
        Me.chkIsAggregate.UseVisualStyleBackColor = True
        '
        'chkDropIfExists
        '
        resources.ApplyResources(Me.chkDropIfExists, "chkDropIfExists")
        Me.dlgError.SetError(Me.chkDropIfExists, resources.GetString("chkDropIfExists.Error"))
        Me.dlgError.SetIconAlignment(Me.chkDropIfExists, CType(resources.GetObject("chkDropIfExists.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dlgError.SetIconPadding(Me.chkDropIfExists, CType(resources.GetObject("chkDropIfExists.IconPadding"), Integer))
        Me.chkDropIfExists.Name = "chkDropIfExists"
        Me.chkDropIfExists.UseVisualStyleBackColor = True
        '
        'AggregateTemplateForm
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.chkDropIfExists)
        Me.Controls.Add(Me.chkIsAggregate)
        Me.Controls.Add(Me.cmbPrimaryKeys)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.olvQueryColumns)
        Me.Controls.Add(Me.txtTableName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMapFields"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        CType(Me.olvQueryColumns, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dlgError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOK As System.Windows.Forms.Button
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents txtTableName As System.Windows.Forms.TextBox
    Private WithEvents olvQueryColumns As BrightIdeasSoftware.ObjectListView
    Private WithEvents ColumnHeader1 As BrightIdeasSoftware.OLVColumn
    Private WithEvents dlgError As System.Windows.Forms.ErrorProvider
    Private WithEvents ColumnHeader2 As BrightIdeasSoftware.OLVColumn
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents cmbPrimaryKeys As System.Windows.Forms.ComboBox
    Private WithEvents chkIsAggregate As System.Windows.Forms.CheckBox
    Private WithEvents chkDropIfExists As System.Windows.Forms.CheckBox
End Class
