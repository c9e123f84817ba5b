' Hosts a management-tree applet that shows collector log files in a rich text box and keeps the
' view in step with the file on disk. Init adds the log nodes to the host tree. Show maps the
' clicked key to a log file, points the file watcher at it, adds toolbar buttons and loads the
' file's tail. Watcher change events then append only the bytes past fLastKnownLength. Hide stops
' the watcher and removes the buttons. Clearing, saving, finding and font changes all act on the
' same txtLog and fLogFile state.
Imports System.IO
Imports System.Text
Imports QuataRo.FlowCollector.Protocols
Imports QuataRo.FlowCollector.Configuration
Imports QuataRo.Shared.Components
Imports QuataRo.Dialogs.Shared
Imports BrightIdeasSoftware

Public Class ServicesLogEdit
    Implements IManagementApplet

    Private fCommonFolder As String
    Private fLogFile As String
    ''' <summary>
    ''' Length of the log file at the last read; append reloads start reading at this offset.
    ''' </summary>
    Private fLastKnownLength As Long = 0
    ''' <summary>
    ''' Byte cap on how much of the file's end is loaded at once.
    ''' </summary>
    Private fMaxCharactersToAppend As Long = 640000
    Private fLogType As String
    Private fServiceBaseName As String
    Private fServicesBaseFolder As String
    Private fHost As IManagementHost
    Private fServicesLogFinder As RichTextBoxFinder
    ''' <summary>
    ''' Fallback value kept when the service base name option cannot be read in Init.
    ''' </summary>
    Private fOption_ServiceBaseName As String = "ProductName"
    Private fLogEditKey As String

    ''' <summary>
    ''' Runs in two separate Try blocks, so a failure while adding tree items does not stop the
    ''' service base name from being read, and vice versa.
    ''' </summary>
    Public Sub Init(ByVal pSettings As IManagementHost) Implements IManagementApplet.Init
        Try
            fHost = pSettings
            fCommonFolder = fHost.GetOption(OptionKeys.DataFolder)
            fServicesBaseFolder = CollectorCommonPath.GetCollectorCommonFolder
            fHost.AddTreeSubitem(TreeKeys.ServerLog, ResourceText.LogImageKey, LocalizedStringConstants.ServerLog)
            fHost.AddTreeSubitem(TreeKeys.ClientLog, ResourceText.LogImageKey, LocalizedStringConstants.ClientLog)
            fHost.AddTreeSubitem(TreeKeys.AdmServicesLog, ResourceText.LogImageKey, LocalizedStringConstants.AdmServiceLog)
        Catch
            'Eat exceptions, because options file may not be released.
        End Try

        Try
            'Deve essere protetto, perchè il servizio potrebbe scrivere l'opzione contemporaneamente
            fOption_ServiceBaseName = fHost.GetOption(OptionKeys.ServiceBaseName)
        Catch ex As Exception

        End Try
    End Sub

    Public Function ItemClick(ByVal Key As String) As Boolean Implements IManagementApplet.ItemClick
        Return False
    End Function

    Public Function PopupMenu(ByVal Key As String) As Boolean Implements IManagementApplet.PopupMenu
        ' Stores the key for later use; neither branch acts, and False is returned.
        fLogEditKey = Key

        If Key = LocalizedStringConstants.ServiceLog Then
        ElseIf Key Like TreeKeys.AdmServicesLogPattern Then
        End If

        Return False
    End Function

    Public Function ToolbarPressed(ByVal Key As String) As Boolean Implements IManagementApplet.ToolbarPressed
        ' The key is upper-cased before comparison, so a case matches only if its constant is in
        ' upper case. Returns True when the key was handled and False otherwise.
        Select Case UCase(Key)
            Case ToolbarKeys.Refresh
                UpdateLogText()
            Case ToolbarKeys.ClearLog
                ' Reuses the menu handler, so the toolbar button asks for the same confirmation
                ' before clearing.
                mnuPopupClearLog_Click(Nothing, New System.EventArgs())
            Case ToolbarKeys.OpenFolder
                OpenCollectorCommonFolder()
            Case Else
                Return False
        End Select
        Return True
    End Function

    Public Function TreeAfterLabelEdit(ByVal Key As String, ByRef Cancel As Integer, ByVal NewString As String) As Boolean
        Return False
    End Function

    Public Function TreeBeforeLabelEdit(ByVal Key As String, ByVal Cancel As String) As Boolean
        Return False
    End Function

    Public Function CanProcess(ByVal Key As String) As Boolean Implements IManagementApplet.CanProcess
        If Key Like TreeKeys.ServiceLogPattern OrElse Key Like TreeKeys.ClientLogPattern OrElse Key Like TreeKeys.AdmServicesLog OrElse Key Like TreeKeys.ServerLog Then
            Return True
        End If

        Return False
    End Function

    Public Function CanHide() As Boolean Implements IManagementApplet.CanHide
        Return True
    End Function


#Region "Search Manager Implementation"

    Public Function IsSearchSupported() As Boolean Implements IManagementApplet.IsSearchSupported
        Return True
    End Function

    Public Function StartSearch(ByVal SearchText As String) As Boolean Implements IManagementApplet.StartSearch
        ' A reverse search from the end of the text returns the last occurrence, or -1 when there
        ' is none; the method returns True either way.
        Dim intLoc As Integer = txtLog.Find(SearchText, RichTextBoxFinds.Reverse)
        ' Mono's Find does not select the match, so it is selected here.
        If intLoc >= 0 Then txtLog.Select(intLoc, SearchText.Length)
        Return True
    End Function

#End Region

    Public Overloads Function Show(ByVal Key As String) As Boolean Implements IManagementApplet.Show
        Try
            If Key Like TreeKeys.ServiceLogPattern Then
                fLogType = LocalizedStringConstants.ServiceLog
                ' Takes the text after the first separator as the service name; for a key "A" &
                ' separator & "Svc" this gives "Svc". If there is no separator, IndexOf returns
                ' -1, so the whole key is used.
                fServiceBaseName = Key.Substring(Key.IndexOf(TreeKeys.KeySeparator) + 1)
                fLogFile = Path.Combine(fServicesBaseFolder, fServiceBaseName + ProtocolLogKeys.LogFileTypeTag)
            ElseIf Key Like TreeKeys.ClientLogPattern Then
                fLogType = LocalizedStringConstants.ClientLog
                fServiceBaseName = fOption_ServiceBaseName
                ' Client logs are stored in the common folder rather than the services folder,
                ' under a name built from the configured service base name.
                fLogFile = Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder, _
                                        String.Format(ProtocolLogKeys.GUILogBaseName, fOption_ServiceBaseName))
            Else
                ' If the key matches none of these cases, fLogFile and fLogType keep the values
                ' from the previous Show.
                If Key = TreeKeys.AdmServicesLog Then
                    fLogType = LocalizedStringConstants.AdmServiceLog
                    fServiceBaseName = String.Empty
                    fLogFile = Path.Combine(fServicesBaseFolder, ProtocolLogKeys.AdmServiceLog)
                ElseIf Key = TreeKeys.ServerLog Then
                    fLogType = LocalizedStringConstants.ServerLog
                    fServiceBaseName = String.Empty
                    fLogFile = Path.Combine(fServicesBaseFolder, ProtocolLogKeys.MasterServiceLog)
                End If
            End If

            ' The watcher is stopped before it is redirected. It is restarted only when the folder
            ' exists, so a missing folder leaves the view without live updates instead of raising
            ' an error.
            fsWatch.EnableRaisingEvents = False
            If Directory.Exists(Path.GetDirectoryName(fLogFile)) Then
                fsWatch.Path = Path.GetDirectoryName(fLogFile)
                ' Filtering on the file name limits Changed events to this one log file.
                fsWatch.Filter = Path.GetFileName(fLogFile)
                fsWatch.EnableRaisingEvents = True
            End If

            With fHost
                .AddButton(ManagementButtonKeys.Splitter, String.Empty, ManagementButtonTypeEnum.Splitter)
                .AddButton(ToolbarKeys.ClearLog, ResourceText.ClearLog, ManagementButtonTypeEnum.ButtonText)
                .AddButton(ToolbarKeys.OpenFolder, ResourceText.OpenFolder, ManagementButtonTypeEnum.Button)

                ' A full load, not an append, so text from a previously shown log is replaced.
                UpdateLogText()
                UpdateList()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Stops the watcher and removes exactly the three buttons that Show added, using the same
    ''' keys.
    ''' </summary>
    Private Function Hide() As Boolean Implements IManagementApplet.Hide
        fsWatch.EnableRaisingEvents = False
        fHost.RemoveButton(ManagementButtonKeys.Splitter)
        fHost.RemoveButton(ToolbarKeys.ClearLog)
        fHost.RemoveButton(ToolbarKeys.OpenFolder)
        Return True
    End Function

    Private Sub ResetList()
        Dim x As New ListViewState

        x = Nothing
    End Sub


    Private Sub UpdateList()
        Try


        Catch ex As Exception
            'Eating exceptions for improved GUI Stability
        End Try
    End Sub

    Private Sub HighlightColumn(ByVal olv As BrightIdeasSoftware.ObjectListView, ByVal highlightText As String)
        HighlightColumn(olv, highlightText, StringComparison.CurrentCultureIgnoreCase)
    End Sub

    ''' <summary>
    ''' A null or empty highlightText gives a Nothing filter, which clears both the renderer and the
    ''' model filter, so every row shows unhighlighted. Otherwise the same filter both highlights
    ''' the matches and limits the rows to matching ones.
    ''' </summary>
    Private Sub HighlightColumn(ByVal olv As BrightIdeasSoftware.ObjectListView, ByVal highlightText As String, ByVal comparison As StringComparison)

        Dim filter As TextMatchFilter = Nothing
        If Not String.IsNullOrEmpty(highlightText) Then
            filter = New TextMatchFilter(olv, highlightText, comparison)
        End If

        If filter Is Nothing Then
            olv.DefaultRenderer = Nothing
        Else
            olv.DefaultRenderer = New HighlightTextRenderer(filter)

            olv.DefaultRenderer = New HighlightTextRenderer With {
                        .Filter = filter,
                        .UseGdiTextRendering = False
                    }
        End If

        ' Some renderers can take a model filter to say which parts of the 
        ' model should be highlighted
        Dim highlightingRenderer = TryCast(olv.GetColumn(0).Renderer, HighlightTextRenderer)
        ' The first column may have its own highlighting renderer, which would override the
        ' default one; it gets the same filter so highlights stay consistent.
        If highlightingRenderer IsNot Nothing Then
            highlightingRenderer.Filter = filter
        End If

        olv.ModelFilter = filter
    End Sub


    ''' <summary>
    ''' With Append, only the bytes written since the last read are added. Otherwise the text is
    ''' replaced with at most the last fMaxCharactersToAppend bytes. Read failures are shown in
    ''' lblNoInfo instead of being raised.
    ''' </summary>
    Private Sub UpdateLogText(Optional ByVal Append As Boolean = False)
        'This function may cause some blinking since it moves much text every time.
        'Alternative should be found: Raising Visibility (SW_SHOW)
        Dim CarretAtEnd As Boolean
        Dim abLogContent() As Byte

        ' Checked before the text changes: if the caret is on the last line, the view keeps
        ' following new output after the load.
        CarretAtEnd = txtLog.GetLineFromCharIndex(txtLog.SelectionStart) = txtLog.GetLineFromCharIndex(txtLog.TextLength)

        Try
            Using fsLog As FileStream = File.Open(fLogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                If Append Then
                    ' Example: last length 1000 and file now 1500, so reading starts at 1000 and
                    ' 500 bytes are appended.
                    If fsLog.Length >= fLastKnownLength Then
                        fsLog.Seek(fLastKnownLength, SeekOrigin.Begin)
                    Else
                        ' The file got shorter, for example after being cleared, so this falls
                        ' back to a full reload of the tail. With a file of 200 bytes, all 200 are
                        ' read and replace the text.
                        If fsLog.Length > fMaxCharactersToAppend Then
                            fsLog.Seek(fsLog.Length - fMaxCharactersToAppend, SeekOrigin.Begin)
                        End If
                        Append = False
                    End If

                Else
                    ' Example: a 1,000,000-byte file is read from offset 360000, giving the last
                    ' 640000 bytes.
                    If fsLog.Length > fMaxCharactersToAppend Then
                        fsLog.Seek(fsLog.Length - fMaxCharactersToAppend, SeekOrigin.Begin)
                    End If
                End If

                ' Sizes the buffer to the bytes left after the seek; when none are left the upper
                ' bound is -1, which gives an empty array.
                ReDim abLogContent((fsLog.Length - fsLog.Position) - 1)

                fsLog.Read(abLogContent, 0, abLogContent.Length)

                ' Records the full file length, not the bytes read, as the next append offset.
                fLastKnownLength = fsLog.Length

            End Using

            If Not Append Then
                txtLog.ResetText()
            End If

            ' Encoding.Default is reached through ASCIIEncoding, so the bytes are decoded with the
            ' system default encoding.
            txtLog.AppendText(ASCIIEncoding.Default.GetString(abLogContent))

            If CarretAtEnd Then
                txtLog.SelectionStart = txtLog.TextLength
            End If

            lblNoInfo.Visible = False
        Catch ex As Exception
            lblNoInfo.Text = ResourceText.AccessDenied & vbCrLf & ex.Message
            lblNoInfo.Visible = True
        End Try
    End Sub

    Private Sub fsWatch_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fsWatch.Changed
        ' A change event triggers an incremental append, not a full reload.
        UpdateLogText(True)
    End Sub

    Private Sub mnuPopupRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupRefresh.Click
        UpdateLogText()
    End Sub

    Private Sub mnuPopupCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupCopy.Click
        Try
            txtLog.Copy()
        Catch
        End Try
    End Sub

    Private Sub mnuPopupSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupSave.Click
        Dim dgSave As New SaveFileDialog
        dgSave.Filter = ResourceText.AllFiles

        With dgSave
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                Try
                    ' SaveFile with only a path writes the box's contents in rich text format.
                    txtLog.SaveFile(.FileName)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        End With
    End Sub

    Private Sub mnuPopupClearLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupClearLog.Click
        ' Called from the toolbar with a Nothing sender; the confirmation prompt still applies.
        If MessageBox.Show(ResourceText.ClearLogConfirmation, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Try
                ' Events are turned off so this method's own write does not also trigger an append
                ' reload; Finally turns them back on whether the write succeeds or fails.
                fsWatch.EnableRaisingEvents = False

                ' The file is overwritten with one header line formatted with the current time,
                ' and is then reloaded in full.
                File.WriteAllBytes(fLogFile, ASCIIEncoding.Default.GetBytes( _
                    String.Format(ResourceText.EmptyLogFile & vbCrLf, DateTime.Now)))

                UpdateLogText()
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                fsWatch.EnableRaisingEvents = True
            End Try
        End If
    End Sub

    Private Sub mnuPopupConfiguration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupConfiguration.Click
        Dim fnt As New FontDialog

        ' Starts the dialog from the current font, so cancelling leaves the font unchanged.
        fnt.Font = txtLog.Font

        With fnt
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                txtLog.Font = .Font
            End If
        End With
    End Sub

    Private Sub mnuPopupFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupFind.Click
        ' Created once and reused, so the finder keeps its state between openings.
        If fServicesLogFinder Is Nothing Then
            fServicesLogFinder = New RichTextBoxFinder(txtLog)
        End If

        fServicesLogFinder.Show(ParentForm)
    End Sub

    Private Sub SetTopViewLine()
        Dim currentPos As New Point(0, 0)
        ' Character indexes at the top-left corner and at the control's size bound the visible
        ' text.
        Dim start As Integer = txtLog.GetCharIndexFromPosition(currentPos)
        Dim arrText As String()
        Dim firstVisibleLine As Integer
        Dim endVisible As Integer

        ' Get the offset to the last visible character in the control.
        Dim lastVisibleChar As Integer = txtLog.GetCharIndexFromPosition(txtLog.Size)

        ' Get the currently displayed line fragment.
        Dim orgText As String = txtLog.Text.Substring(start, lastVisibleChar - start)

        ' Break the displayed line into the full lines.
        arrText = orgText.Split(ControlChars.Cr)

        ' Determine the line number at the top of the currently
        ' displayed text.
        firstVisibleLine = txtLog.GetLineFromCharIndex(start)

        ' Starts at the first visible line and adds one for each CR-separated fragment of the
        ' visible text.
        endVisible = firstVisibleLine


        Dim s As String


        For Each s In arrText

            s.Contains(vbLf)

            ' Point to the next line.
            endVisible += 1

        Next s
    End Sub

    Private Sub OpenCollectorCommonFolder()
        Dim sFolderToOpen As String

        ' Opens the folder that holds the current log file; any error from starting the process is
        ' ignored.
        sFolderToOpen = Path.GetDirectoryName(fLogFile)

        Try
            Process.Start(sFolderToOpen)
        Catch
        End Try
    End Sub

End Class
