Imports System.Data.SqlClient
Imports System.Reflection
Imports QuataRo.Dialogs.SQLConnect

Public Class Dialogs004Tests

    ''' <summary>Runs the message loop until the condition holds or the seconds pass.</summary>
    Private Shared Sub PumpUntil(ByVal done As Func(Of Boolean), Optional ByVal seconds As Double = 10)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not done() AndAlso DateTime.Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>Closes each message box that opens while it lives and keeps its caption|text.</summary>
    Private NotInheritable Class MessageBoxWatcher
        Implements IDisposable
        Public ReadOnly Shown As New List(Of String)
        Private WithEvents Poll As New Timer With {.Interval = 50, .Enabled = True}

        Private Sub Poll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Poll.Tick
            For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                Shown.Add(box.Text & "|" & CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                box.Close()
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Poll.Dispose()
        End Sub
    End Class

    ' D1: the connect test against a port with nothing listening fails quickly, shows the error in
    ' the dialog's own message and keeps what was entered in the connection string.
    <Fact>
    Public Sub Dialogs004ConnectFailureShowsErrorAndKeepsEnteredSettings()
        Using dlg As New SQLConnectDialog("Connect Timeout=1"), boxes As New MessageBoxWatcher
            dlg.Show()
            dlg.cmbSQLServer.Text = "127.0.0.1,1"
            dlg.cmbAuthentication.SelectedIndex = 1
            dlg.txtLogin.Text = "flow"
            dlg.txtPassword.Text = "secret"
            dlg.cmbDatabaseName.Text = "flows"
            dlg.AcceptButton.PerformClick()
            PumpUntil(Function() boxes.Shown.Count > 0)

            Dim expected As String = QuataRo.Dialogs.SQLConnect.Messages.uiConnectFailedTitle & "|" & String.Format(QuataRo.Dialogs.SQLConnect.Messages.uiConnectFailedMessage, "127.0.0.1,1", String.Empty)
            Assert.StartsWith(expected, boxes.Shown.Single())
            Assert.True(boxes.Shown(0).Length > expected.Length)
            Assert.NotEqual(DialogResult.OK, dlg.DialogResult)
            Assert.Null(dlg.ActiveConnection)
            Assert.True(dlg.cmbSQLServer.Enabled)
            Dim cs As New SqlConnectionStringBuilder(dlg.ConnectionInfo.ConnectionString)
            Assert.Equal({"127.0.0.1,1", "flows", "flow", "secret"}, {cs.DataSource, cs.InitialCatalog, cs.UserID, cs.Password})
            Assert.False(cs.IntegratedSecurity)
            Assert.Equal(1, cs.ConnectTimeout)
        End Using
    End Sub

    ' D1: Cancel during a running connect only aborts it: the controls come back at once and the
    ' late result is dropped, so no message box follows and the dialog stays open.
    <Fact>
    Public Sub Dialogs004CancelAbortsRunningConnect()
        Using dlg As New SQLConnectDialog("Data Source=127.0.0.1,1;Connect Timeout=1"), boxes As New MessageBoxWatcher
            dlg.Show()
            dlg.AcceptButton.PerformClick()
            Assert.False(dlg.cmbSQLServer.Enabled)
            dlg.CancelButton.PerformClick()
            Assert.True(dlg.cmbSQLServer.Enabled)
            PumpUntil(Function() False, 2)
            Assert.Empty(boxes.Shown)
            Assert.True(dlg.Visible)
        End Using
    End Sub

    ' D1: the server drop-down runs the discovery, which finds nothing here: the list holds only the
    ' blank entry and the controls are usable again.
    <Fact>
    Public Sub Dialogs004ServerDropDownListsDiscoveredServers()
        Using dlg As New SQLConnectDialog()
            dlg.Show()
            dlg.cmbSQLServer.DroppedDown = True
            PumpUntil(Function() dlg.cmbSQLServer.Enabled AndAlso Not dlg.cmbSQLServer.Items.Contains(QuataRo.Dialogs.SQLConnect.Messages.uiProgressStatusSearch))
            Assert.Equal({String.Empty}, dlg.cmbSQLServer.Items.Cast(Of String)().ToArray())
            Assert.True(dlg.cmbSQLServer.Enabled)
        End Using
    End Sub

    Private Shared Function ShowFinder(ByVal text As String, ByRef box As RichTextBox, ByRef finder As RichTextBoxFinder) As frmFind
        Dim host As New Form
        box = New RichTextBox With {.Text = text}
        host.Controls.Add(box)
        host.Show()
        finder = New RichTextBoxFinder(box)
        finder.Show(host)
        Return Application.OpenForms.OfType(Of frmFind)().Single()
    End Function

    ' D2: Find Next over a rich text box with whole word, match case, up/down and the start point.
    <Fact>
    Public Sub Dialogs004FindHonoursOptions()
        Dim box As RichTextBox = Nothing, finder As RichTextBoxFinder = Nothing
        Dim frm As frmFind = ShowFinder("alpha Alpha alphabet ALPHA end", box, finder)
        Try
            frm.txtFindText.Text = "alpha"
            frm.chkWholeWord.Checked = True
            frm.optStartTop.Checked = True
            frm.cmdFind.PerformClick()
            Assert.Equal(0, box.SelectionStart)
            Assert.True(frm.optStartLastFound.Enabled AndAlso frm.optStartLastFound.Checked)
            frm.cmdFind.PerformClick()
            Assert.Equal(6, box.SelectionStart)
            frm.cmdFind.PerformClick()
            Assert.Equal(21, box.SelectionStart)
            frm.optUp.Checked = True
            frm.cmdFind.PerformClick()
            Assert.Equal(6, box.SelectionStart)
            frm.chkMatchCase.Checked = True
            frm.txtFindText.Text = "ALPHA"
            frm.optStartTop.Checked = True
            frm.cmdFind.PerformClick()
            Assert.Equal(21, box.SelectionStart)
            Assert.Equal(5, box.SelectionLength)
        Finally
            finder.Dispose()
            box.FindForm().Dispose()
        End Try
    End Sub

    ' D2: a search without a match says so; after the find form is closed and shown again, the first
    ' match enables "last found" again.
    <Fact>
    Public Sub Dialogs004FindNotFoundAndReopen()
        Dim box As RichTextBox = Nothing, finder As RichTextBoxFinder = Nothing
        Dim frm As frmFind = ShowFinder("alpha beta", box, finder)
        Try
            Using boxes As New MessageBoxWatcher
                frm.txtFindText.Text = "gamma"
                frm.cmdFind.PerformClick()
                Assert.Equal({"|" & Localize.TextNotFound}, boxes.Shown.Select(Function(s) s.Substring(s.IndexOf("|"c))).ToArray())
            End Using
            frm.txtFindText.Text = "beta"
            frm.cmdFind.PerformClick()
            frm.cmdClose.PerformClick()
            finder.Show(box.FindForm())
            frm = Application.OpenForms.OfType(Of frmFind)().Single()
            Assert.False(frm.optStartLastFound.Enabled)
            frm.txtFindText.Text = "alpha"
            frm.optStartTop.Checked = True
            frm.cmdFind.PerformClick()
            Assert.True(frm.optStartLastFound.Enabled)
        Finally
            finder.Dispose()
            box.FindForm().Dispose()
        End Try
    End Sub

    Private Shared Function S(ByVal id As Integer) As String
        Return StringResources.GetString(id)
    End Function

    ' D3: the conversions, with the separators and keys that the hidden ids give. A value starts one
    ' character past the separator, and neither round trip gives back a string the other side reads.
    <Fact>
    Public Sub Dialogs004ConverterRoundTrips()
        Dim net As String = "Data Source=srv;Initial Catalog=db;User ID=u;Password=p"
        Dim ado As String = String.Join(";", {-343956201, -343956164, -343956142, -343955731, -343955961}.Select(Function(k, i) S(k) & S(-343955976) & "v" & i))
        Dim v As Func(Of Integer, String) = Function(i) S(-343955976).Substring(1) & "v" & i ' the separator's tail stays in each value

        Assert.Equal(S(-343956218) & v(0) & S(-343956179) & v(1) & S(-343956150) & v(2) & S(-343956125) & S(-343955783) & S(-343955752) & v(3) & S(-343955720) & v(4) & S(-343956125), ConnectionStringConverter.AdoToNet(ado))
        For Each p In {Tuple.Create(ConnectionStringConverter.enumDatabaseDriver.SQLOLEDB, -343955524), Tuple.Create(ConnectionStringConverter.enumDatabaseDriver.SQLNCLI, -343955623), Tuple.Create(ConnectionStringConverter.enumDatabaseDriver.SQLODBC, -343955615)}
            Assert.StartsWith(S(p.Item2) & net, ConnectionStringConverter.NetToAdo(net, p.Item1))
        Next
        Assert.Equal(S(-343956218) & S(-343956179) & S(-343956150) & S(-343956125) & S(-343955815) & S(-343955752) & S(-343955720) & S(-343956125), ConnectionStringConverter.AdoToNet(ConnectionStringConverter.NetToAdo(net)))
        Assert.Throws(Of ArgumentException)(Function() ConnectionStringConverter.NetToAdo(ConnectionStringConverter.AdoToNet(ado)))
    End Sub

    ' D3: a non-empty branch key switches AdoToNet to the six-key form; in either form missing keys
    ' give empty values.
    <Fact>
    Public Sub Dialogs004AdoToNetBranchKeyAndMissingKeys()
        Dim tail As String = S(-343955976).Substring(1)
        Dim ado As String = S(-343955984) & S(-343955976) & "db;" & S(-343955910) & S(-343955976) & "u"
        Assert.Equal(S(-343956218) & S(-343956179) & tail & "u" & S(-343956150) & S(-343955572) & S(-343955544) & tail & "db" & S(-343955720) & S(-343956125), ConnectionStringConverter.AdoToNet(ado))
        Assert.Equal(S(-343956218) & tail & "x" & S(-343956179) & S(-343956150) & S(-343956125) & S(-343955783) & S(-343955752) & S(-343955720) & S(-343956125), ConnectionStringConverter.AdoToNet(S(-343956201) & S(-343955976) & "x"))
    End Sub

End Class
