' A Windows Forms dialog that collects SQL Server connection settings, fills the server and
' database drop-downs on background threads, and test-opens a connection before closing with OK.
' Each background job runs on its own thread and stores that thread in BackGroundThread. A job
' applies its result only while that field still holds its own thread, so clearing the field on
' Cancel or close makes a running job's result be dropped. Results reach the controls through
' Invoke, and FrmControlsEnabled locks the inputs and shows progress while a job runs. On success
' the caller reads ConnectionInfo and ActiveConnection or ActiveConnectionOLEDB.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Threading

Public Class SQLConnectDialog
    Public Sub New()

        MyBase.New()

        Me.InitializeComponent()
        'Создайте все экземпляры объекта "Control" в InitializeComponent()
        'и затем добавьте все код инициализации

    End Sub

    ''' <summary>
    ''' Load later copies this parsed string's server, database, authentication mode, login and
    ''' password into the controls.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        MyBase.New()

        Me.InitializeComponent()
        'Создайте все экземпляры объекта "Control" в InitializeComponent()
        'и затем добавьте все код инициализации
        ConnectionInfo = New SqlClient.SqlConnectionStringBuilder(ConnectionString)
    End Sub

    ''' <summary>
    ''' When False, Connect opens nothing and accepts the entered settings with ActiveConnection
    ''' left Nothing.
    ''' </summary>
    Private _TryConnect As Boolean = True
    Private _ConnectAsOLEDB As Boolean = False
    Private _FixedDatabaseName As Boolean = False
    Private _LocalOnly As Boolean = False
    Private _NoRememberPassword As Boolean = False
    ''' <summary>
    ''' Only the newest job is remembered, so starting another job, pressing Cancel or closing the
    ''' form orphans the previous one; its thread still runs to the end, but its result is ignored.
    ''' </summary>
    Private BackGroundThread As Thread

    Public Property ConnectionInfo As New SqlConnectionStringBuilder
    Public Property RememberPassword As Boolean
    Public Property TryAutoConnect As Boolean
    Public Property ActiveConnection As SqlConnection
    Public Property ActiveConnectionOLEDB As OleDbConnection
    Public Property ServerAutoComplete As AutoCompleteSource
    Public Property DatabaseAutoComplete As AutoCompleteSource

    Public Property LocalOnly As Boolean
        Get
            Return _LocalOnly
        End Get
        Set(ByVal value As Boolean)
            _LocalOnly = value
        End Set
    End Property

    Public Property TryConnect As Boolean
        Get
            Return _TryConnect
        End Get
        Set(ByVal value As Boolean)
            _TryConnect = value
        End Set
    End Property

    Public Property ConnectAsOLEDB As Boolean
        Get
            Return _ConnectAsOLEDB
        End Get
        Set(ByVal value As Boolean)
            _ConnectAsOLEDB = value
        End Set
    End Property

    Public Property FixedDatabaseName As Boolean
        Get
            Return _FixedDatabaseName
        End Get
        Set(ByVal value As Boolean)
            _FixedDatabaseName = value
        End Set
    End Property

    Public Property NoRememberPassword As Boolean
        Get
            Return _NoRememberPassword
        End Get
        Set(ByVal value As Boolean)
            _NoRememberPassword = value
        End Set
    End Property

    ''' <summary>
    ''' When True the test connection is closed and disposed right after the test, even though
    ''' ActiveConnection or ActiveConnectionOLEDB was already set to that same object on success.
    ''' </summary>
    Public Property DisposeConnection As Boolean

    Public Function SaveState() As String
        Return String.Empty
    End Function

    Public Sub RestoreState(ByVal SavedState As String)

    End Sub

    Private Sub FrmControlsEnabled(ByVal enabled As Boolean, ByVal Status As String)
        LayoutTable.Enabled = enabled

        cmbSQLServer.Enabled = enabled
        ' FixedDatabaseName keeps the database box disabled even when the rest of the form is
        ' enabled.
        cmbDatabaseName.Enabled = If(_FixedDatabaseName, False, enabled)
        cmbAuthentication.Enabled = enabled

        ' The credentials panel depends on cmbAuthentication.Enabled, which was just changed, so
        ' its state must be recomputed here.
        cmbAuthentication_SelectedIndexChanged(Nothing, Nothing)

        cmdConnect.Enabled = enabled
        ' The progress picture and the status label are only visible while the inputs are locked.
        picProgress.Visible = Not enabled
        lblStatus.Visible = Not enabled
        lblStatus.Text = Status
    End Sub


    ''' <summary>
    ''' Callable from any thread. Exceptions are swallowed so that a form torn down between the
    ''' IsDisposed check and Invoke does not crash a worker thread.
    ''' </summary>
    Private Sub ThreadFrmControlsEnabled(ByVal enabled As Boolean, ByVal Status As String)

        Try
            If Not (Me.IsDisposed) Then
                If (Me.InvokeRequired) Then
                    Me.Invoke(New MethodInvoker(Sub() FrmControlsEnabled(enabled, Status)))
                Else
                    FrmControlsEnabled(enabled, Status)
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Starts from a copy of ConnectionInfo, so keys the form does not edit are kept, then overlays
    ''' the control values. For example, server "srv" with authentication index 1 and login "sa"
    ''' gives Data Source=srv, Integrated Security=False, User ID=sa, and an empty Initial Catalog
    ''' when UseInitialCatalog is False. Login and password are copied even for integrated security.
    ''' </summary>
    Private Function CreateConnectionString(ByVal UseInitialCatalog As Boolean) As SqlConnectionStringBuilder

        CreateConnectionString = New SqlConnectionStringBuilder(ConnectionInfo.ConnectionString)
        CreateConnectionString.DataSource = cmbSQLServer.Text
        CreateConnectionString.IntegratedSecurity = If(cmbAuthentication.SelectedIndex = 0, True, False)
        CreateConnectionString.UserID = txtLogin.Text
        CreateConnectionString.Password = txtPassword.Text
        CreateConnectionString.InitialCatalog = If(UseInitialCatalog, cmbDatabaseName.Text, String.Empty)
        CreateConnectionString.AsynchronousProcessing = True

    End Function

    ''' <summary>
    ''' The search runs only while the list is empty. The placeholder item both marks progress and
    ''' blocks a second search, and BeginInvoke closes the list once the drop-down has finished
    ''' opening.
    ''' </summary>
    Private Sub cmbSQLServer_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSQLServer.DropDown
        If cmbSQLServer.Items.Count = 0 Then
            BeginInvoke(New MethodInvoker(Sub() cmbSQLServer.DroppedDown = False))
            cmbSQLServer.Items.Add(Messages.uiProgressStatusSearch)
            ThreadFrmControlsEnabled(False, Messages.uiProgressStatusSearch)
            Dim FillServerList As New Threading.Thread(AddressOf FillServerListThreaded)
            FillServerList.Name = "FillServerList"
            BackGroundThread = FillServerList
            FillServerList.Start()
        End If
    End Sub

    ''' <summary>
    ''' Any exception from the catalog call is treated as no result. A non-null result that is not a
    ''' List(Of String) leaves only the blank first entry.
    ''' </summary>
    Private Sub FillServerListThreaded()

        Dim Servers As Object
        Try
            Servers = ServerCatalog.EnumAvailableSqlServers(True)
        Catch ex As Exception
            ' Ошибки интерфейса, DXM - х64, и т.д. теперь мы можем обойти.
            Servers = Nothing
        End Try

        ' Only the job that still owns BackGroundThread may touch the controls; an abandoned job
        ' just ends.
        If BackGroundThread Is System.Threading.Thread.CurrentThread Then
            Invoke(New MethodInvoker(Sub()
                                           If Servers IsNot Nothing Then
                                               cmbSQLServer.Items.Clear()
                                               cmbSQLServer.Items.Add(String.Empty)
                                               If TypeOf Servers Is List(Of String) Then
                                                   cmbSQLServer.Items.AddRange(CType(Servers, List(Of String)).ToArray())
                                               End If
                                               cmbSQLServer.DroppedDown = True
                                           Else
                                               ' Without the placeholder the next drop-down searches again.
                                               cmbSQLServer.Items.Clear()
                                           End If
                                       End Sub))
            ' Invoke is synchronous, so the list is already updated when ownership is released and
            ' the form is unlocked.
            BackGroundThread = Nothing
            ThreadFrmControlsEnabled(True, String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' A Cancel click that has just abandoned a job sets the button's result to None; this refuses
    ''' that one close and restores Cancel, so the next click closes. Every close attempt, including
    ''' a refused one, also drops ownership of any running job.
    ''' </summary>
    Private Sub SQLConnectDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If cmdCancel.DialogResult = System.Windows.Forms.DialogResult.None Then
            e.Cancel = True
            cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
        BackGroundThread = Nothing
    End Sub

    Private Sub SQLConnectDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' With On Error Resume Next, a failing assignment is skipped and the remaining fields are
        ' still filled.
        On Error Resume Next
        ' Index 0 means integrated security and 1 means a SQL login, matching
        ' CreateConnectionString.
        cmbAuthentication.SelectedIndex = If(ConnectionInfo.IntegratedSecurity, 0, 1)
        cmbSQLServer.Text = ConnectionInfo.DataSource
        cmbDatabaseName.Text = ConnectionInfo.InitialCatalog
        txtLogin.Text = ConnectionInfo.UserID
        txtPassword.Text = ConnectionInfo.Password
        chkSavePassword.Checked = RememberPassword
        cmbSQLServer.AutoCompleteSource = ServerAutoComplete
        cmbDatabaseName.AutoCompleteSource = DatabaseAutoComplete
        chkSavePassword.Visible = Not _NoRememberPassword
        ' Cleared so that a connection from an earlier showing is not reported if this one is
        ' cancelled.
        ActiveConnection = Nothing
        ThreadFrmControlsEnabled(True, String.Empty)
        txtLogin.SelectAll()
        txtPassword.SelectAll()
        cmbSQLServer.SelectAll()

    End Sub

    ''' <summary>
    ''' Also called directly with Nothing arguments from FrmControlsEnabled. Login and password are
    ''' editable only for a SQL login while the combo box itself is enabled.
    ''' </summary>
    Private Sub cmbAuthentication_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAuthentication.SelectedIndexChanged

        If cmbAuthentication.SelectedIndex = 0 OrElse cmbAuthentication.Enabled = False Then
            pnlCredentials.Enabled = False
        Else
            pnlCredentials.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Same lazy pattern as the server list, but it connects without a database so the server's
    ''' default catalog is used for the query.
    ''' </summary>
    Private Sub cmbDatabaseName_DropDown(sender As Object, e As EventArgs) Handles cmbDatabaseName.DropDown
        If cmbDatabaseName.Items.Count = 0 Then
            cmbDatabaseName.Items.Add(Messages.uiProgressStatusSearch)
            ThreadFrmControlsEnabled(False, String.Empty)

            Dim FillDBList As New Threading.Thread(AddressOf FillDBListThreaded)
            FillDBList.Name = "FillDBListThread"
            BackGroundThread = FillDBList
            FillDBList.Start(CreateConnectionString(False))
        End If
    End Sub

    ''' <summary>
    ''' The parameter hides the ConnectionInfo property; it is the builder copy, so the dialog's
    ''' settings are not changed here.
    ''' </summary>
    Private Sub FillDBListThreaded(ByVal ConnectionInfo As Object)

        Dim MasterConnectionInfo As SqlConnectionStringBuilder = CType(ConnectionInfo, SqlConnectionStringBuilder)
        Dim c As New SqlClient.SqlConnection(MasterConnectionInfo.ConnectionString)
        Dim DBList As List(Of String)

        Try
            c.Open()
            DBList = ServerCatalog.GetDBsList(c)
            c.Close()
        Catch ex As Exception
            ' Closing in both branches keeps a failed query from leaving the connection open.
            c.Close()
            DBList = Nothing
        End Try

        ' This is the same ownership check as for the server list. A failed open or query leaves
        ' DBList as Nothing, and the placeholder is cleared so the next drop-down lists again.
        If BackGroundThread Is System.Threading.Thread.CurrentThread Then
            Invoke(New MethodInvoker(Sub()
                                           ' A pending cancellation on SQLConnectWorker also
                                           ' discards the list, leaving it empty so it will be
                                           ' fetched again.
                                           If TypeOf DBList Is List(Of String) AndAlso Not SQLConnectWorker.CancellationPending Then
                                               cmbDatabaseName.Items.Clear()
                                               cmbDatabaseName.Items.AddRange(DBList.ToArray())
                                           Else
                                               cmbDatabaseName.Items.Clear()
                                           End If
                                       End Sub))
            BackGroundThread = Nothing
            ThreadFrmControlsEnabled(True, String.Empty)
        End If

    End Sub


    ''' <summary>
    ''' Any change of server invalidates the cached database list, so the next drop-down queries the
    ''' new server.
    ''' </summary>
    Private Sub cmbSQLServer_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSQLServer.TextChanged
        cmbDatabaseName.Items.Clear()
    End Sub

    Private Sub cmdConnect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdConnect.Click

        ThreadFrmControlsEnabled(False, Messages.uiProgressStatusConnect)
        ' RememberPassword is only updated here, so closing without Connect keeps the caller's
        ' value.
        RememberPassword = chkSavePassword.Checked

        Dim TestConnection As New Threading.Thread(AddressOf TestConnectionThreaded)
        TestConnection.Name = "TestConnection"
        BackGroundThread = TestConnection
        TestConnection.Start(CreateConnectionString(True))

    End Sub

    ''' <summary>
    ''' OpenStatus is True on success or the exception message on failure; the UI callback uses its
    ''' type to tell the two apart.
    ''' </summary>
    Private Sub TestConnectionThreaded(ByVal ConnectionInfo As Object)

        Dim TestBuilder As SqlConnectionStringBuilder = CType(ConnectionInfo, SqlConnectionStringBuilder)
        Dim OpenStatus As Object

        If _TryConnect Then
            If _ConnectAsOLEDB Then
                ' Cleared before the string is appended to the strSQLOLEDB prefix for the OLE DB
                ' provider.
                TestBuilder.AsynchronousProcessing = False

                Dim ConnectionOLEDB As New OleDbConnection(strSQLOLEDB & TestBuilder.ConnectionString)

                Try
                    ConnectionOLEDB.Open()
                    OpenStatus = True
                    Me.ActiveConnectionOLEDB = ConnectionOLEDB
                Catch ex As Exception
                    OpenStatus = ex.Message
                    Me.ActiveConnectionOLEDB = Nothing
                End Try

                If DisposeConnection Then
                    ConnectionOLEDB.Close()
                    ConnectionOLEDB.Dispose()
                End If

            Else
                Dim SQLConnection As New SqlClient.SqlConnection(TestBuilder.ConnectionString)

                Try
                    SQLConnection.Open()
                    OpenStatus = True
                    Me.ActiveConnection = SQLConnection
                Catch ex As Exception
                    OpenStatus = ex.Message
                    Me.ActiveConnection = Nothing
                End Try

                If DisposeConnection Then
                    SQLConnection.Close()
                    SQLConnection.Dispose()
                    SQLConnection = Nothing
                End If
            End If

        Else
            ' Nothing is opened, and the result is treated as a success.
            Me.ActiveConnection = Nothing
            OpenStatus = True
        End If

        ' This is stored even when the open fails, so the error message names the server that was
        ' tried; a cancelled job leaves the dialog's settings as they are.
        If BackGroundThread Is System.Threading.Thread.CurrentThread Then Me.ConnectionInfo = TestBuilder

        If BackGroundThread Is System.Threading.Thread.CurrentThread Then
            Invoke(New MethodInvoker(Sub()
                                           If TypeOf OpenStatus Is Boolean AndAlso OpenStatus = True Then
                                               Me.DialogResult = System.Windows.Forms.DialogResult.OK
                                               Me.Hide()
                                           ElseIf TypeOf OpenStatus Is String Then
                                               ' The form is unlocked before the modal message box,
                                               ' and unlocked again after Invoke returns, once the
                                               ' box is dismissed.
                                               ThreadFrmControlsEnabled(True, String.Empty)
                                               MessageBox.Show(String.Format(Messages.uiConnectFailedMessage, Me.ConnectionInfo.DataSource, OpenStatus.ToString()), Messages.uiConnectFailedTitle)
                                           End If
                                       End Sub))
            BackGroundThread = Nothing
            ThreadFrmControlsEnabled(True, String.Empty)
        End If
    End Sub

    Private Sub SQLConnectWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles SQLConnectWorker.RunWorkerCompleted

    End Sub

    ''' <summary>
    ''' While a job is running, Cancel only abandons it and clears that job's placeholder so the
    ''' next drop-down searches again; a connection test has no list to clear. Otherwise the dialog
    ''' closes with Cancel.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If Not BackGroundThread Is Nothing Then
            If BackGroundThread.Name = "FillServerList" Then
                cmbSQLServer.Items.Clear()
            ElseIf BackGroundThread.Name = "FillDBListThread" Then
                cmbDatabaseName.Items.Clear()
            End If
            BackGroundThread = Nothing
            ThreadFrmControlsEnabled(True, String.Empty)
            cmdCancel.DialogResult = System.Windows.Forms.DialogResult.None
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub SQLConnectDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' DoEvents lets the freshly shown form process pending messages before the automatic
        ' Connect click locks it.
        If TryAutoConnect And cmdConnect.Enabled Then
            Application.DoEvents()
            cmdConnect.PerformClick()
        End If
    End Sub

End Class
