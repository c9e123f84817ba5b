Imports System.IO
Imports System.Net
Imports System.Xml

Imports QuataRo.Shared.Components.Helpers
Imports QuataRo.Shared.Components.StringExtensions
Imports QuataRo.Shared.Components.WizardBuilder
Imports QuataRo.Dialogs.vDialog

Friend NotInheritable Class ActivationForm

    ''' <summary>
    ''' Private, so callers must use the constructor that supplies the file paths.
    ''' </summary>
    Private Sub New()
        InitializeComponent()

        ' Default name, replaced when the public constructor passes one.
        m_AppName = Application.ProductName

        wizActivation.ActivatePage(PageChooseAction)
    End Sub

    Public Sub New(ByVal appName As String, ByVal activationRequestFile As String, ByVal activationKeyFile As String)
        Me.New()
        m_AppName = appName
        m_ActivationRequestFile = activationRequestFile
        m_ActivationKeyFile = activationKeyFile

    End Sub

#Region " Search Data "

    Private m_AppName As String
    Private m_ActivationRequestFile As String
    Private m_ActivationKeyFile As String

#End Region

#Region " Event handlers "

    Private Sub cmdLinkActiveKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinkActiveKey.Click
        wizActivation.ActivatePage(PageCurrentKey)
    End Sub

    Private Sub cmdActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActivate.Click
        wizActivation.ActivatePage(PageActivation)
    End Sub

    Private Sub cmdRegisterNoSerial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegisterNoSerial.Click
        wizActivation.ActivatePage(PageRequestNoSerial)
    End Sub

    Private Sub cmdRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRegister.Click
        wizActivation.ActivatePage(PageRequestSerial)
    End Sub

    ''' <summary>
    ''' Forward moves are detected by page position in Pages, not by page identity. The order there
    ''' is ChooseAction 0, RequestSerial 1, RequestNoSerial 2, CurrentKey 3, Activation 4,
    ''' ActivationInfo 5, Finish 6, so going from PageActivation (4) to index 5 counts as forward.
    ''' Reordering that array changes which step is treated as forward.
    ''' </summary>
    Private Sub wizActivation_BeforeSwitchPages(ByVal sender As Object, ByVal e As Wizard.BeforeSwitchPagesEventArgs) Handles wizActivation.BeforeSwitchPages
        Try

            Cursor.Current = Cursors.WaitCursor

            'Verificamos si la página actual tiene sinificado avanzar a la siguiente.

            If e.OldPage Is PageRequestNoSerial AndAlso e.NewIndex = e.OldIndex + 1 Then
                'Intentar almacenar el documento especificado en el primer renglón 
                SaveRequestFile(False)
                ' SaveRequestFile moves to the finish page itself when it succeeds, so the
                ' wizard's own forward step is always cancelled here.
                e.Cancel = True
                Exit Sub
            ElseIf e.OldPage Is PageRequestSerial AndAlso e.NewIndex = e.OldIndex + 1 Then
                'Intentar almacenar el documento especificado en el segundo renglón
                SaveRequestFile(True)
                e.Cancel = True
                Exit Sub
            ElseIf e.OldPage Is PageActivation AndAlso e.NewIndex = e.OldIndex + 1 Then
                Cursor.Current = Cursors.WaitCursor
                If LoadActivationKey(txtActivationKeyPath.Text) = False Then
                    VDialog.Show(Resources2.GetText11(), m_AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    e.Cancel = True
                    Exit Sub
                End If
            ElseIf e.OldPage Is PageActivationInfo Then
                Cursor.Current = Cursors.WaitCursor
                If LoadActivationRequestFile(txtActivationKeyPath.Text) Then
                    LinkTextBuilder.SetLinkText(lblFinishText, Resources2.GetText02())
                Else
                    LinkTextBuilder.SetLinkText(lblFinishText, Resources2.GetText05())
                End If
            ElseIf e.OldPage Is PageChooseAction AndAlso e.NewPage Is PageCurrentKey Then
                LoadPendingKey()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub wizActivation_AfterSwitchPages(ByVal sender As Object, ByVal e As Wizard.AfterSwitchPagesEventArgs) Handles wizActivation.AfterSwitchPages
        Try

            Cursor.Current = Cursors.WaitCursor

            If e.NewPage Is PageRequestNoSerial Then
                txtOwner.Text = Environment.UserName
                txtOwner.SelectAll()
                txtOwner.Focus()
                ' Assigning the same text raises no TextChanged, so the Next state is recomputed
                ' explicitly.
                ActivateRequestNextButton()
            ElseIf e.NewPage Is PageRequestSerial Then
                txtRequestSerial.Focus()
                ' Sets the Next button from the current serial and e-mail as soon as the page
                ' opens, not only after the first edit.
                txtRequestSerial_TextChanged(sender, e)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

#End Region

#Region " Activation functions "


    Private Sub SaveRequestFile(ByVal hasActivationKey As Boolean)
        Cursor.Current = Cursors.WaitCursor
        ' With a serial, only the serial is required. Without one, owner and e-mail must be
        ' non-blank.
        If hasActivationKey AndAlso txtRequestSerial.Text.IsNullOrWhitespace Then
            VDialog.Show(Resources2.GetText13(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        ElseIf Not hasActivationKey AndAlso (txtOwner.Text.IsNullOrWhitespace OrElse txtEmail.Text.IsNullOrWhitespace) Then
            VDialog.Show(Resources2.GetText12(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim keyXmlDoc As New XmlDocument
        keyXmlDoc.AppendChild(keyXmlDoc.CreateElement(ResourceStrings.GetString(1691003151)))
        Dim keyRoot = keyXmlDoc.DocumentElement
        keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text03)).InnerText = ResourceStrings.GetString(1691003162)
        keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text04)).InnerText = m_AppName
        keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text05)).InnerText = Application.ProductVersion
        If hasActivationKey Then
            keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text02)).InnerText = txtRequestSerial.Text
            keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text08)).InnerText = txtRequestEmail.Text
            keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text10)).InnerText = txtRequestComment.Text
        Else
            keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text01)).InnerText = txtOwner.Text
            keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text06)).InnerText = txtContact.Text
            keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text07)).InnerText = txtAddress.Text
            keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text08)).InnerText = txtEmail.Text
            keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text10)).InnerText = txtComment.Text
        End If

        Dim builder As New ConfigurationStore
        Try
            ' A missing or unreadable key file is ignored, and ComputeKey runs whether or not
            ' Fetch succeeded.
            Try
                builder.LoadFromDisk(m_ActivationKeyFile)
            Catch
            End Try
            keyRoot.AppendChild(keyXmlDoc.CreateElement(StringConstants.Text09)).InnerText = builder.GetHash()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            wizActivation.ActivatePage(wizActivation.SelectedPage)
            Exit Sub
        End Try
        Try
            Dim Time_App As String = System.IO.Path.GetTempPath
            Dim u As Guid = Guid.NewGuid
            ' The "N" format gives 32 hex digits with no hyphens, so each request gets its own
            ' temp file name.
            Dim File_Key As String = System.IO.Path.Combine(Time_App, u.ToString("N") & ".crl")
            keyXmlDoc.Save(File_Key)
            Dim WebClient_Request As New WebClient
            ' Any upload failure, network or HTTP, falls through to the save-to-file path below.
            ' The response bytes are not inspected.
            Dim Data_Response() As Byte = WebClient_Request.UploadFile(StringConstants.Text14, File_Key)
            builder.ResetSourcePath(IO.Path.GetFileNameWithoutExtension(File_Key))
            LinkTextBuilder.SetLinkText(lblFinishText, Resources2.GetText04())
            wizActivation.ActivatePage(PageFinish)
            Try
                ' A failed delete is ignored because the upload has already succeeded.
                IO.File.Delete(File_Key)
            Catch
            End Try
        Catch ex As Exception
            ' Cancel leaves the user on the request page, because the caller has cancelled the
            ' switch.
            If VDialog.Show(Resources2.GetText07(), Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Try
                Dim sfd As New SaveFileDialog
                sfd.Filter = Resources2.GetText18()
                sfd.FileName = "request.crl"
                If sfd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    keyXmlDoc.Save(sfd.FileName)
                    ' A saved request closes the form with DialogResult.Cancel, the same result as
                    ' abandoning it.
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                    Me.Close()
                End If
            Catch ex1 As Exception
                MessageBox.Show(String.Format(Resources2.GetText09(), ex1.Message))
            End Try
            ' This is also reached when the save dialog is dismissed or the save fails.
            LinkTextBuilder.SetLinkText(lblFinishText, Resources2.GetText06())
            wizActivation.ActivatePage(PageFinish)
        End Try

    End Sub

    ''' <summary>
    ''' Next is enabled only when the serial matches the Like pattern "-*-", e.g. "-ABC-", and the
    ''' e-mail is not blank.
    ''' </summary>
    Private Sub txtRequestSerial_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRequestSerial.TextChanged, txtRequestEmail.TextChanged
        Dim valid As Boolean
        If txtRequestSerial.Text Like "-*-" Then
            Me.IconProvider.SetError(txtRequestSerial, ResourceStrings.GetString(1691003298))
            valid = True
        Else
            Me.IconProvider.SetError(txtRequestSerial, String.Empty)
            valid = False
        End If
        If txtRequestEmail.Text.IsNullOrWhitespace Then
            valid = False
        End If
        wizActivation.NextEnabled = valid
    End Sub

    Private Sub ValidateErrorNoSerial(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmail.TextChanged, txtAddress.TextChanged, txtOwner.TextChanged
        ' Owner and e-mail are compared against String.Empty only, so whitespace passes here.
        ' SaveRequestFile still rejects it.
        wizActivation.NextEnabled = txtOwner.Text <> String.Empty AndAlso txtEmail.Text <> String.Empty _
            AndAlso Validators.IsEmail(txtEmail.Text) AndAlso Not txtAddress.Text.IsNullOrWhitespace
    End Sub

    Private Sub ActivateRequestNextButton()
        ValidateErrorNoSerial(Nothing, EventArgs.Empty)
    End Sub

    Public Sub ShowKeyDetails(ByVal key As ConfigurationStore)

        txtKeyOwner.Text = key.GetValues().GetExtra(StringConstants.Text01, String.Empty)
        txtKeySerial.Text = key.GetValues().GetExtra(StringConstants.Text02, String.Empty)
        txtKeyValidTo.Text = key.GetLastUpdate().ToString
        txtKeySupportTo.Text = key.GetValues().GetEffectiveDate().ToString
        txtKeyDescription.Text = key.GetValues().Description.ToString

        lstKeyAttributes.Items.Clear()
        ' Owner and serial have their own text boxes, so they are left out of this list. Each
        ' remaining entry reads "key: value".
        lstKeyAttributes.Items.AddRange(key.GetValues()._extras.Where(Function(u) u.Key <> StringConstants.Text01 AndAlso u.Key <> StringConstants.Text02) _
        .Select(Function(u) u.Key & ": " & u.Value).ToArray)

        ' The label is shown only on the failure path and never hidden here. A valid key clears
        ' its text instead.
        If key.GetConfigSection() = ConfigSection.Valid Then
            Me.lblKeyError.Text = String.Empty
        Else
            Me.lblKeyError.Text = Resources2.GetText15()
            Me.lblKeyError.Show()
        End If
    End Sub

    Public Sub LoadPendingKey()
        Dim cKey As New ConfigurationStore
        ' Fetch errors propagate to BeforeSwitchPages, which shows the message.
        cKey.LoadFromDisk(m_ActivationKeyFile)
        ShowKeyDetails(cKey)
    End Sub

    Public Function LoadActivationKey(ByVal fileName As String) As Boolean
        ' Returns False only when the file is missing. Errors from Refresh propagate to the
        ' caller.
        If File.Exists(txtActivationKeyPath.Text) Then
            Dim xkey As New ConfigurationStore
            xkey.Load(txtActivationKeyPath.Text, True)
            txtActivateValidTo.Text = xkey.GetLastUpdate().ToString
            txtActivateSupportTo.Text = xkey.GetValues().GetEffectiveDate().ToString
            txtActivateOwner.Text = xkey.GetValues().GetExtra(StringConstants.Text01, String.Empty)
            txtActivateSerial.Text = xkey.GetValues().GetExtra(StringConstants.Text02, String.Empty)
            txtActivateDescription.Text = xkey.GetValues().Description

            lstActivateAttributes.Items.Clear()
            lstActivateAttributes.Items.AddRange(xkey.GetValues()._extras.Where(Function(u) u.Key <> StringConstants.Text01 AndAlso u.Key <> StringConstants.Text02) _
            .Select(Function(u) u.Key & ": " & u.Value).ToArray)
            Return True
        End If
        Return False
    End Function

    Private Function LoadActivationRequestFile(ByVal fileName As String) As Boolean
        Try
            Dim xkey As New ConfigurationStore
            Try
                ' A failed fetch of the installed key is ignored before the new bytes are written.
                xkey.LoadFromDisk(m_ActivationKeyFile)
            Catch

            End Try
            xkey.SaveToFile(File.ReadAllBytes(fileName))
            Return True
        Catch ex As Exception
            ' Read or write failures are reported here and returned as False; the caller picks the
            ' finish text from that result.
            VDialog.Show(Resources2.GetText10() & ResourceStrings.GetString(1690996438) & ex.Message, m_AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    Private Sub Choose(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChooseFile.Click
        Dim ofd As New OpenFileDialog
        ofd.Filter = Resources2.GetText16()
        Using ofd
            If ofd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                txtActivationKeyPath.Text = ofd.FileName
            End If
        End Using
    End Sub


    Private Sub txtActivationKeyPath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtActivationKeyPath.TextChanged
        ' File existence is rechecked on every edit. LoadActivationKey checks again, because the
        ' file can vanish before Next is pressed.
        wizActivation.NextEnabled = File.Exists(txtActivationKeyPath.Text)
    End Sub
#End Region

End Class
