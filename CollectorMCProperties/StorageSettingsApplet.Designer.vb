Partial Class StorageSettingsApplet
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StorageSettingsApplet))
        Me.labelOpTemplates = New System.Windows.Forms.Label()
        Me.cbTemplatePreset = New System.Windows.Forms.ComboBox()
        Me.lvTemplateFields = New BrightIdeasSoftware.ObjectListView()
        Me.colVirtual = New BrightIdeasSoftware.OLVColumn()
        Me.colFlowField = New BrightIdeasSoftware.OLVColumn()
        Me.colIpfixFieldType = New BrightIdeasSoftware.OLVColumn()
        Me.colIpfixFieldName = New BrightIdeasSoftware.OLVColumn()
        Me.colTargetColumnName = New BrightIdeasSoftware.OLVColumn()
        Me.colTargetColumnType = New BrightIdeasSoftware.OLVColumn()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.llEnableNMAll = New System.Windows.Forms.LinkLabel()
        Me.lblFields = New System.Windows.Forms.Label()
        Me.lblCommand = New System.Windows.Forms.Label()
        Me.cbStorageType = New System.Windows.Forms.ComboBox()
        Me.labelStream = New System.Windows.Forms.Label()
        Me.grpSqlServer = New System.Windows.Forms.GroupBox()
        Me.chkTruncateExistingTables = New System.Windows.Forms.CheckBox()
        Me.btnSqlCreateTable = New System.Windows.Forms.Button()
        Me.labelSqlTable = New System.Windows.Forms.Label()
        Me.cbSqlTable = New System.Windows.Forms.TextBox()
        Me.btnSqlTableRefresh = New System.Windows.Forms.Button()
        Me.txtSqlPassword = New System.Windows.Forms.TextBox()
        Me.txtSqlLogin = New System.Windows.Forms.TextBox()
        Me.txtSqlInitialCatalog = New System.Windows.Forms.TextBox()
        Me.txtSqlHostname = New System.Windows.Forms.TextBox()
        Me.labelSQLTargetHost = New System.Windows.Forms.Label()
        Me.labelSqlPwd = New System.Windows.Forms.Label()
        Me.labelSqlLogin = New System.Windows.Forms.Label()
        Me.labelSqlInitialCatalog = New System.Windows.Forms.Label()
        Me.pnMySql = New System.Windows.Forms.GroupBox()
        Me.cbMyTable = New System.Windows.Forms.TextBox()
        Me.btnMyTableRefresh = New System.Windows.Forms.Button()
        Me.labelMyTable = New System.Windows.Forms.Label()
        Me.btnMyCreateTable = New System.Windows.Forms.Button()
        Me.numMyPort = New System.Windows.Forms.NumericUpDown()
        Me.labelMyPort = New System.Windows.Forms.Label()
        Me.txtMyPassword = New System.Windows.Forms.TextBox()
        Me.txtMyLogin = New System.Windows.Forms.TextBox()
        Me.txtMyDatabase = New System.Windows.Forms.TextBox()
        Me.txtMyHostname = New System.Windows.Forms.TextBox()
        Me.labelMyHost = New System.Windows.Forms.Label()
        Me.labelMyPwd = New System.Windows.Forms.Label()
        Me.labelMyLogin = New System.Windows.Forms.Label()
        Me.labelMyDB = New System.Windows.Forms.Label()
        Me.pnCsv = New System.Windows.Forms.GroupBox()
        Me.btnCsvPathSelect = New System.Windows.Forms.Button()
        Me.numCsvOption = New System.Windows.Forms.NumericUpDown()
        Me.labelCsvOption = New System.Windows.Forms.Label()
        Me.labelCsvOptionUnit = New System.Windows.Forms.Label()
        Me.txtCsvDelimiter = New System.Windows.Forms.TextBox()
        Me.labelCsvDelimiter = New System.Windows.Forms.Label()
        Me.txtCsvPath = New System.Windows.Forms.TextBox()
        Me.labelCsvPath = New System.Windows.Forms.Label()
        Me.txtCommandText = New System.Windows.Forms.TextBox()
        CType(Me.lvTemplateFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSqlServer.SuspendLayout()
        Me.pnMySql.SuspendLayout()
        CType(Me.numMyPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnCsv.SuspendLayout()
        CType(Me.numCsvOption, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelOpTemplates
        '
        resources.ApplyResources(Me.labelOpTemplates, ResourceStrings.GetString(1690999409))
        Me.labelOpTemplates.Name = ResourceStrings.GetString(1690999409)
        '
        'cbTemplatePreset
        '
        resources.ApplyResources(Me.cbTemplatePreset, ResourceStrings.GetString(1690999363))
        Me.cbTemplatePreset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTemplatePreset.FormattingEnabled = True
        Me.cbTemplatePreset.Items.AddRange(New Object() {resources.GetString(ResourceStrings.GetString(1690999377)), resources.GetString(ResourceStrings.GetString(1690999337)), resources.GetString(ResourceStrings.GetString(1690999310)), resources.GetString(ResourceStrings.GetString(1690999527)), resources.GetString(ResourceStrings.GetString(1690999548)), resources.GetString(ResourceStrings.GetString(1690999509)), resources.GetString(ResourceStrings.GetString(1690999466)), resources.GetString(ResourceStrings.GetString(1690999427))})
        Me.cbTemplatePreset.Name = ResourceStrings.GetString(1690999363)
        AddHandler Me.cbTemplatePreset.SelectedIndexChanged, AddressOf cbTemplatePreset_SelectedIndexChanged
        AddHandler Me.cbTemplatePreset.SelectedValueChanged, AddressOf cbTemplatePreset_SelectedValueChanged
        '
        'lvTemplateFields
        '
        resources.ApplyResources(Me.lvTemplateFields, ResourceStrings.GetString(1690999448))
        Me.lvTemplateFields.AllColumns.Add(Me.colVirtual)
        Me.lvTemplateFields.AllColumns.Add(Me.colFlowField)
        Me.lvTemplateFields.AllColumns.Add(Me.colIpfixFieldType)
        Me.lvTemplateFields.AllColumns.Add(Me.colIpfixFieldName)
        Me.lvTemplateFields.AllColumns.Add(Me.colTargetColumnName)
        Me.lvTemplateFields.AllColumns.Add(Me.colTargetColumnType)
        Me.lvTemplateFields.AllowColumnReorder = True
        Me.lvTemplateFields.CheckBoxes = True
        Me.lvTemplateFields.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colVirtual, Me.colFlowField, Me.colIpfixFieldType, Me.colIpfixFieldName, Me.colTargetColumnName})
        Me.lvTemplateFields.Cursor = System.Windows.Forms.Cursors.Default
        Me.lvTemplateFields.FullRowSelect = True
        Me.lvTemplateFields.HideSelection = False
        Me.lvTemplateFields.IncludeHiddenColumnsInDataTransfer = True
        Me.lvTemplateFields.MultiSelect = False
        Me.lvTemplateFields.Name = ResourceStrings.GetString(1690999448)
        Me.lvTemplateFields.OverlayText.Text = resources.GetString(ResourceStrings.GetString(1690995266))
        Me.lvTemplateFields.RenderNonEditableCheckboxesAsDisabled = True
        Me.lvTemplateFields.ShowCommandMenuOnRightClick = True
        Me.lvTemplateFields.UseCompatibleStateImageBehavior = False
        Me.lvTemplateFields.UseExplorerTheme = True
        Me.lvTemplateFields.UseFiltering = True
        Me.lvTemplateFields.View = System.Windows.Forms.View.Details
        AddHandler Me.lvTemplateFields.SelectedIndexChanged, AddressOf lvTemplateFields_SelectedIndexChanged
        '
        'colVirtual
        '
        Me.colVirtual.CheckBoxes = True
        resources.ApplyResources(Me.colVirtual, ResourceStrings.GetString(1690999669))
        Me.colVirtual.MaximumWidth = 25
        Me.colVirtual.MinimumWidth = 25
        '
        'colFlowField
        '
        Me.colFlowField.AspectName = ResourceStrings.GetString(1690999618)
        resources.ApplyResources(Me.colFlowField, ResourceStrings.GetString(1690999632))
        Me.colFlowField.UseInitialLetterForGroup = True
        '
        'colIpfixFieldType
        '
        Me.colIpfixFieldType.AspectName = ResourceStrings.GetString(1690999587)
        resources.ApplyResources(Me.colIpfixFieldType, ResourceStrings.GetString(1690999605))
        '
        'colIpfixFieldName
        '
        Me.colIpfixFieldName.AspectName = ResourceStrings.GetString(1690999555)
        resources.ApplyResources(Me.colIpfixFieldName, ResourceStrings.GetString(1690999569))
        Me.colIpfixFieldName.UseInitialLetterForGroup = True
        '
        'colTargetColumnName
        '
        Me.colTargetColumnName.AspectName = ResourceStrings.GetString(1690999786)
        resources.ApplyResources(Me.colTargetColumnName, ResourceStrings.GetString(1690995294))
        Me.colTargetColumnName.UseInitialLetterForGroup = True
        '
        'colTargetColumnType
        '
        Me.colTargetColumnType.AspectName = ResourceStrings.GetString(1690999802)
        resources.ApplyResources(Me.colTargetColumnType, ResourceStrings.GetString(1690999753))
        Me.colTargetColumnType.FillsFreeSpace = True
        Me.colTargetColumnType.Hyperlink = True
        Me.colTargetColumnType.IsVisible = False
        Me.colTargetColumnType.UseInitialLetterForGroup = True
        '
        'btnTest
        '
        resources.ApplyResources(Me.btnTest, ResourceStrings.GetString(1690999716))
        Me.btnTest.Name = ResourceStrings.GetString(1690999716)
        Me.btnTest.UseVisualStyleBackColor = True
        AddHandler Me.btnTest.Click, AddressOf btnTest_Click
        '
        'llEnableNMAll
        '
        resources.ApplyResources(Me.llEnableNMAll, ResourceStrings.GetString(1690999743))
        Me.llEnableNMAll.Name = ResourceStrings.GetString(1690999743)
        Me.llEnableNMAll.TabStop = True
        AddHandler Me.llEnableNMAll.LinkClicked, AddressOf llEnableNMAll_LinkClicked
        '
        'lblFields
        '
        resources.ApplyResources(Me.lblFields, ResourceStrings.GetString(1690999702))
        Me.lblFields.Name = ResourceStrings.GetString(1690999702)
        '
        'lblCommand
        '
        resources.ApplyResources(Me.lblCommand, ResourceStrings.GetString(1690999704))
        Me.lblCommand.Name = ResourceStrings.GetString(1690999704)
        '
        'cbStorageType
        '
        resources.ApplyResources(Me.cbStorageType, ResourceStrings.GetString(1691001963))
        Me.cbStorageType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStorageType.FormattingEnabled = True
        Me.cbStorageType.Items.AddRange(New Object() {resources.GetString(ResourceStrings.GetString(1691001927)), resources.GetString(ResourceStrings.GetString(1691001949)), resources.GetString(ResourceStrings.GetString(1691001904))})
        Me.cbStorageType.Name = ResourceStrings.GetString(1691001963)
        AddHandler Me.cbStorageType.SelectedIndexChanged, AddressOf cbStorageType_SelectedIndexChanged
        '
        'labelStream
        '
        resources.ApplyResources(Me.labelStream, ResourceStrings.GetString(1690995363))
        Me.labelStream.Name = ResourceStrings.GetString(1690995363)
        '
        'grpSqlServer
        '
        resources.ApplyResources(Me.grpSqlServer, ResourceStrings.GetString(1691001879))
        Me.grpSqlServer.Controls.Add(Me.chkTruncateExistingTables)
        Me.grpSqlServer.Controls.Add(Me.btnSqlCreateTable)
        Me.grpSqlServer.Controls.Add(Me.labelSqlTable)
        Me.grpSqlServer.Controls.Add(Me.cbSqlTable)
        Me.grpSqlServer.Controls.Add(Me.btnSqlTableRefresh)
        Me.grpSqlServer.Controls.Add(Me.txtSqlPassword)
        Me.grpSqlServer.Controls.Add(Me.txtSqlLogin)
        Me.grpSqlServer.Controls.Add(Me.txtSqlInitialCatalog)
        Me.grpSqlServer.Controls.Add(Me.txtSqlHostname)
        Me.grpSqlServer.Controls.Add(Me.labelSQLTargetHost)
        Me.grpSqlServer.Controls.Add(Me.labelSqlPwd)
        Me.grpSqlServer.Controls.Add(Me.labelSqlLogin)
        Me.grpSqlServer.Controls.Add(Me.labelSqlInitialCatalog)
        Me.grpSqlServer.Name = ResourceStrings.GetString(1691001879)
        Me.grpSqlServer.TabStop = False
        '
        'chkTruncateExistingTables
        '
        resources.ApplyResources(Me.chkTruncateExistingTables, ResourceStrings.GetString(1691002086))
        Me.chkTruncateExistingTables.Name = ResourceStrings.GetString(1691002086)
        Me.chkTruncateExistingTables.UseVisualStyleBackColor = True
        AddHandler Me.chkTruncateExistingTables.CheckedChanged, AddressOf chkTruncateExistingTables_CheckedChanged
        '
        'btnSqlCreateTable
        '
        resources.ApplyResources(Me.btnSqlCreateTable, ResourceStrings.GetString(1691002098))
        Me.btnSqlCreateTable.Name = ResourceStrings.GetString(1691002098)
        Me.btnSqlCreateTable.UseVisualStyleBackColor = True
        AddHandler Me.btnSqlCreateTable.Click, AddressOf btnSqlCreateTable_Click
        '
        'labelSqlTable
        '
        resources.ApplyResources(Me.labelSqlTable, ResourceStrings.GetString(1691002070))
        Me.labelSqlTable.Name = ResourceStrings.GetString(1691002070)
        '
        'cbSqlTable
        '
        resources.ApplyResources(Me.cbSqlTable, ResourceStrings.GetString(1691002075))
        Me.cbSqlTable.Name = ResourceStrings.GetString(1691002075)
        AddHandler Me.cbSqlTable.TextChanged, AddressOf cbSqlTable_TextChanged
        '
        'btnSqlTableRefresh
        '
        resources.ApplyResources(Me.btnSqlTableRefresh, ResourceStrings.GetString(1691002034))
        Me.btnSqlTableRefresh.Name = ResourceStrings.GetString(1691002034)
        Me.btnSqlTableRefresh.UseVisualStyleBackColor = True
        AddHandler Me.btnSqlTableRefresh.Click, AddressOf btnSqlTableRefresh_Click
        '
        'txtSqlPassword
        '
        resources.ApplyResources(Me.txtSqlPassword, ResourceStrings.GetString(1691001995))
        Me.txtSqlPassword.Name = ResourceStrings.GetString(1691001995)
        Me.txtSqlPassword.UseSystemPasswordChar = True
        AddHandler Me.txtSqlPassword.TextChanged, AddressOf txtSqlPassword_TextChanged
        '
        'txtSqlLogin
        '
        resources.ApplyResources(Me.txtSqlLogin, ResourceStrings.GetString(1691002008))
        Me.txtSqlLogin.Name = ResourceStrings.GetString(1691002008)
        AddHandler Me.txtSqlLogin.TextChanged, AddressOf txtSqlLogin_TextChanged
        '
        'txtSqlInitialCatalog
        '
        resources.ApplyResources(Me.txtSqlInitialCatalog, ResourceStrings.GetString(1691002231))
        Me.txtSqlInitialCatalog.Name = ResourceStrings.GetString(1691002231)
        AddHandler Me.txtSqlInitialCatalog.TextChanged, AddressOf txtSqlInitialCatalog_TextChanged
        '
        'txtSqlHostname
        '
        resources.ApplyResources(Me.txtSqlHostname, ResourceStrings.GetString(1691002177))
        Me.txtSqlHostname.Name = ResourceStrings.GetString(1691002177)
        AddHandler Me.txtSqlHostname.TextChanged, AddressOf txtSqlHostname_TextChanged
        '
        'labelSQLTargetHost
        '
        resources.ApplyResources(Me.labelSQLTargetHost, ResourceStrings.GetString(1691002205))
        Me.labelSQLTargetHost.Name = ResourceStrings.GetString(1691002205)
        '
        'labelSqlPwd
        '
        resources.ApplyResources(Me.labelSqlPwd, ResourceStrings.GetString(1691002159))
        Me.labelSqlPwd.Name = ResourceStrings.GetString(1691002159)
        '
        'labelSqlLogin
        '
        resources.ApplyResources(Me.labelSqlLogin, ResourceStrings.GetString(1691002161))
        Me.labelSqlLogin.Name = ResourceStrings.GetString(1691002161)
        '
        'labelSqlInitialCatalog
        '
        resources.ApplyResources(Me.labelSqlInitialCatalog, ResourceStrings.GetString(1691002115))
        Me.labelSqlInitialCatalog.Name = ResourceStrings.GetString(1691002115)
        '
        'pnMySql
        '
        resources.ApplyResources(Me.pnMySql, ResourceStrings.GetString(1691002133))
        Me.pnMySql.Controls.Add(Me.cbMyTable)
        Me.pnMySql.Controls.Add(Me.btnMyTableRefresh)
        Me.pnMySql.Controls.Add(Me.labelMyTable)
        Me.pnMySql.Controls.Add(Me.btnMyCreateTable)
        Me.pnMySql.Controls.Add(Me.numMyPort)
        Me.pnMySql.Controls.Add(Me.labelMyPort)
        Me.pnMySql.Controls.Add(Me.txtMyPassword)
        Me.pnMySql.Controls.Add(Me.txtMyLogin)
        Me.pnMySql.Controls.Add(Me.txtMyDatabase)
        Me.pnMySql.Controls.Add(Me.txtMyHostname)
        Me.pnMySql.Controls.Add(Me.labelMyHost)
        Me.pnMySql.Controls.Add(Me.labelMyPwd)
        Me.pnMySql.Controls.Add(Me.labelMyLogin)
        Me.pnMySql.Controls.Add(Me.labelMyDB)
        Me.pnMySql.Name = ResourceStrings.GetString(1691002133)
        Me.pnMySql.TabStop = False
        '
        'cbMyTable
        '
        resources.ApplyResources(Me.cbMyTable, ResourceStrings.GetString(1691002343))
        Me.cbMyTable.Name = ResourceStrings.GetString(1691002343)
        AddHandler Me.cbMyTable.TextChanged, AddressOf cbMyTable_TextChanged
        '
        'btnMyTableRefresh
        '
        resources.ApplyResources(Me.btnMyTableRefresh, ResourceStrings.GetString(1691002366))
        Me.btnMyTableRefresh.Name = ResourceStrings.GetString(1691002366)
        Me.btnMyTableRefresh.UseVisualStyleBackColor = True
        AddHandler Me.btnMyTableRefresh.Click, AddressOf btnMyTableRefresh_Click
        '
        'labelMyTable
        '
        resources.ApplyResources(Me.labelMyTable, ResourceStrings.GetString(1691002327))
        Me.labelMyTable.Name = ResourceStrings.GetString(1691002327)
        '
        'btnMyCreateTable
        '
        resources.ApplyResources(Me.btnMyCreateTable, ResourceStrings.GetString(1691002329))
        Me.btnMyCreateTable.Name = ResourceStrings.GetString(1691002329)
        Me.btnMyCreateTable.UseVisualStyleBackColor = True
        AddHandler Me.btnMyCreateTable.Click, AddressOf btnMyCreateTable_Click
        '
        'numMyPort
        '
        resources.ApplyResources(Me.numMyPort, ResourceStrings.GetString(1691002301))
        Me.numMyPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numMyPort.Name = ResourceStrings.GetString(1691002301)
        Me.numMyPort.Value = New Decimal(New Integer() {3306, 0, 0, 0})
        '
        'labelMyPort
        '
        resources.ApplyResources(Me.labelMyPort, ResourceStrings.GetString(1691002248))
        Me.labelMyPort.Name = ResourceStrings.GetString(1691002248)
        '
        'txtMyPassword
        '
        resources.ApplyResources(Me.txtMyPassword, ResourceStrings.GetString(1691002266))
        Me.txtMyPassword.Name = ResourceStrings.GetString(1691002266)
        Me.txtMyPassword.UseSystemPasswordChar = True
        AddHandler Me.txtMyPassword.TextChanged, AddressOf txtMyPassword_TextChanged
        '
        'txtMyLogin
        '
        resources.ApplyResources(Me.txtMyLogin, ResourceStrings.GetString(1691002475))
        Me.txtMyLogin.Name = ResourceStrings.GetString(1691002475)
        AddHandler Me.txtMyLogin.TextChanged, AddressOf txtMyLogin_TextChanged
        '
        'txtMyDatabase
        '
        resources.ApplyResources(Me.txtMyDatabase, ResourceStrings.GetString(1691002438))
        Me.txtMyDatabase.Name = ResourceStrings.GetString(1691002438)
        AddHandler Me.txtMyDatabase.TextChanged, AddressOf txtMyDatabase_TextChanged
        '
        'txtMyHostname
        '
        resources.ApplyResources(Me.txtMyHostname, ResourceStrings.GetString(1691002448))
        Me.txtMyHostname.Name = ResourceStrings.GetString(1691002448)
        AddHandler Me.txtMyHostname.TextChanged, AddressOf txtMyHostname_TextChanged
        '
        'labelMyHost
        '
        resources.ApplyResources(Me.labelMyHost, ResourceStrings.GetString(1691002412))
        Me.labelMyHost.Name = ResourceStrings.GetString(1691002412)
        '
        'labelMyPwd
        '
        resources.ApplyResources(Me.labelMyPwd, ResourceStrings.GetString(1691002417))
        Me.labelMyPwd.Name = ResourceStrings.GetString(1691002417)
        '
        'labelMyLogin
        '
        resources.ApplyResources(Me.labelMyLogin, ResourceStrings.GetString(1691002370))
        Me.labelMyLogin.Name = ResourceStrings.GetString(1691002370)
        '
        'labelMyDB
        '
        resources.ApplyResources(Me.labelMyDB, ResourceStrings.GetString(1691002391))
        Me.labelMyDB.Name = ResourceStrings.GetString(1691002391)
        '
        'pnCsv
        '
        resources.ApplyResources(Me.pnCsv, ResourceStrings.GetString(1691002392))
        Me.pnCsv.Controls.Add(Me.btnCsvPathSelect)
        Me.pnCsv.Controls.Add(Me.numCsvOption)
        Me.pnCsv.Controls.Add(Me.labelCsvOption)
        Me.pnCsv.Controls.Add(Me.labelCsvOptionUnit)
        Me.pnCsv.Controls.Add(Me.txtCsvDelimiter)
        Me.pnCsv.Controls.Add(Me.labelCsvDelimiter)
        Me.pnCsv.Controls.Add(Me.txtCsvPath)
        Me.pnCsv.Controls.Add(Me.labelCsvPath)
        Me.pnCsv.Name = ResourceStrings.GetString(1691002392)
        Me.pnCsv.TabStop = False
        '
        'btnCsvPathSelect
        '
        resources.ApplyResources(Me.btnCsvPathSelect, ResourceStrings.GetString(1691002605))
        Me.btnCsvPathSelect.Name = ResourceStrings.GetString(1691002605)
        Me.btnCsvPathSelect.UseVisualStyleBackColor = True
        AddHandler Me.btnCsvPathSelect.Click, AddressOf btnCsvPathSelect_Click
        '
        'numCsvOption
        '
        resources.ApplyResources(Me.numCsvOption, ResourceStrings.GetString(1691002563))
        Me.numCsvOption.Name = ResourceStrings.GetString(1691002563)
        Me.numCsvOption.Value = New Decimal(New Integer() {12, 0, 0, 0})
        '
        'labelCsvOption
        '
        resources.ApplyResources(Me.labelCsvOption, ResourceStrings.GetString(1691002535))
        Me.labelCsvOption.Name = ResourceStrings.GetString(1691002535)
        '
        'labelCsvOptionUnit
        '
        resources.ApplyResources(Me.labelCsvOptionUnit, ResourceStrings.GetString(1691002537))
        Me.labelCsvOptionUnit.Name = ResourceStrings.GetString(1691002537)
        '
        'txtCsvDelimiter
        '
        resources.ApplyResources(Me.txtCsvDelimiter, ResourceStrings.GetString(1691002555))
        Me.txtCsvDelimiter.Name = ResourceStrings.GetString(1691002555)
        AddHandler Me.txtCsvDelimiter.TextChanged, AddressOf txtCsvDelimiter_TextChanged
        '
        'labelCsvDelimiter
        '
        resources.ApplyResources(Me.labelCsvDelimiter, ResourceStrings.GetString(1691002512))
        Me.labelCsvDelimiter.Name = ResourceStrings.GetString(1691002512)
        '
        'txtCsvPath
        '
        resources.ApplyResources(Me.txtCsvPath, ResourceStrings.GetString(1691002721))
        Me.txtCsvPath.Name = ResourceStrings.GetString(1691002721)
        AddHandler Me.txtCsvPath.TextChanged, AddressOf txtCsvPath_TextChanged
        '
        'labelCsvPath
        '
        resources.ApplyResources(Me.labelCsvPath, ResourceStrings.GetString(1691002749))
        Me.labelCsvPath.Name = ResourceStrings.GetString(1691002749)
        '
        'txtCommandText
        '
        resources.ApplyResources(Me.txtCommandText, ResourceStrings.GetString(1691002703))
        Me.txtCommandText.Name = ResourceStrings.GetString(1691002703)
        AddHandler Me.txtCommandText.TextChanged, AddressOf txtCommandText_TextChanged
        '
        'StorageSettingsApplet
        '
        resources.ApplyResources(Me, ResourceStrings.GetString(1690992934))
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cbStorageType)
        Me.Controls.Add(Me.txtCommandText)
        Me.Controls.Add(Me.labelOpTemplates)
        Me.Controls.Add(Me.cbTemplatePreset)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.lvTemplateFields)
        Me.Controls.Add(Me.llEnableNMAll)
        Me.Controls.Add(Me.lblFields)
        Me.Controls.Add(Me.lblCommand)
        Me.Controls.Add(Me.labelStream)
        Me.Controls.Add(Me.pnMySql)
        Me.Controls.Add(Me.grpSqlServer)
        Me.Controls.Add(Me.pnCsv)
        Me.Name = ResourceStrings.GetString(1691002713)
        CType(Me.lvTemplateFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSqlServer.ResumeLayout(False)
        Me.grpSqlServer.PerformLayout()
        Me.pnMySql.ResumeLayout(False)
        Me.pnMySql.PerformLayout()
        CType(Me.numMyPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnCsv.ResumeLayout(False)
        Me.pnCsv.PerformLayout()
        CType(Me.numCsvOption, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private labelOpTemplates As System.Windows.Forms.Label
    Private cbTemplatePreset As System.Windows.Forms.ComboBox
    Private lvTemplateFields As BrightIdeasSoftware.ObjectListView
    Private colVirtual As BrightIdeasSoftware.OLVColumn
    Private colFlowField As BrightIdeasSoftware.OLVColumn
    Private colIpfixFieldType As BrightIdeasSoftware.OLVColumn
    Private colIpfixFieldName As BrightIdeasSoftware.OLVColumn
    Private colTargetColumnName As BrightIdeasSoftware.OLVColumn
    Private colTargetColumnType As BrightIdeasSoftware.OLVColumn
    Private btnTest As System.Windows.Forms.Button
    Private llEnableNMAll As System.Windows.Forms.LinkLabel
    Private lblFields As System.Windows.Forms.Label
    Private lblCommand As System.Windows.Forms.Label
    Private cbStorageType As System.Windows.Forms.ComboBox
    Private labelStream As System.Windows.Forms.Label
    Private grpSqlServer As System.Windows.Forms.GroupBox
    Private btnSqlCreateTable As System.Windows.Forms.Button
    Private labelSqlTable As System.Windows.Forms.Label
    Private cbSqlTable As System.Windows.Forms.TextBox
    Private btnSqlTableRefresh As System.Windows.Forms.Button
    Private txtSqlPassword As System.Windows.Forms.TextBox
    Private txtSqlLogin As System.Windows.Forms.TextBox
    Private txtSqlInitialCatalog As System.Windows.Forms.TextBox
    Private txtSqlHostname As System.Windows.Forms.TextBox
    Private labelSQLTargetHost As System.Windows.Forms.Label
    Private labelSqlPwd As System.Windows.Forms.Label
    Private labelSqlLogin As System.Windows.Forms.Label
    Private labelSqlInitialCatalog As System.Windows.Forms.Label
    Private pnMySql As System.Windows.Forms.GroupBox
    Private cbMyTable As System.Windows.Forms.TextBox
    Private btnMyTableRefresh As System.Windows.Forms.Button
    Private labelMyTable As System.Windows.Forms.Label
    Private btnMyCreateTable As System.Windows.Forms.Button
    Private numMyPort As System.Windows.Forms.NumericUpDown
    Private labelMyPort As System.Windows.Forms.Label
    Private txtMyPassword As System.Windows.Forms.TextBox
    Private txtMyLogin As System.Windows.Forms.TextBox
    Private txtMyDatabase As System.Windows.Forms.TextBox
    Private txtMyHostname As System.Windows.Forms.TextBox
    Private labelMyHost As System.Windows.Forms.Label
    Private labelMyPwd As System.Windows.Forms.Label
    Private labelMyLogin As System.Windows.Forms.Label
    Private labelMyDB As System.Windows.Forms.Label
    Private pnCsv As System.Windows.Forms.GroupBox
    Private numCsvOption As System.Windows.Forms.NumericUpDown
    Private labelCsvOption As System.Windows.Forms.Label
    Private labelCsvOptionUnit As System.Windows.Forms.Label
    Private txtCsvDelimiter As System.Windows.Forms.TextBox
    Private labelCsvDelimiter As System.Windows.Forms.Label
    Private txtCsvPath As System.Windows.Forms.TextBox
    Private labelCsvPath As System.Windows.Forms.Label
    Private txtCommandText As System.Windows.Forms.TextBox
    Private btnCsvPathSelect As System.Windows.Forms.Button
    Private chkTruncateExistingTables As System.Windows.Forms.CheckBox
End Class
