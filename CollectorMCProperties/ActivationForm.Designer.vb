Partial Class ActivationForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ActivationForm))
        Me.IconProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.txtRequestSerial = New System.Windows.Forms.TextBox
        Me.wizActivation = New QuataRo.Shared.Components.WizardBuilder.Wizard
        Me.PageChooseAction = New QuataRo.Shared.Components.WizardBuilder.WizardPage
        Me.cmdRegisterNoSerial = New QuataRo.Shared.Components.UI.CommandLink
        Me.cmdLinkActiveKey = New QuataRo.Shared.Components.UI.CommandLink
        Me.cmdActivate = New QuataRo.Shared.Components.UI.CommandLink
        Me.cmdRegister = New QuataRo.Shared.Components.UI.CommandLink
        Me.PageRequestNoSerial = New QuataRo.Shared.Components.WizardBuilder.WizardPage
        Me.lblComment = New System.Windows.Forms.Label
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.lblEmail = New System.Windows.Forms.Label
        Me.txtEmail = New System.Windows.Forms.TextBox
        Me.lblAddress = New System.Windows.Forms.Label
        Me.txtAddress = New System.Windows.Forms.TextBox
        Me.lblOwner = New System.Windows.Forms.Label
        Me.txtOwner = New System.Windows.Forms.TextBox
        Me.lblContact = New System.Windows.Forms.Label
        Me.txtContact = New System.Windows.Forms.TextBox
        Me.picRegDescription = New System.Windows.Forms.PictureBox
        Me.lblHWIDDescription = New System.Windows.Forms.Label
        Me.lblActivationRequestDescription = New System.Windows.Forms.Label
        Me.PageRequestSerial = New QuataRo.Shared.Components.WizardBuilder.WizardPage
        Me.lblRequestComment = New System.Windows.Forms.Label
        Me.txtRequestComment = New System.Windows.Forms.TextBox
        Me.lblRequestEmail = New System.Windows.Forms.Label
        Me.txtRequestEmail = New System.Windows.Forms.TextBox
        Me.lblRequestSerial = New System.Windows.Forms.Label
        Me.picInfoRequest1 = New System.Windows.Forms.PictureBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblRequestSerialDescription = New System.Windows.Forms.Label
        Me.PageActivation = New QuataRo.Shared.Components.WizardBuilder.WizardPage
        Me.btnChooseFile = New System.Windows.Forms.Button
        Me.txtActivationKeyPath = New System.Windows.Forms.TextBox
        Me.lblChooseActivationKeyDescription = New System.Windows.Forms.Label
        Me.PageActivationInfo = New QuataRo.Shared.Components.WizardBuilder.WizardPage
        Me.lblActivateAttributes = New System.Windows.Forms.Label
        Me.lstActivateAttributes = New System.Windows.Forms.ListBox
        Me.txtActivateSupportTo = New System.Windows.Forms.TextBox
        Me.lblActivateSupportTo = New System.Windows.Forms.Label
        Me.lblActivateDescription = New System.Windows.Forms.Label
        Me.txtActivateDescription = New System.Windows.Forms.TextBox
        Me.txtActivateSerial = New System.Windows.Forms.TextBox
        Me.lblActivateOwner = New System.Windows.Forms.Label
        Me.txtActivateOwner = New System.Windows.Forms.TextBox
        Me.lblActivateSerial = New System.Windows.Forms.Label
        Me.txtActivateValidTo = New System.Windows.Forms.TextBox
        Me.lblActivateValidTo = New System.Windows.Forms.Label
        Me.lblActivationKeyValidation = New System.Windows.Forms.Label
        Me.PageFinish = New QuataRo.Shared.Components.WizardBuilder.WizardPage
        Me.lblFinishText = New System.Windows.Forms.LinkLabel
        Me.PageCurrentKey = New QuataRo.Shared.Components.WizardBuilder.WizardPage
        Me.lblKeyAttributes = New System.Windows.Forms.Label
        Me.lstKeyAttributes = New System.Windows.Forms.ListBox
        Me.txtKeySupportTo = New System.Windows.Forms.TextBox
        Me.lblKeySupportTo = New System.Windows.Forms.Label
        Me.lblKeyDescription = New System.Windows.Forms.Label
        Me.txtKeyDescription = New System.Windows.Forms.TextBox
        Me.txtKeySerial = New System.Windows.Forms.TextBox
        Me.lblKeyOwner = New System.Windows.Forms.Label
        Me.txtKeyOwner = New System.Windows.Forms.TextBox
        Me.lblKeySerial = New System.Windows.Forms.Label
        Me.txtKeyValidTo = New System.Windows.Forms.TextBox
        Me.lblKeyValidTo = New System.Windows.Forms.Label
        Me.lblKeyError = New System.Windows.Forms.Label
        CType(Me.IconProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wizActivation.SuspendLayout()
        Me.PageChooseAction.SuspendLayout()
        Me.PageRequestNoSerial.SuspendLayout()
        CType(Me.picRegDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageRequestSerial.SuspendLayout()
        CType(Me.picInfoRequest1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageActivation.SuspendLayout()
        Me.PageActivationInfo.SuspendLayout()
        Me.PageFinish.SuspendLayout()
        Me.PageCurrentKey.SuspendLayout()
        Me.SuspendLayout()
        '
        'IconProvider
        '
        Me.IconProvider.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.IconProvider.ContainerControl = Me
        resources.ApplyResources(Me.IconProvider, "IconProvider")
        '
        'txtRequestSerial
        '
        resources.ApplyResources(Me.txtRequestSerial, "txtRequestSerial")
        Me.IconProvider.SetIconPadding(Me.txtRequestSerial, CInt(resources.GetObject("txtRequestSerial.IconPadding")))
        Me.txtRequestSerial.Name = "txtRequestSerial"
        '
        'wizActivation
        '
        Me.wizActivation.Controls.Add(Me.PageRequestNoSerial)
        Me.wizActivation.Controls.Add(Me.PageRequestSerial)
        Me.wizActivation.Controls.Add(Me.PageChooseAction)
        Me.wizActivation.Controls.Add(Me.PageActivation)
        Me.wizActivation.Controls.Add(Me.PageActivationInfo)
        Me.wizActivation.Controls.Add(Me.PageFinish)
        Me.wizActivation.Controls.Add(Me.PageCurrentKey)
        Me.wizActivation.HeaderImage = Resources2.GetImage02()
        resources.ApplyResources(Me.wizActivation, "wizActivation")
        Me.wizActivation.Name = "wizActivation"
        Me.wizActivation.Pages.AddRange(New QuataRo.Shared.Components.WizardBuilder.WizardPage() {Me.PageChooseAction, Me.PageRequestSerial, Me.PageRequestNoSerial, Me.PageCurrentKey, Me.PageActivation, Me.PageActivationInfo, Me.PageFinish})
        Me.wizActivation.WelcomeImage = Resources2.GetImage03()
        '
        'PageChooseAction
        '
        Me.PageChooseAction.BackVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Hide
        Me.PageChooseAction.CancelVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.[Default]
        Me.PageChooseAction.Controls.Add(Me.cmdRegisterNoSerial)
        Me.PageChooseAction.Controls.Add(Me.cmdLinkActiveKey)
        Me.PageChooseAction.Controls.Add(Me.cmdActivate)
        Me.PageChooseAction.Controls.Add(Me.cmdRegister)
        resources.ApplyResources(Me.PageChooseAction, "PageChooseAction")
        Me.PageChooseAction.Name = "PageChooseAction"
        Me.PageChooseAction.NextPage = Nothing
        Me.PageChooseAction.NextVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Hide
        Me.PageChooseAction.PreviousPage = Nothing
        '
        'cmdRegisterNoSerial
        '
        resources.ApplyResources(Me.cmdRegisterNoSerial, "cmdRegisterNoSerial")
        Me.cmdRegisterNoSerial.Image = Nothing
        Me.cmdRegisterNoSerial.ImageVerticalAlign = QuataRo.Shared.Components.UI.CommandLink.VerticalAlign.Middle
        Me.cmdRegisterNoSerial.Name = "cmdRegisterNoSerial"
        Me.cmdRegisterNoSerial.UseVisualStyleBackColor = True
        '
        'cmdLinkActiveKey
        '
        resources.ApplyResources(Me.cmdLinkActiveKey, "cmdLinkActiveKey")
        Me.cmdLinkActiveKey.Image = Nothing
        Me.cmdLinkActiveKey.ImageVerticalAlign = QuataRo.Shared.Components.UI.CommandLink.VerticalAlign.Middle
        Me.cmdLinkActiveKey.Name = "cmdLinkActiveKey"
        Me.cmdLinkActiveKey.UseVisualStyleBackColor = True
        '
        'cmdActivate
        '
        resources.ApplyResources(Me.cmdActivate, "cmdActivate")
        Me.cmdActivate.Image = Nothing
        Me.cmdActivate.ImageVerticalAlign = QuataRo.Shared.Components.UI.CommandLink.VerticalAlign.Middle
        Me.cmdActivate.Name = "cmdActivate"
        Me.cmdActivate.UseVisualStyleBackColor = True
        '
        'cmdRegister
        '
        resources.ApplyResources(Me.cmdRegister, "cmdRegister")
        Me.cmdRegister.Image = Nothing
        Me.cmdRegister.ImageVerticalAlign = QuataRo.Shared.Components.UI.CommandLink.VerticalAlign.Middle
        Me.cmdRegister.Name = "cmdRegister"
        Me.cmdRegister.UseVisualStyleBackColor = True
        '
        'PageRequestNoSerial
        '
        Me.PageRequestNoSerial.BackVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Show
        Me.PageRequestNoSerial.CancelVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.[Default]
        Me.PageRequestNoSerial.Controls.Add(Me.lblComment)
        Me.PageRequestNoSerial.Controls.Add(Me.txtComment)
        Me.PageRequestNoSerial.Controls.Add(Me.lblEmail)
        Me.PageRequestNoSerial.Controls.Add(Me.txtEmail)
        Me.PageRequestNoSerial.Controls.Add(Me.lblAddress)
        Me.PageRequestNoSerial.Controls.Add(Me.txtAddress)
        Me.PageRequestNoSerial.Controls.Add(Me.lblOwner)
        Me.PageRequestNoSerial.Controls.Add(Me.txtOwner)
        Me.PageRequestNoSerial.Controls.Add(Me.lblContact)
        Me.PageRequestNoSerial.Controls.Add(Me.txtContact)
        Me.PageRequestNoSerial.Controls.Add(Me.picRegDescription)
        Me.PageRequestNoSerial.Controls.Add(Me.lblHWIDDescription)
        Me.PageRequestNoSerial.Controls.Add(Me.lblActivationRequestDescription)
        resources.ApplyResources(Me.PageRequestNoSerial, "PageRequestNoSerial")
        Me.PageRequestNoSerial.Name = "PageRequestNoSerial"
        Me.PageRequestNoSerial.NextPage = Nothing
        Me.PageRequestNoSerial.NextVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Show
        Me.PageRequestNoSerial.PreviousPage = Me.PageChooseAction
        '
        'lblComment
        '
        resources.ApplyResources(Me.lblComment, "lblComment")
        Me.lblComment.Name = "lblComment"
        '
        'txtComment
        '
        resources.ApplyResources(Me.txtComment, "txtComment")
        Me.txtComment.Name = "txtComment"
        '
        'lblEmail
        '
        resources.ApplyResources(Me.lblEmail, "lblEmail")
        Me.lblEmail.Name = "lblEmail"
        '
        'txtEmail
        '
        resources.ApplyResources(Me.txtEmail, "txtEmail")
        Me.txtEmail.Name = "txtEmail"
        '
        'lblAddress
        '
        resources.ApplyResources(Me.lblAddress, "lblAddress")
        Me.lblAddress.Name = "lblAddress"
        '
        'txtAddress
        '
        resources.ApplyResources(Me.txtAddress, "txtAddress")
        Me.txtAddress.Name = "txtAddress"
        '
        'lblOwner
        '
        resources.ApplyResources(Me.lblOwner, "lblOwner")
        Me.lblOwner.Name = "lblOwner"
        '
        'txtOwner
        '
        resources.ApplyResources(Me.txtOwner, "txtOwner")
        Me.txtOwner.Name = "txtOwner"
        '
        'lblContact
        '
        resources.ApplyResources(Me.lblContact, "lblContact")
        Me.lblContact.Name = "lblContact"
        '
        'txtContact
        '
        resources.ApplyResources(Me.txtContact, "txtContact")
        Me.txtContact.Name = "txtContact"
        '
        'picRegDescription
        '
        Me.picRegDescription.Image = Resources2.GetImage01()
        resources.ApplyResources(Me.picRegDescription, "picRegDescription")
        Me.picRegDescription.Name = "picRegDescription"
        Me.picRegDescription.TabStop = False
        '
        'lblHWIDDescription
        '
        resources.ApplyResources(Me.lblHWIDDescription, "lblHWIDDescription")
        Me.lblHWIDDescription.Name = "lblHWIDDescription"
        '
        'lblActivationRequestDescription
        '
        resources.ApplyResources(Me.lblActivationRequestDescription, "lblActivationRequestDescription")
        Me.lblActivationRequestDescription.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblActivationRequestDescription.Name = "lblActivationRequestDescription"
        '
        'PageRequestSerial
        '
        Me.PageRequestSerial.BackVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Show
        Me.PageRequestSerial.CancelVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.[Default]
        Me.PageRequestSerial.Controls.Add(Me.lblRequestComment)
        Me.PageRequestSerial.Controls.Add(Me.txtRequestComment)
        Me.PageRequestSerial.Controls.Add(Me.lblRequestEmail)
        Me.PageRequestSerial.Controls.Add(Me.txtRequestEmail)
        Me.PageRequestSerial.Controls.Add(Me.lblRequestSerial)
        Me.PageRequestSerial.Controls.Add(Me.picInfoRequest1)
        Me.PageRequestSerial.Controls.Add(Me.txtRequestSerial)
        Me.PageRequestSerial.Controls.Add(Me.Label2)
        Me.PageRequestSerial.Controls.Add(Me.lblRequestSerialDescription)
        resources.ApplyResources(Me.PageRequestSerial, "PageRequestSerial")
        Me.PageRequestSerial.Name = "PageRequestSerial"
        Me.PageRequestSerial.NextPage = Nothing
        Me.PageRequestSerial.NextVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Show
        Me.PageRequestSerial.PreviousPage = Me.PageChooseAction
        '
        'lblRequestComment
        '
        resources.ApplyResources(Me.lblRequestComment, "lblRequestComment")
        Me.lblRequestComment.Name = "lblRequestComment"
        '
        'txtRequestComment
        '
        resources.ApplyResources(Me.txtRequestComment, "txtRequestComment")
        Me.txtRequestComment.Name = "txtRequestComment"
        '
        'lblRequestEmail
        '
        resources.ApplyResources(Me.lblRequestEmail, "lblRequestEmail")
        Me.lblRequestEmail.Name = "lblRequestEmail"
        '
        'txtRequestEmail
        '
        resources.ApplyResources(Me.txtRequestEmail, "txtRequestEmail")
        Me.txtRequestEmail.Name = "txtRequestEmail"
        '
        'lblRequestSerial
        '
        resources.ApplyResources(Me.lblRequestSerial, "lblRequestSerial")
        Me.lblRequestSerial.Name = "lblRequestSerial"
        '
        'picInfoRequest1
        '
        Me.picInfoRequest1.Image = Resources2.GetImage01()
        resources.ApplyResources(Me.picInfoRequest1, "picInfoRequest1")
        Me.picInfoRequest1.Name = "picInfoRequest1"
        Me.picInfoRequest1.TabStop = False
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'lblRequestSerialDescription
        '
        resources.ApplyResources(Me.lblRequestSerialDescription, "lblRequestSerialDescription")
        Me.lblRequestSerialDescription.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblRequestSerialDescription.Name = "lblRequestSerialDescription"
        '
        'PageActivation
        '
        Me.PageActivation.BackVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Show
        Me.PageActivation.CancelVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.[Default]
        Me.PageActivation.Controls.Add(Me.btnChooseFile)
        Me.PageActivation.Controls.Add(Me.txtActivationKeyPath)
        Me.PageActivation.Controls.Add(Me.lblChooseActivationKeyDescription)
        resources.ApplyResources(Me.PageActivation, "PageActivation")
        Me.PageActivation.Name = "PageActivation"
        Me.PageActivation.NextPage = Nothing
        Me.PageActivation.NextVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Show
        Me.PageActivation.PreviousPage = Me.PageChooseAction
        '
        'btnChooseFile
        '
        resources.ApplyResources(Me.btnChooseFile, "btnChooseFile")
        Me.btnChooseFile.Name = "btnChooseFile"
        Me.btnChooseFile.UseVisualStyleBackColor = True
        '
        'txtActivationKeyPath
        '
        resources.ApplyResources(Me.txtActivationKeyPath, "txtActivationKeyPath")
        Me.txtActivationKeyPath.Name = "txtActivationKeyPath"
        '
        'lblChooseActivationKeyDescription
        '
        Me.lblChooseActivationKeyDescription.ForeColor = System.Drawing.Color.DarkBlue
        resources.ApplyResources(Me.lblChooseActivationKeyDescription, "lblChooseActivationKeyDescription")
        Me.lblChooseActivationKeyDescription.Name = "lblChooseActivationKeyDescription"
        '
        'PageActivationInfo
        '
        Me.PageActivationInfo.BackVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Show
        Me.PageActivationInfo.CancelVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.[Default]
        Me.PageActivationInfo.Controls.Add(Me.lblActivateAttributes)
        Me.PageActivationInfo.Controls.Add(Me.lstActivateAttributes)
        Me.PageActivationInfo.Controls.Add(Me.txtActivateSupportTo)
        Me.PageActivationInfo.Controls.Add(Me.lblActivateSupportTo)
        Me.PageActivationInfo.Controls.Add(Me.lblActivateDescription)
        Me.PageActivationInfo.Controls.Add(Me.txtActivateDescription)
        Me.PageActivationInfo.Controls.Add(Me.txtActivateSerial)
        Me.PageActivationInfo.Controls.Add(Me.lblActivateOwner)
        Me.PageActivationInfo.Controls.Add(Me.txtActivateOwner)
        Me.PageActivationInfo.Controls.Add(Me.lblActivateSerial)
        Me.PageActivationInfo.Controls.Add(Me.txtActivateValidTo)
        Me.PageActivationInfo.Controls.Add(Me.lblActivateValidTo)
        Me.PageActivationInfo.Controls.Add(Me.lblActivationKeyValidation)
        resources.ApplyResources(Me.PageActivationInfo, "PageActivationInfo")
        Me.PageActivationInfo.Name = "PageActivationInfo"
        Me.PageActivationInfo.NextPage = Nothing
        Me.PageActivationInfo.NextVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.[Default]
        Me.PageActivationInfo.PreviousPage = Nothing
        '
        'lblActivateAttributes
        '
        resources.ApplyResources(Me.lblActivateAttributes, "lblActivateAttributes")
        Me.lblActivateAttributes.Name = "lblActivateAttributes"
        '
        'lstActivateAttributes
        '
        Me.lstActivateAttributes.FormattingEnabled = True
        resources.ApplyResources(Me.lstActivateAttributes, "lstActivateAttributes")
        Me.lstActivateAttributes.Name = "lstActivateAttributes"
        '
        'txtActivateSupportTo
        '
        resources.ApplyResources(Me.txtActivateSupportTo, "txtActivateSupportTo")
        Me.txtActivateSupportTo.BackColor = System.Drawing.SystemColors.Window
        Me.txtActivateSupportTo.Name = "txtActivateSupportTo"
        Me.txtActivateSupportTo.ReadOnly = True
        '
        'lblActivateSupportTo
        '
        resources.ApplyResources(Me.lblActivateSupportTo, "lblActivateSupportTo")
        Me.lblActivateSupportTo.Name = "lblActivateSupportTo"
        '
        'lblActivateDescription
        '
        resources.ApplyResources(Me.lblActivateDescription, "lblActivateDescription")
        Me.lblActivateDescription.Name = "lblActivateDescription"
        '
        'txtActivateDescription
        '
        resources.ApplyResources(Me.txtActivateDescription, "txtActivateDescription")
        Me.txtActivateDescription.BackColor = System.Drawing.SystemColors.Window
        Me.txtActivateDescription.Name = "txtActivateDescription"
        Me.txtActivateDescription.ReadOnly = True
        '
        'txtActivateSerial
        '
        resources.ApplyResources(Me.txtActivateSerial, "txtActivateSerial")
        Me.txtActivateSerial.BackColor = System.Drawing.SystemColors.Window
        Me.txtActivateSerial.Name = "txtActivateSerial"
        Me.txtActivateSerial.ReadOnly = True
        '
        'lblActivateOwner
        '
        resources.ApplyResources(Me.lblActivateOwner, "lblActivateOwner")
        Me.lblActivateOwner.Name = "lblActivateOwner"
        '
        'txtActivateOwner
        '
        resources.ApplyResources(Me.txtActivateOwner, "txtActivateOwner")
        Me.txtActivateOwner.BackColor = System.Drawing.SystemColors.Window
        Me.txtActivateOwner.Name = "txtActivateOwner"
        Me.txtActivateOwner.ReadOnly = True
        '
        'lblActivateSerial
        '
        resources.ApplyResources(Me.lblActivateSerial, "lblActivateSerial")
        Me.lblActivateSerial.Name = "lblActivateSerial"
        '
        'txtActivateValidTo
        '
        resources.ApplyResources(Me.txtActivateValidTo, "txtActivateValidTo")
        Me.txtActivateValidTo.BackColor = System.Drawing.SystemColors.Window
        Me.txtActivateValidTo.Name = "txtActivateValidTo"
        Me.txtActivateValidTo.ReadOnly = True
        '
        'lblActivateValidTo
        '
        resources.ApplyResources(Me.lblActivateValidTo, "lblActivateValidTo")
        Me.lblActivateValidTo.Name = "lblActivateValidTo"
        '
        'lblActivationKeyValidation
        '
        Me.lblActivationKeyValidation.ForeColor = System.Drawing.Color.DarkBlue
        resources.ApplyResources(Me.lblActivationKeyValidation, "lblActivationKeyValidation")
        Me.lblActivationKeyValidation.Name = "lblActivationKeyValidation"
        '
        'PageFinish
        '
        Me.PageFinish.BackVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Hide
        Me.PageFinish.CancelVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Show
        Me.PageFinish.Controls.Add(Me.lblFinishText)
        resources.ApplyResources(Me.PageFinish, "PageFinish")
        Me.PageFinish.Name = "PageFinish"
        Me.PageFinish.NextPage = Nothing
        Me.PageFinish.NextVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Hide
        Me.PageFinish.PreviousPage = Nothing
        Me.PageFinish.Style = QuataRo.Shared.Components.WizardBuilder.WizardPageStyle.Finish
        '
        'lblFinishText
        '
        resources.ApplyResources(Me.lblFinishText, "lblFinishText")
        Me.lblFinishText.BackColor = System.Drawing.Color.Transparent
        Me.lblFinishText.Name = "lblFinishText"
        '
        'PageCurrentKey
        '
        Me.PageCurrentKey.BackVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Show
        Me.PageCurrentKey.CancelVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.[Default]
        Me.PageCurrentKey.Controls.Add(Me.lblKeyAttributes)
        Me.PageCurrentKey.Controls.Add(Me.lstKeyAttributes)
        Me.PageCurrentKey.Controls.Add(Me.txtKeySupportTo)
        Me.PageCurrentKey.Controls.Add(Me.lblKeySupportTo)
        Me.PageCurrentKey.Controls.Add(Me.lblKeyDescription)
        Me.PageCurrentKey.Controls.Add(Me.txtKeyDescription)
        Me.PageCurrentKey.Controls.Add(Me.txtKeySerial)
        Me.PageCurrentKey.Controls.Add(Me.lblKeyOwner)
        Me.PageCurrentKey.Controls.Add(Me.txtKeyOwner)
        Me.PageCurrentKey.Controls.Add(Me.lblKeySerial)
        Me.PageCurrentKey.Controls.Add(Me.txtKeyValidTo)
        Me.PageCurrentKey.Controls.Add(Me.lblKeyValidTo)
        Me.PageCurrentKey.Controls.Add(Me.lblKeyError)
        resources.ApplyResources(Me.PageCurrentKey, "PageCurrentKey")
        Me.PageCurrentKey.Name = "PageCurrentKey"
        Me.PageCurrentKey.NextPage = Nothing
        Me.PageCurrentKey.NextVisible = QuataRo.Shared.Components.WizardBuilder.enumOverrideBoolean.Hide
        Me.PageCurrentKey.PreviousPage = Me.PageChooseAction
        '
        'lblKeyAttributes
        '
        resources.ApplyResources(Me.lblKeyAttributes, "lblKeyAttributes")
        Me.lblKeyAttributes.Name = "lblKeyAttributes"
        '
        'lstKeyAttributes
        '
        Me.lstKeyAttributes.FormattingEnabled = True
        resources.ApplyResources(Me.lstKeyAttributes, "lstKeyAttributes")
        Me.lstKeyAttributes.Name = "lstKeyAttributes"
        '
        'txtKeySupportTo
        '
        resources.ApplyResources(Me.txtKeySupportTo, "txtKeySupportTo")
        Me.txtKeySupportTo.BackColor = System.Drawing.SystemColors.Window
        Me.txtKeySupportTo.Name = "txtKeySupportTo"
        Me.txtKeySupportTo.ReadOnly = True
        '
        'lblKeySupportTo
        '
        resources.ApplyResources(Me.lblKeySupportTo, "lblKeySupportTo")
        Me.lblKeySupportTo.Name = "lblKeySupportTo"
        '
        'lblKeyDescription
        '
        resources.ApplyResources(Me.lblKeyDescription, "lblKeyDescription")
        Me.lblKeyDescription.Name = "lblKeyDescription"
        '
        'txtKeyDescription
        '
        resources.ApplyResources(Me.txtKeyDescription, "txtKeyDescription")
        Me.txtKeyDescription.BackColor = System.Drawing.SystemColors.Window
        Me.txtKeyDescription.Name = "txtKeyDescription"
        Me.txtKeyDescription.ReadOnly = True
        '
        'txtKeySerial
        '
        resources.ApplyResources(Me.txtKeySerial, "txtKeySerial")
        Me.txtKeySerial.BackColor = System.Drawing.SystemColors.Window
        Me.txtKeySerial.Name = "txtKeySerial"
        Me.txtKeySerial.ReadOnly = True
        '
        'lblKeyOwner
        '
        resources.ApplyResources(Me.lblKeyOwner, "lblKeyOwner")
        Me.lblKeyOwner.Name = "lblKeyOwner"
        '
        'txtKeyOwner
        '
        resources.ApplyResources(Me.txtKeyOwner, "txtKeyOwner")
        Me.txtKeyOwner.BackColor = System.Drawing.SystemColors.Window
        Me.txtKeyOwner.Name = "txtKeyOwner"
        Me.txtKeyOwner.ReadOnly = True
        '
        'lblKeySerial
        '
        resources.ApplyResources(Me.lblKeySerial, "lblKeySerial")
        Me.lblKeySerial.Name = "lblKeySerial"
        '
        'txtKeyValidTo
        '
        resources.ApplyResources(Me.txtKeyValidTo, "txtKeyValidTo")
        Me.txtKeyValidTo.BackColor = System.Drawing.SystemColors.Window
        Me.txtKeyValidTo.Name = "txtKeyValidTo"
        Me.txtKeyValidTo.ReadOnly = True
        '
        'lblKeyValidTo
        '
        resources.ApplyResources(Me.lblKeyValidTo, "lblKeyValidTo")
        Me.lblKeyValidTo.Name = "lblKeyValidTo"
        '
        'lblKeyError
        '
        resources.ApplyResources(Me.lblKeyError, "lblKeyError")
        Me.lblKeyError.ForeColor = System.Drawing.Color.DarkRed
        Me.lblKeyError.Name = "lblKeyError"
        '
        'ActivationForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.wizActivation)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PreRegister"
        CType(Me.IconProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wizActivation.ResumeLayout(False)
        Me.PageChooseAction.ResumeLayout(False)
        Me.PageRequestNoSerial.ResumeLayout(False)
        Me.PageRequestNoSerial.PerformLayout()
        CType(Me.picRegDescription, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageRequestSerial.ResumeLayout(False)
        Me.PageRequestSerial.PerformLayout()
        CType(Me.picInfoRequest1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageActivation.ResumeLayout(False)
        Me.PageActivation.PerformLayout()
        Me.PageActivationInfo.ResumeLayout(False)
        Me.PageActivationInfo.PerformLayout()
        Me.PageFinish.ResumeLayout(False)
        Me.PageCurrentKey.ResumeLayout(False)
        Me.PageCurrentKey.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents wizActivation As QuataRo.Shared.Components.WizardBuilder.Wizard
    Private WithEvents PageChooseAction As QuataRo.Shared.Components.WizardBuilder.WizardPage
    Private WithEvents PageRequestNoSerial As QuataRo.Shared.Components.WizardBuilder.WizardPage
    Private WithEvents PageCurrentKey As QuataRo.Shared.Components.WizardBuilder.WizardPage
    Private WithEvents PageActivation As QuataRo.Shared.Components.WizardBuilder.WizardPage
    Private WithEvents cmdRegister As QuataRo.Shared.Components.UI.CommandLink
    Private WithEvents cmdLinkActiveKey As QuataRo.Shared.Components.UI.CommandLink
    Private WithEvents cmdActivate As QuataRo.Shared.Components.UI.CommandLink
    Private WithEvents picRegDescription As System.Windows.Forms.PictureBox
    Private WithEvents lblHWIDDescription As System.Windows.Forms.Label
    Private WithEvents lblActivationRequestDescription As System.Windows.Forms.Label
    Private WithEvents btnChooseFile As System.Windows.Forms.Button
    Private WithEvents txtActivationKeyPath As System.Windows.Forms.TextBox
    Private WithEvents lblChooseActivationKeyDescription As System.Windows.Forms.Label
    Private WithEvents PageActivationInfo As QuataRo.Shared.Components.WizardBuilder.WizardPage
    Private WithEvents PageFinish As QuataRo.Shared.Components.WizardBuilder.WizardPage
    Private WithEvents lblFinishText As System.Windows.Forms.LinkLabel
    Private WithEvents lblKeyError As System.Windows.Forms.Label
    Private WithEvents lblActivationKeyValidation As System.Windows.Forms.Label
    Private WithEvents cmdRegisterNoSerial As QuataRo.Shared.Components.UI.CommandLink
    Private WithEvents PageRequestSerial As QuataRo.Shared.Components.WizardBuilder.WizardPage
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents lblRequestSerial As System.Windows.Forms.Label
    Private WithEvents txtRequestSerial As System.Windows.Forms.TextBox
    Private WithEvents lblRequestSerialDescription As System.Windows.Forms.Label
    Private WithEvents picInfoRequest1 As System.Windows.Forms.PictureBox
    Friend WithEvents IconProvider As System.Windows.Forms.ErrorProvider
    Private WithEvents lblActivateDescription As System.Windows.Forms.Label
    Private WithEvents txtActivateDescription As System.Windows.Forms.TextBox
    Private WithEvents txtActivateSerial As System.Windows.Forms.TextBox
    Private WithEvents lblActivateOwner As System.Windows.Forms.Label
    Private WithEvents txtActivateOwner As System.Windows.Forms.TextBox
    Private WithEvents lblActivateSerial As System.Windows.Forms.Label
    Private WithEvents txtActivateValidTo As System.Windows.Forms.TextBox
    Private WithEvents lblActivateValidTo As System.Windows.Forms.Label
    Private WithEvents lblActivateAttributes As System.Windows.Forms.Label
    Friend WithEvents lstActivateAttributes As System.Windows.Forms.ListBox
    Private WithEvents txtActivateSupportTo As System.Windows.Forms.TextBox
    Private WithEvents lblActivateSupportTo As System.Windows.Forms.Label
    Private WithEvents lblEmail As System.Windows.Forms.Label
    Private WithEvents txtEmail As System.Windows.Forms.TextBox
    Private WithEvents lblAddress As System.Windows.Forms.Label
    Private WithEvents txtAddress As System.Windows.Forms.TextBox
    Private WithEvents lblOwner As System.Windows.Forms.Label
    Private WithEvents txtOwner As System.Windows.Forms.TextBox
    Private WithEvents lblContact As System.Windows.Forms.Label
    Private WithEvents txtContact As System.Windows.Forms.TextBox
    Private WithEvents lblKeyAttributes As System.Windows.Forms.Label
    Friend WithEvents lstKeyAttributes As System.Windows.Forms.ListBox
    Private WithEvents txtKeySupportTo As System.Windows.Forms.TextBox
    Private WithEvents lblKeySupportTo As System.Windows.Forms.Label
    Private WithEvents lblKeyDescription As System.Windows.Forms.Label
    Private WithEvents txtKeyDescription As System.Windows.Forms.TextBox
    Private WithEvents txtKeySerial As System.Windows.Forms.TextBox
    Private WithEvents lblKeyOwner As System.Windows.Forms.Label
    Private WithEvents txtKeyOwner As System.Windows.Forms.TextBox
    Private WithEvents lblKeySerial As System.Windows.Forms.Label
    Private WithEvents txtKeyValidTo As System.Windows.Forms.TextBox
    Private WithEvents lblKeyValidTo As System.Windows.Forms.Label
    Private WithEvents lblRequestEmail As System.Windows.Forms.Label
    Private WithEvents txtRequestEmail As System.Windows.Forms.TextBox
    Private WithEvents lblRequestComment As System.Windows.Forms.Label
    Private WithEvents txtRequestComment As System.Windows.Forms.TextBox
    Private WithEvents lblComment As System.Windows.Forms.Label
    Private WithEvents txtComment As System.Windows.Forms.TextBox
End Class
