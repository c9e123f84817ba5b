Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "MC Designer Code"
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me._splitContainer = New System.Windows.Forms.SplitContainer
        Me._treeMain = New System.Windows.Forms.TreeView
        Me._storageSettingsApplet = New StorageSettingsApplet
        Me._aggregatorApplet = New FlowCollector.Applets.AggregatorEdit
        Me._servicesController = New FlowCollector.Applets.ServicesController
        Me._logView = New FlowCollector.Applets.ServicesLogEdit
        Me._toolStripMain = New System.Windows.Forms.ToolStrip
        Me._toolbarRun = New System.Windows.Forms.ToolStripButton
        Me._toolstripSearch = New System.Windows.Forms.ToolStripTextBox
        Me._sep1 = New System.Windows.Forms.ToolStripSeparator
        Me._buttonHistory = New System.Windows.Forms.ToolStripButton
        Me._logUpButton = New System.Windows.Forms.ToolStripButton
        Me._logDownButton = New System.Windows.Forms.ToolStripButton
        Me._toolbarSeparator = New System.Windows.Forms.ToolStripSeparator
        Me._toolbarRelayAdmin = New System.Windows.Forms.ToolStripButton
        Me._menuStripMain = New System.Windows.Forms.MenuStrip
        Me._mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuFileNew = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuFileSep = New System.Windows.Forms.ToolStripSeparator
        Me._mnuFileExit = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuTools = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuToolsRemake = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuToolsRecover = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuSep3 = New System.Windows.Forms.ToolStripSeparator
        Me._mnuToolsOptions = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuSearch = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuSimpleSearch = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuAdvancedSearch = New System.Windows.Forms.ToolStripMenuItem
        Me._splitContainer.Panel1.SuspendLayout()
        Me._splitContainer.Panel2.SuspendLayout()
        Me._splitContainer.SuspendLayout()
        Me._toolStripMain.SuspendLayout()
        Me._menuStripMain.SuspendLayout()
        Me.SuspendLayout()
        '
        '_splitContainer
        '
        resources.ApplyResources(Me._splitContainer, "_splitContainer")
        Me._splitContainer.Name = "_splitContainer"
        '
        '_splitContainer.Panel1
        '
        Me._splitContainer.Panel1.Controls.Add(Me._treeMain)
        '
        '_splitContainer.Panel2
        '
        Me._splitContainer.Panel2.Controls.Add(Me._storageSettingsApplet)
        Me._splitContainer.Panel2.Controls.Add(Me._aggregatorApplet)
        Me._splitContainer.Panel2.Controls.Add(Me._servicesController)
        Me._splitContainer.Panel2.Controls.Add(Me._logView)
        '
        '_treeMain
        '
        resources.ApplyResources(Me._treeMain, "_treeMain")
        Me._treeMain.FullRowSelect = True
        Me._treeMain.HideSelection = False
        Me._treeMain.Name = "_treeMain"
        Me._treeMain.Nodes.AddRange(New System.Windows.Forms.TreeNode() {CType(resources.GetObject("_treeMain.Nodes"), System.Windows.Forms.TreeNode), CType(resources.GetObject("_treeMain.Nodes1"), System.Windows.Forms.TreeNode), CType(resources.GetObject("_treeMain.Nodes2"), System.Windows.Forms.TreeNode), CType(resources.GetObject("_treeMain.Nodes3"), System.Windows.Forms.TreeNode), CType(resources.GetObject("_treeMain.Nodes4"), System.Windows.Forms.TreeNode), CType(resources.GetObject("_treeMain.Nodes5"), System.Windows.Forms.TreeNode)})
        Me._treeMain.ShowLines = False
        Me._treeMain.ShowRootLines = False
        AddHandler Me._treeMain.AfterSelect, AddressOf Me._treeMain_AfterSelect
        '
        '_storageSettingsApplet
        '
        resources.ApplyResources(Me._storageSettingsApplet, ResourceStrings.GetString(1690997369))
        Me._storageSettingsApplet.Name = ResourceStrings.GetString(1690997369)
        '
        '_aggregatorApplet
        '
        resources.ApplyResources(Me._aggregatorApplet, "_aggregatorApplet")
        Me._aggregatorApplet.Name = "_aggregatorApplet"
        '
        '_servicesController
        '
        resources.ApplyResources(Me._servicesController, "_servicesController")
        Me._servicesController.BackColor = System.Drawing.SystemColors.ButtonFace
        Me._servicesController.Name = "_servicesController"
        '
        '_logView
        '
        resources.ApplyResources(Me._logView, "_logView")
        Me._logView.Name = "_logView"
        '
        '_toolStripMain
        '
        Me._toolStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._toolbarRun, Me._toolstripSearch, Me._sep1, Me._buttonHistory, Me._logUpButton, Me._logDownButton, Me._toolbarSeparator, Me._toolbarRelayAdmin})
        resources.ApplyResources(Me._toolStripMain, "_toolStripMain")
        Me._toolStripMain.Name = "_toolStripMain"
        '
        '_toolbarRun
        '
        Me._toolbarRun.Image = LocalizedResources.GetErrorImage()
        resources.ApplyResources(Me._toolbarRun, "_toolbarRun")
        Me._toolbarRun.Name = "_toolbarRun"
        AddHandler Me._toolbarRun.Click, AddressOf Me.toolbarButton_Click
        '
        '_toolstripSearch
        '
        Me._toolstripSearch.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me._toolstripSearch.Name = "_toolstripSearch"
        resources.ApplyResources(Me._toolstripSearch, "_toolstripSearch")
        AddHandler Me._toolstripSearch.Click, AddressOf Me.textSearch_TextChanged
        AddHandler Me._toolstripSearch.TextChanged, AddressOf Me.textSearch_TextChanged
        '
        '_sep1
        '
        Me._sep1.Name = "_sep1"
        resources.ApplyResources(Me._sep1, "_sep1")
        '
        '_buttonHistory
        '
        Me._buttonHistory.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me._buttonHistory.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._buttonHistory.Image = LocalizedResources.GetWarningImage()
        resources.ApplyResources(Me._buttonHistory, "_buttonHistory")
        Me._buttonHistory.Name = "_buttonHistory"
        AddHandler Me._buttonHistory.Click, AddressOf Me._about_Click
        '
        '_logUpButton
        '
        Me._logUpButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me._logUpButton.Image = ImageResources.GetSearchImage()
        resources.ApplyResources(Me._logUpButton, "_logUpButton")
        Me._logUpButton.Name = "_logUpButton"
        AddHandler Me._logUpButton.Click, AddressOf Me._activate_Click
        '
        '_logDownButton
        '
        Me._logDownButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me._logDownButton.Image = ImageResources.GetDownImage()
        resources.ApplyResources(Me._logDownButton, "_logDownButton")
        Me._logDownButton.Name = "_logDownButton"
        AddHandler Me._logDownButton.Click, AddressOf Me._mnuHelp_Click
        '
        '_toolbarSeparator
        '
        Me._toolbarSeparator.Name = "_toolbarSeparator"
        resources.ApplyResources(Me._toolbarSeparator, "_toolbarSeparator")
        '
        '_toolbarRelayAdmin
        '
        Me._toolbarRelayAdmin.Image = ImageResources.GetSearchImage()
        resources.ApplyResources(Me._toolbarRelayAdmin, "_toolbarRelayAdmin")
        Me._toolbarRelayAdmin.Name = "_toolbarRelayAdmin"
        AddHandler Me._toolbarRelayAdmin.Click, AddressOf Me._history_Click
        '
        '_menuStripMain
        '
        Me._menuStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuFile, Me._mnuTools, Me._mnuSearch})
        resources.ApplyResources(Me._menuStripMain, "_menuStripMain")
        Me._menuStripMain.Name = "_menuStripMain"
        '
        '_mnuFile
        '
        Me._mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuFileNew, Me._mnuFileSep, Me._mnuFileExit})
        Me._mnuFile.Name = "_mnuFile"
        resources.ApplyResources(Me._mnuFile, "_mnuFile")
        '
        '_mnuFileNew
        '
        Me._mnuFileNew.Name = "_mnuFileNew"
        resources.ApplyResources(Me._mnuFileNew, "_mnuFileNew")
        '
        '_mnuFileSep
        '
        Me._mnuFileSep.Name = "_mnuFileSep"
        resources.ApplyResources(Me._mnuFileSep, "_mnuFileSep")
        '
        '_mnuFileExit
        '
        Me._mnuFileExit.Name = "_mnuFileExit"
        resources.ApplyResources(Me._mnuFileExit, "_mnuFileExit")
        AddHandler Me._mnuFileExit.Click, AddressOf Me._mnuExit_Click
        '
        '_mnuTools
        '
        Me._mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuToolsRemake, Me._mnuToolsRecover, Me._mnuSep3, Me._mnuToolsOptions})
        Me._mnuTools.Name = "_mnuTools"
        resources.ApplyResources(Me._mnuTools, "_mnuTools")
        '
        '_mnuToolsRemake
        '
        Me._mnuToolsRemake.Name = "_mnuToolsRemake"
        resources.ApplyResources(Me._mnuToolsRemake, "_mnuToolsRemake")
        '
        '_mnuToolsRecover
        '
        Me._mnuToolsRecover.Name = "_mnuToolsRecover"
        resources.ApplyResources(Me._mnuToolsRecover, "_mnuToolsRecover")
        AddHandler Me._mnuToolsRecover.Click, AddressOf Me._mnuOptions_Click
        '
        '_mnuSep3
        '
        Me._mnuSep3.Name = "_mnuSep3"
        resources.ApplyResources(Me._mnuSep3, "_mnuSep3")
        '
        '_mnuToolsOptions
        '
        Me._mnuToolsOptions.Name = "_mnuToolsOptions"
        resources.ApplyResources(Me._mnuToolsOptions, "_mnuToolsOptions")
        '
        '_mnuSearch
        '
        Me._mnuSearch.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuSimpleSearch, Me._mnuAdvancedSearch})
        Me._mnuSearch.Name = "_mnuSearch"
        resources.ApplyResources(Me._mnuSearch, "_mnuSearch")
        '
        '_mnuSimpleSearch
        '
        Me._mnuSimpleSearch.Name = "_mnuSimpleSearch"
        resources.ApplyResources(Me._mnuSimpleSearch, "_mnuSimpleSearch")
        AddHandler Me._mnuSimpleSearch.Click, AddressOf Me._mnuHelp_Click
        '
        '_mnuAdvancedSearch
        '
        Me._mnuAdvancedSearch.Name = "_mnuAdvancedSearch"
        resources.ApplyResources(Me._mnuAdvancedSearch, "_mnuAdvancedSearch")
        '
        'MainForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._menuStripMain)
        Me.Controls.Add(Me._splitContainer)
        Me.Controls.Add(Me._toolStripMain)
        Me.MainMenuStrip = Me._menuStripMain
        Me.Name = "MCHost"
        AddHandler Me.FormClosing, AddressOf Me.MainForm_FormClosing
        AddHandler Me.Load, AddressOf Me.MainForm_Load
        Me._splitContainer.Panel1.ResumeLayout(False)
        Me._splitContainer.Panel2.ResumeLayout(False)
        Me._splitContainer.ResumeLayout(False)
        Me._toolStripMain.ResumeLayout(False)
        Me._toolStripMain.PerformLayout()
        Me._menuStripMain.ResumeLayout(False)
        Me._menuStripMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

