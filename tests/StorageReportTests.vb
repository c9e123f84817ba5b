Imports System.IO
Imports System.Reflection
Imports CollectorMC.Properties
Imports FlowCollector.Aggregator.Standalone
Imports FlowCollector.Applets
Imports IPCollector
Imports Microsoft.Reporting.WinForms
Imports MySql.Data.MySqlClient
Imports SerializeExtensions

''' <summary>G6 and G7: the storage settings and report viewer applets as the main window hosts them.</summary>
Public Class StorageReportTests

    Private Shared ReadOnly ConfigFile As String = Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder(), "1690998788")
    Private Const MySqlStorage As String = "server=127.0.0.1;port=3306;user id=flow;password=flow;database=flowtest"

    ''' <summary>A private field of the form or one of its bases (a WithEvents field is stored as _name).</summary>
    Private Shared Function Field(Of T)(owner As Object, name As String) As T
        Dim type As Type = owner.GetType()
        Do
            Dim found = If(type.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic), type.GetField("_" & name, BindingFlags.Instance Or BindingFlags.NonPublic))
            If found IsNot Nothing Then Return CType(found.GetValue(owner), T)
            type = type.BaseType
        Loop
    End Function

    ''' <summary>Runs act while each modal window it opens is handed to answer; message boxes are noted and answered Yes.</summary>
    Private Shared Function Answering(act As Action, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        Dim said As New List(Of String)
        Dim handled As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 150}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Modal OrElse Not handled.Add(f) Then Continue For
                                       Dim text = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                       If text IsNot Nothing Then
                                           said.Add(CStr(text.GetValue(f)))
                                           f.DialogResult = DialogResult.Yes
                                       ElseIf answer IsNot Nothing Then
                                           f.BeginInvoke(Sub() answer(f))
                                       Else
                                           f.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            act()
        End Using
        Return said
    End Function

    Private Shared Sub WriteConfig(storage As StorageProperties)
        ' The applet reads its field catalogue beside the program, here the test host.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "1690998950"), Path.Combine(Application.StartupPath, "1690998950"), True)
        Directory.CreateDirectory(Path.GetDirectoryName(ConfigFile))
        Dim config As New FlowCollectorConfig With {.AggregatorSpecialOptions = Serializer.ToXML(New StandaloneAggregatorConfiguration With {.Storage = storage})}
        Serializer.ToXMLFile(config, ConfigFile)
    End Sub

    Private Shared Function SavedStorage() As StorageProperties
        Dim config = Serializer.FromXMLFile(Of FlowCollectorConfig)(New FlowCollectorConfig, ConfigFile)
        Return Serializer.FromXML(Of StandaloneAggregatorConfiguration)(New StandaloneAggregatorConfiguration, config.AggregatorSpecialOptions).Storage
    End Function

    Private Shared Function OpenMain(Of T)(tag As String, appletField As String, Optional said As List(Of String) = Nothing) As (MainForm, T)
        Dim main As New MainForm
        Dim shown = Answering(Sub()
                                  main.Show()
                                  Application.DoEvents()
                                  Field(Of Timer)(main, "_autoTimer").Stop()
                                  main.SelectNode(tag)
                              End Sub)
        If said IsNot Nothing Then said.AddRange(shown)
        Return (main, Field(Of T)(main, appletField))
    End Function

    ''' <summary>Presses the applet's Save button with a listener on the collector's pipe; returns what the pipe got.</summary>
    Private Shared Function Save(main As MainForm) As List(Of String)
        Dim signals As New List(Of String)
        Dim pipe As New NamedPipes.Server With {.PipeName = "1690999029"}
        AddHandler pipe.MessageReceived, Sub(client, message) signals.Add(message)
        pipe.Start()
        Threading.Thread.Sleep(300)
        Answering(AddressOf Field(Of ToolStrip)(main, "_toolStripMain").Items("1690993990").PerformClick)
        For i = 1 To 30
            If signals.Count > 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        pipe.Stop()
        Return signals
    End Function

    Private Shared Function TestFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub StorageAppletConnectsCreatesAndSavesMySqlStorage()
        Using server As New MySqlConnection("server=127.0.0.1;user id=flow;password=flow")
            server.Open()
            Call New MySqlCommand("CREATE DATABASE IF NOT EXISTS flowtest", server).ExecuteNonQuery()
        End Using
        WriteConfig(New StorageProperties With {.Type = EnumStorageType.MySqlDatabase, .ConnectionString = MySqlStorage, .TargetTableName = "flows"})
        Dim opened = OpenMain(Of StorageSettingsApplet)("1690998911", "_storageSettingsApplet")
        Dim main = opened.Item1, applet = opened.Item2
        Try
            Dim kind = Field(Of ComboBox)(applet, "cbStorageType")
            Assert.Equal(CInt(EnumStorageType.MySqlDatabase), kind.SelectedIndex)
            Assert.Equal("127.0.0.1", Field(Of TextBox)(applet, "txtMyHostname").Text)
            Assert.True(Field(Of GroupBox)(applet, "pnMySql").Visible)
            Dim test = Field(Of Button)(applet, "btnTest")
            Assert.Equal({UiStrings.GetResourceString12()}, Answering(AddressOf test.PerformClick))
            Field(Of TextBox)(applet, "txtMyPassword").Text = "wrong"
            Assert.Equal({UiStrings.GetResourceString04()}, Answering(AddressOf test.PerformClick))
            Field(Of TextBox)(applet, "txtMyPassword").Text = "flow"
            ' The hidden CREATE DATABASE text reaches the server, which answers with a syntax error.
            Assert.Equal({UiStrings.GetResourceString05()}, Answering(AddressOf Field(Of Button)(applet, "btnMyCreateTable").PerformClick))

            ' A preset selects its fields; checking one more drops the preset.
            Dim preset = Field(Of ComboBox)(applet, "cbTemplatePreset")
            preset.SelectedIndex = 1
            Dim list = Field(Of BrightIdeasSoftware.ObjectListView)(applet, "lvTemplateFields")
            Assert.Equal(11, list.Items.Cast(Of ListViewItem).Count(Function(i) i.Checked))
            list.Items.Cast(Of ListViewItem).First(Function(i) Not i.Checked).Checked = True
            Assert.Equal(0, preset.SelectedIndex)

            ' The table form runs its hidden CREATE TABLE on the server and stays open on its error.
            Dim said = Answering(AddressOf Field(Of Button)(applet, "btnMyTableRefresh").PerformClick,
                                 Sub(f)
                                     Field(Of TextBox)(f, "txtTableName").Text = "flows"
                                     Field(Of Button)(f, "btnOK").PerformClick()
                                     f.Close()
                                 End Sub)
            Assert.Equal({UiStrings.GetResourceString06()}, said)

            ' SQL Server: the test reports the connection error.
            kind.SelectedIndex = EnumStorageType.SqlDatabase
            Assert.True(Field(Of GroupBox)(applet, "grpSqlServer").Visible)
            Field(Of TextBox)(applet, "txtSqlHostname").Text = "127.0.0.1"
            Field(Of TextBox)(applet, "txtSqlInitialCatalog").Text = "flows"
            Assert.Equal({UiStrings.GetResourceString04()}, Answering(AddressOf test.PerformClick))
            kind.SelectedIndex = EnumStorageType.MySqlDatabase

            Assert.Equal({"129"}, Save(main))
            Dim saved = SavedStorage()
            Assert.Equal(EnumStorageType.MySqlDatabase, saved.Type)
            Assert.Equal("flows", saved.TargetTableName)
            Assert.Equal(12, saved.Fields.Count)
            Assert.Equal("ipv4Address1690998714IPV4_SRC_ADDR", saved.Fields(0))
            Assert.Equal(New MySqlConnectionStringBuilder(MySqlStorage).ConnectionString, saved.ConnectionString)
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>With no configuration file, Save writes a new one; the MySQL port goes out and comes back. A file it cannot read stays.</summary>
    <Fact>
    Public Sub StorageSaveWritesWhatReadGivesBack()
        WriteConfig(New StorageProperties)
        File.Delete(ConfigFile)
        Dim said As New List(Of String)
        Dim opened = OpenMain(Of StorageSettingsApplet)("1690998911", "_storageSettingsApplet", said)
        Dim main = opened.Item1, applet = opened.Item2
        Try
            Assert.Contains(said, Function(m) m.StartsWith("System.IO.FileNotFoundException"))
            Field(Of ComboBox)(applet, "cbStorageType").SelectedIndex = EnumStorageType.MySqlDatabase
            Field(Of TextBox)(applet, "txtMyHostname").Text = "127.0.0.1"
            Field(Of NumericUpDown)(applet, "numMyPort").Value = 3307
            Field(Of TextBox)(applet, "txtMyDatabase").Text = "flowtest"
            Field(Of TextBox)(applet, "cbMyTable").Text = "t1"
            Save(main)
            Dim saved = SavedStorage()
            Assert.Equal(3307UI, New MySqlConnectionStringBuilder(saved.ConnectionString).Port)

            Field(Of NumericUpDown)(applet, "numMyPort").Value = 3306
            Field(Of TextBox)(applet, "cbMyTable").Text = String.Empty
            Answering(Sub() CType(applet, IManagementApplet).Show("1690998911"))
            Assert.Equal(3307D, Field(Of NumericUpDown)(applet, "numMyPort").Value)
            Assert.Equal("t1", Field(Of TextBox)(applet, "cbMyTable").Text)
            Assert.Equal(saved.CommandText, Field(Of TextBox)(applet, "txtCommandText").Text)

            File.WriteAllText(ConfigFile, "<FlowCollectorConfig")
            Assert.Empty(Save(main))
            Assert.Equal("<FlowCollectorConfig", File.ReadAllText(ConfigFile))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ReportViewerAppletOpensReportAndExports()
        Dim folder = TestFolder(), data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
        Dim reports = Directory.CreateDirectory(Path.Combine(folder, "1691002755")).FullName
        File.Copy(Path.Combine(data, "Traffic.rdlc"), Path.Combine(reports, "1691000935"))
        File.Copy(Path.Combine(data, "Traffic.config"), Path.Combine(reports, "1691000935.config"))
        File.Copy(Path.Combine(data, "collector.config"), Path.Combine(reports, "collector.config"))
        Dim before = Environment.CurrentDirectory
        Environment.CurrentDirectory = folder
        Dim opened = OpenMain(Of ReportViewerApplet)("1691002801", "_reportViewerApplet")
        Dim main = opened.Item1, applet = opened.Item2
        Try
            Dim list = Field(Of ToolStripComboBox)(applet, "fClipList")
            Assert.Equal({"", Path.Combine("1691002755", "1691000935"), UiStrings.GetResourceString03()}, list.Items.Cast(Of String))
            list.SelectedIndex = 1
            Dim offered As New List(Of Object), details As String = Nothing
            Dim answer = Sub(f As Form)
                             If TypeOf f Is ReportParametersForm Then
                                 Dim grid = Field(Of DataGridView)(f, "vrvr_dgvParameters")
                                 offered = grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(2).Value).ToList()
                                 grid.Rows(0).Cells(2).Value = "2026-02-01"
                                 grid.Rows(1).Cells(2).Value = "443"
                                 Field(Of Button)(f, "vrvr_btnValidate").PerformClick()
                             Else
                                 details = f.Controls.OfType(Of TextBox).First().Text
                                 f.Close()
                             End If
                         End Sub
            Dim open = Field(Of ToolStripButton)(applet, "fTbAbrirClip")
            Answering(AddressOf open.PerformClick, answer)
            ' The data source's SQL Server is not there: the error shows in the applet's dialog.
            Assert.Contains("SqlException", details)
            Dim report = Field(Of ReportViewer)(applet, "fReportViewer").LocalReport
            Assert.Equal(Path.Combine("1691002755", "1691000935"), report.ReportPath)
            Assert.Equal({"443"}, report.GetParameters()("Port").Values)

            ' Opening it again offers the values given before.
            Answering(AddressOf open.PerformClick, answer)
            Assert.Equal(New Object() {"2026-02-01", "443"}, offered)

            Field(Of ToolStripMenuItem)(applet, "fAbrirOtroClip").PerformClick()
            Assert.Contains("(Port): 443", File.ReadAllText(Path.Combine(folder, "1691001030")))
        Finally
            main.Close()
            Environment.CurrentDirectory = before
        End Try
    End Sub

    ''' <summary>Export with no report open does nothing; a report without parameters exports.</summary>
    <Fact>
    Public Sub ReportViewerExportsReportWithoutParameters()
        Dim folder = TestFolder(), reports = Directory.CreateDirectory(Path.Combine(folder, "1691002755")).FullName
        File.WriteAllText(Path.Combine(reports, "1691000935"), "<Report/>")
        File.WriteAllText(Path.Combine(reports, "1691000935.config"), "<configuration/>")
        Dim before = Environment.CurrentDirectory
        Environment.CurrentDirectory = folder
        Dim opened = OpenMain(Of ReportViewerApplet)("1691002801", "_reportViewerApplet")
        Dim main = opened.Item1, applet = opened.Item2
        Try
            Dim export = Field(Of ToolStripMenuItem)(applet, "fAbrirOtroClip")
            export.PerformClick()
            Assert.False(File.Exists(Path.Combine(folder, "1691001030")))
            Field(Of ToolStripComboBox)(applet, "fClipList").SelectedIndex = 1
            Answering(AddressOf Field(Of ToolStripButton)(applet, "fTbAbrirClip").PerformClick)
            export.PerformClick()
            Assert.Equal(Path.Combine("1691002755", "1691000935"), File.ReadAllText(Path.Combine(folder, "1691001030")))
        Finally
            main.Close()
            Environment.CurrentDirectory = before
        End Try
    End Sub

    ''' <summary>Load reads the data sources (here through the collector file beside it) and the queries.</summary>
    <Fact>
    Public Sub ReportDataLoaderUsesTheDataSourcesOwnConnection()
        Dim folder = TestFolder(), data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
        For Each name In {"Traffic.config", "collector.config"}
            File.Copy(Path.Combine(data, name), Path.Combine(folder, name))
        Next
        Dim loader As New ReportDataLoader(Path.Combine(folder, "Traffic.config"))
        loader.Load()
        Assert.Throws(Of KeyNotFoundException)(Function() loader.GetQueryData("Sales", Nothing, String.Empty))
        ' An empty default would fail before connecting; the collector file's string reaches the server.
        Assert.Throws(Of SqlClient.SqlException)(Function() loader.GetQueryData("Traffic", Nothing, String.Empty))
    End Sub

End Class
