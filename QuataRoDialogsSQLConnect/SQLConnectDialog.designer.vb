Imports System
Imports System.Windows.Forms.AutoCompleteSource


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SQLConnectDialog
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            If ActiveConnection IsNot Nothing Then ActiveConnection.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SQLConnectDialog))
        Me.pnlCredentials = New System.Windows.Forms.Panel()
        Me.txtLogin = New System.Windows.Forms.TextBox()
        Me.chkSavePassword = New System.Windows.Forms.CheckBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.cmbSQLServer = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdConnect = New System.Windows.Forms.Button()
        Me.label4 = New System.Windows.Forms.Label()
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.cmbAuthentication = New System.Windows.Forms.ComboBox()
        Me.lblAuth = New System.Windows.Forms.Label()
        Me.cmbDatabaseName = New System.Windows.Forms.ComboBox()
        Me.SQLConnectWorker = New System.ComponentModel.BackgroundWorker()
        Me.picProgress = New System.Windows.Forms.PictureBox()
        Me.TooltipProgress = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.LayoutTable = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlDatabase = New System.Windows.Forms.Panel()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.pnlCredentials.SuspendLayout()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutTable.SuspendLayout()
        Me.pnlDatabase.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCredentials
        '
        resources.ApplyResources(Me.pnlCredentials, "pnlCredentials")
        Me.pnlCredentials.Controls.Add(Me.txtLogin)
        Me.pnlCredentials.Controls.Add(Me.chkSavePassword)
        Me.pnlCredentials.Controls.Add(Me.txtPassword)
        Me.pnlCredentials.Controls.Add(Me.label1)
        Me.pnlCredentials.Controls.Add(Me.label2)
        Me.pnlCredentials.Name = "pnlCredentials"
        Me.TooltipProgress.SetToolTip(Me.pnlCredentials, resources.GetString("pnlCredentials.ToolTip"))
        '
        'txtLogin
        '
        resources.ApplyResources(Me.txtLogin, "txtLogin")
        Me.txtLogin.Name = "txtLogin"
        Me.TooltipProgress.SetToolTip(Me.txtLogin, resources.GetString("txtLogin.ToolTip"))
        '
        'chkSavePassword
        '
        resources.ApplyResources(Me.chkSavePassword, "chkSavePassword")
        Me.chkSavePassword.Name = "chkSavePassword"
        Me.TooltipProgress.SetToolTip(Me.chkSavePassword, resources.GetString("chkSavePassword.ToolTip"))
        Me.chkSavePassword.UseVisualStyleBackColor = True
        '
        'txtPassword
        '
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        Me.TooltipProgress.SetToolTip(Me.txtPassword, resources.GetString("txtPassword.ToolTip"))
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'label1
        '
        resources.ApplyResources(Me.label1, "label1")
        Me.label1.Name = "label1"
        Me.TooltipProgress.SetToolTip(Me.label1, resources.GetString("label1.ToolTip"))
        '
        'label2
        '
        resources.ApplyResources(Me.label2, "label2")
        Me.label2.Name = "label2"
        Me.TooltipProgress.SetToolTip(Me.label2, resources.GetString("label2.ToolTip"))
        '
        'cmbSQLServer
        '
        resources.ApplyResources(Me.cmbSQLServer, "cmbSQLServer")
        Me.cmbSQLServer.AutoCompleteMode = AutoCompleteMode.Suggest
        Me.cmbSQLServer.AutoCompleteSource = AutoCompleteSource.CustomSource
        Me.cmbSQLServer.FormattingEnabled = True
        Me.cmbSQLServer.Name = "cmbSQLServer"
        Me.TooltipProgress.SetToolTip(Me.cmbSQLServer, resources.GetString("cmbSQLServer.ToolTip"))
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.DialogResult = Global.System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        Me.TooltipProgress.SetToolTip(Me.cmdCancel, resources.GetString("cmdCancel.ToolTip"))
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdConnect
        '
        resources.ApplyResources(Me.cmdConnect, "cmdConnect")
        Me.cmdConnect.Name = "cmdConnect"
        Me.TooltipProgress.SetToolTip(Me.cmdConnect, resources.GetString("cmdConnect.ToolTip"))
        Me.cmdConnect.UseVisualStyleBackColor = True
        '
        'label4
        '
        resources.ApplyResources(Me.label4, "label4")
        Me.label4.Name = "label4"
        Me.TooltipProgress.SetToolTip(Me.label4, resources.GetString("label4.ToolTip"))
        '
        'lblServerName
        '
        resources.ApplyResources(Me.lblServerName, "lblServerName")
        Me.lblServerName.Name = "lblServerName"
        Me.TooltipProgress.SetToolTip(Me.lblServerName, resources.GetString("lblServerName.ToolTip"))
        '
        'cmbAuthentication
        '
        resources.ApplyResources(Me.cmbAuthentication, "cmbAuthentication")
        Me.cmbAuthentication.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbAuthentication.FormattingEnabled = True
        Me.cmbAuthentication.Items.AddRange(New Object() {resources.GetString("cmbAuthentication.Items"), resources.GetString("cmbAuthentication.Items1")})
        Me.cmbAuthentication.Name = "cmbAuthentication"
        Me.TooltipProgress.SetToolTip(Me.cmbAuthentication, resources.GetString("cmbAuthentication.ToolTip"))
        '
        'lblAuth
        '
        resources.ApplyResources(Me.lblAuth, "lblAuth")
        Me.lblAuth.Name = "lblAuth"
        Me.TooltipProgress.SetToolTip(Me.lblAuth, resources.GetString("lblAuth.ToolTip"))
        '
        'cmbDatabaseName
        '
        resources.ApplyResources(Me.cmbDatabaseName, "cmbDatabaseName")
        Me.cmbDatabaseName.AutoCompleteMode = AutoCompleteMode.Suggest
        Me.cmbDatabaseName.AutoCompleteSource = AutoCompleteSource.CustomSource
        Me.cmbDatabaseName.FormattingEnabled = True
        Me.cmbDatabaseName.Name = "cmbDatabaseName"
        Me.TooltipProgress.SetToolTip(Me.cmbDatabaseName, resources.GetString("cmbDatabaseName.ToolTip"))
        '
        'SQLConnectWorker
        '
        Me.SQLConnectWorker.WorkerSupportsCancellation = True
        '
        'picProgress
        '
        resources.ApplyResources(Me.picProgress, "picProgress")
        Me.picProgress.BackColor = System.Drawing.Color.Transparent
        Me.picProgress.Image = ImageResources.progress_noanim
        Me.picProgress.Name = "picProgress"
        Me.picProgress.TabStop = False
        Me.TooltipProgress.SetToolTip(Me.picProgress, resources.GetString("picProgress.ToolTip"))
        '
        'lblStatus
        '
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.Name = "lblStatus"
        Me.TooltipProgress.SetToolTip(Me.lblStatus, resources.GetString("lblStatus.ToolTip"))
        '
        'LayoutTable
        '
        resources.ApplyResources(Me.LayoutTable, "LayoutTable")
        Me.LayoutTable.Controls.Add(Me.pnlDatabase, 0, 2)
        Me.LayoutTable.Controls.Add(Me.pnlMain, 0, 0)
        Me.LayoutTable.Controls.Add(Me.pnlCredentials, 0, 1)
        Me.LayoutTable.Name = "LayoutTable"
        Me.TooltipProgress.SetToolTip(Me.LayoutTable, resources.GetString("LayoutTable.ToolTip"))
        '
        'pnlDatabase
        '
        resources.ApplyResources(Me.pnlDatabase, "pnlDatabase")
        Me.pnlDatabase.Controls.Add(Me.cmbDatabaseName)
        Me.pnlDatabase.Controls.Add(Me.label4)
        Me.pnlDatabase.Name = "pnlDatabase"
        Me.TooltipProgress.SetToolTip(Me.pnlDatabase, resources.GetString("pnlDatabase.ToolTip"))
        '
        'pnlMain
        '
        resources.ApplyResources(Me.pnlMain, "pnlMain")
        Me.pnlMain.Controls.Add(Me.cmbSQLServer)
        Me.pnlMain.Controls.Add(Me.lblServerName)
        Me.pnlMain.Controls.Add(Me.lblAuth)
        Me.pnlMain.Controls.Add(Me.cmbAuthentication)
        Me.pnlMain.Name = "pnlMain"
        Me.TooltipProgress.SetToolTip(Me.pnlMain, resources.GetString("pnlMain.ToolTip"))
        '
        'SQLConnectDialog
        '
        Me.AcceptButton = Me.cmdConnect
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.LayoutTable)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.picProgress)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdConnect)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SQLConnectDialog"
        Me.TooltipProgress.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.pnlCredentials.ResumeLayout(False)
        Me.pnlCredentials.PerformLayout()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutTable.ResumeLayout(False)
        Me.pnlDatabase.ResumeLayout(False)
        Me.pnlDatabase.PerformLayout()
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents cmdConnect As System.Windows.Forms.Button
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents lblServerName As System.Windows.Forms.Label
    Private WithEvents lblAuth As System.Windows.Forms.Label
    Friend WithEvents picProgress As System.Windows.Forms.PictureBox
    Friend WithEvents SQLConnectWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents TooltipProgress As System.Windows.Forms.ToolTip
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Protected WithEvents pnlMain As System.Windows.Forms.Panel
    Public WithEvents LayoutTable As System.Windows.Forms.TableLayoutPanel
    Public WithEvents pnlDatabase As System.Windows.Forms.Panel
    Public WithEvents pnlCredentials As System.Windows.Forms.Panel
    Public WithEvents txtLogin As System.Windows.Forms.TextBox
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    Public WithEvents cmbSQLServer As System.Windows.Forms.ComboBox
    Public WithEvents cmbAuthentication As System.Windows.Forms.ComboBox
    Public WithEvents cmbDatabaseName As System.Windows.Forms.ComboBox
    Public WithEvents chkSavePassword As System.Windows.Forms.CheckBox
End Class