#Region "Fields"
    Private components As System.ComponentModel.IContainer
    Private _splitContainer As System.Windows.Forms.SplitContainer
    Private _toolStripMain As System.Windows.Forms.ToolStrip
    Private _toolbarRun As System.Windows.Forms.ToolStripButton
    Private _menuStripMain As System.Windows.Forms.MenuStrip
    Private _mnuFile As System.Windows.Forms.ToolStripMenuItem
    Private _mnuFileNew As System.Windows.Forms.ToolStripMenuItem
    Private _mnuFileSep As System.Windows.Forms.ToolStripSeparator
    Private _mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Private _mnuTools As System.Windows.Forms.ToolStripMenuItem
    Private _mnuToolsRemake As System.Windows.Forms.ToolStripMenuItem
    Private _mnuToolsRecover As System.Windows.Forms.ToolStripMenuItem
    Private _mnuSearch As System.Windows.Forms.ToolStripMenuItem
    Private _mnuSimpleSearch As System.Windows.Forms.ToolStripMenuItem
    Private _mnuAdvancedSearch As System.Windows.Forms.ToolStripMenuItem
    Private _mnuSep3 As System.Windows.Forms.ToolStripSeparator
    Private _mnuToolsOptions As System.Windows.Forms.ToolStripMenuItem
    Private _servicesController As FlowCollector.Applets.ServicesController
    Private _logView As FlowCollector.Applets.ServicesLogEdit
    Private _toolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Private _aggregatorApplet As FlowCollector.Applets.AggregatorEdit
    Private _toolstripSearch As System.Windows.Forms.ToolStripTextBox
    Private _storageSettingsApplet As StorageSettingsApplet
    Private _sep1 As System.Windows.Forms.ToolStripSeparator
    Private _logUpButton As System.Windows.Forms.ToolStripButton
    Private _logDownButton As System.Windows.Forms.ToolStripButton
    Private _treeMain As System.Windows.Forms.TreeView
    Private _buttonHistory As System.Windows.Forms.ToolStripButton
    Private _toolbarRelayAdmin As System.Windows.Forms.ToolStripButton
#End Region

End Class
