Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports CollectorMC.Properties
Imports FlowCollector.Applets
Imports QuataRo.Shared.Components.WizardBuilder

Public Class ConsoleTests

    ''' <summary>
    ''' Runs body on its own UI thread. Message boxes, file dialogs and other dialogs with an accept
    ''' button are answered with it; each is noted as "type: text". An ActivationForm that opens
    ''' modally is noted and closed.
    ''' </summary>
    Private Shared Function RunGui(ByVal body As Action(Of List(Of String))) As List(Of String)
        Dim seen As New List(Of String)
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim ui As New Thread(Sub()
                                 Dim answer As New Windows.Forms.Timer With {.Interval = 50}
                                 AddHandler answer.Tick, Sub() AnswerDialogs(seen)
                                 answer.Start()
                                 Try
                                     body(seen)
                                 Catch ex As Exception
                                     failure = ExceptionDispatchInfo.Capture(ex)
                                 End Try
                                 answer.Dispose()
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ui.Join()
        If failure IsNot Nothing Then failure.Throw()
        Return seen
    End Function

    Private Shared Sub AnswerDialogs(ByVal seen As List(Of String))
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal Then Continue For
            Dim text As Object = If(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f), f.Text)
            seen.Add(f.GetType().Name & ": " & text.ToString())
            If f.AcceptButton IsNot Nothing Then f.AcceptButton.PerformClick() Else f.Close()
        Next
    End Sub

    Private Shared Sub Pump(ByVal done As Func(Of Boolean))
        Dim until As Date = Date.Now.AddSeconds(15)
        Do Until done() OrElse Date.Now > until
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    Private Shared Function Field(Of T)(ByVal owner As Object, ByVal name As String) As T
        ' A WithEvents field is stored under its name with a leading underscore.
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Return CType(If(owner.GetType().GetField(name, flags), owner.GetType().GetField("_" & name, flags)).GetValue(owner), T)
    End Function

    Private Shared Function StartConsole() As MainForm
        Dim main As New MainForm
        main.Show()
        Field(Of Windows.Forms.Timer)(main, "_autoTimer").Stop()
        Return main
    End Function

    Private Shared Function WizardButton(ByVal form As Form, ByVal text As String) As Button
        Return Field(Of Wizard)(form, "wizActivation").Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().Single(Function(b) b.Text = text)
    End Function

    <Fact>
    Public Sub G1_ShowsNodeZerosAppletSwitchesOnSelectAndKeepsTheSplitter()
        RunGui(Sub(seen)
                   Using main As MainForm = StartConsole()
                       Dim tree As TreeView = Field(Of TreeView)(main, "_treeMain")
                       Assert.Same(tree.Nodes(0), tree.SelectedNode)
                       Assert.True(Field(Of Control)(main, "_servicesController").Visible)
                       Assert.True(Field(Of ToolStripTextBox)(main, "_toolstripSearch").Visible)
                       tree.SelectedNode = tree.Nodes(3)
                       Assert.True(Field(Of Control)(main, "_aggregatorApplet").Visible)
                       Assert.False(Field(Of Control)(main, "_servicesController").Visible)
                       Field(Of SplitContainer)(main, "_splitContainer").SplitterDistance = 263
                       main.Close()
                   End Using
                   Using main As MainForm = StartConsole()
                       Assert.Equal(263, Field(Of SplitContainer)(main, "_splitContainer").SplitterDistance)
                       main.Close()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub G8_WithoutLicenceTheWizardOpensAndTheRequestNeedsTheMachineId()
        Dim seen As List(Of String) = RunGui(Sub(s)
                                                 Using main As MainForm = StartConsole()
                                                     Dim check As Windows.Forms.Timer = Field(Of Windows.Forms.Timer)(main, "_autoTimer")
                                                     check.Interval = 1
                                                     check.Start()
                                                     Pump(Function() s.Any(Function(x) x.StartsWith("ActivationForm")))
                                                     Field(Of ToolStripButton)(main, "_logUpButton").PerformClick()
                                                     main.Close()
                                                 End Using
                                                 Using wizard As New ActivationForm(StringTable.GetString(1690997058), ConfigurationStore.GetDefaultFileName(), String.Empty)
                                                     wizard.Show()
                                                     Field(Of Button)(wizard, "cmdRegisterNoSerial").PerformClick()
                                                     Field(Of TextBox)(wizard, "txtAddress").Text = "Street 1"
                                                     Field(Of TextBox)(wizard, "txtEmail").Text = "not-an-address"
                                                     Assert.False(Field(Of Wizard)(wizard, "wizActivation").NextEnabled)
                                                     Field(Of TextBox)(wizard, "txtEmail").Text = "owner@example.org"
                                                     WizardButton(wizard, "Next >").PerformClick()
                                                     ' The request carries the machine id, which Mono's missing WMI can't give:
                                                     ' the error is shown and the wizard stays on the request page.
                                                     Assert.Same(Field(Of WizardPage)(wizard, "PageRequestNoSerial"), Field(Of Wizard)(wizard, "wizActivation").SelectedPage)
                                                 End Using
                                             End Sub)
        Assert.Equal(2, seen.Where(Function(x) x.StartsWith("ActivationForm")).Count())
        Assert.Contains(seen, Function(x) x.StartsWith("MessageBoxForm"))
    End Sub

    <Fact>
    Public Sub AKeyFileThatIsNoValidLicenceIsShownAsNotValid()
        Dim keyFile As String = Path.GetTempFileName()
        File.WriteAllText(keyFile, "<licence />")
        RunGui(Sub(s)
                   Using wizard As New ActivationForm(StringTable.GetString(1690997058), ConfigurationStore.GetDefaultFileName(), String.Empty)
                       Dim key As New ConfigurationStore
                       key.Load(keyFile, True)
                       wizard.ShowKeyDetails(key)
                       Assert.Equal(Resources2.GetText15(), Field(Of Label)(wizard, "lblKeyError").Text)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub G9_AboutOptionsHelpAndExit()
        Dim seen As List(Of String) = RunGui(Sub(s)
                                                 Dim main As MainForm = StartConsole()
                                                 Field(Of ToolStripButton)(main, "_buttonHistory").PerformClick()
                                                 Field(Of ToolStripMenuItem)(main, "_mnuToolsRecover").PerformClick()
                                                 Field(Of ToolStripButton)(main, "_logDownButton").PerformClick()
                                                 Field(Of ToolStripMenuItem)(main, "_mnuFileExit").PerformClick()
                                                 Assert.True(main.IsDisposed OrElse Not main.Visible)
                                             End Sub)
        Assert.Contains(seen, Function(x) x.StartsWith("AboutBox"))
        Assert.Contains(seen, Function(x) x.StartsWith("OptionsDialog"))
        Assert.Contains(seen, Function(x) x.EndsWith(UiStrings.GetResourceString18()))
        Assert.Contains(seen, Function(x) x.EndsWith(UiStrings.GetResourceString23()))
    End Sub

    <Fact>
    Public Sub EachTreeNodeIsAcceptedByOneAppletAndSubitemsByTheirParentsApplet()
        RunGui(Sub(seen)
                   Using main As MainForm = StartConsole()
                       Dim applets As List(Of IManagementApplet) = Field(Of List(Of IManagementApplet))(main, "_applets")
                       Dim owners As New List(Of IManagementApplet)
                       For Each top As TreeNode In Field(Of TreeView)(main, "_treeMain").Nodes
                           Dim owner As IManagementApplet = applets.Single(Function(a) a.CanProcess(top.Tag.ToString()))
                           owners.Add(owner)
                           For Each child As TreeNode In top.Nodes
                               Assert.True(owner.CanProcess(child.Tag.ToString()), child.Text)
                           Next
                       Next
                       Assert.Equal(applets.Count, owners.Distinct().Count())
                       Assert.True(Field(Of TreeView)(main, "_treeMain").Nodes.Cast(Of TreeNode)().Sum(Function(n) n.Nodes.Count) > 0)
                       main.Close()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ButtonTypesGiveSeparatorImageAndImageTextButtons()
        RunGui(Sub(seen)
                   Using main As MainForm = StartConsole()
                       Dim host As IManagementHost = main
                       Dim strip As ToolStrip = Field(Of ToolStrip)(main, "_toolStripMain")
                       host.AddButton(ManagementButtonKeys.Splitter, String.Empty, ManagementButtonTypeEnum.Splitter)
                       host.AddButton(ToolbarKeys.OpenFolder, "open")
                       host.AddButton(ToolbarKeys.ClearLog, "clear", ManagementButtonTypeEnum.ButtonText)
                       Assert.IsType(Of ToolStripSeparator)(strip.Items(ManagementButtonKeys.Splitter))
                       Assert.Equal(ToolStripItemDisplayStyle.Image, strip.Items(ToolbarKeys.OpenFolder).DisplayStyle)
                       Assert.Equal(ToolStripItemDisplayStyle.ImageAndText, strip.Items(ToolbarKeys.ClearLog).DisplayStyle)
                       Assert.True(strip.Items.IndexOf(strip.Items(ToolbarKeys.ClearLog)) < strip.Items.IndexOf(Field(Of ToolStripItem)(main, "_toolbarSeparator")))
                       main.Close()
                   End Using
               End Sub)
    End Sub

End Class
