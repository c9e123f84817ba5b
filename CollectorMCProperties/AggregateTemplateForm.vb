Imports FlowCollector.Applets

''' <summary>
''' Dialog that turns a chosen set of flow fields into a new result table in SQL Server or MySQL
''' storage. The constructor fills the column list, and btnOK_Click runs ProcessQuery. ProcessQuery
''' validates the name, builds the CREATE statement from MapColumnTypes and GetStrategy, and hands
''' it to the provider-specific create method.
''' </summary>
Public Class AggregateTemplateForm
    ''' <summary>
    ''' Chooses which provider branch each database method takes; set once in the constructor.
    ''' </summary>
    Private mStorageType As EnumStorageType
    ''' <summary>
    ''' Stays Nothing until SetTableName runs, so GetTableName is only meaningful after ProcessQuery
    ''' has passed validation.
    ''' </summary>
    Private mResultName As String
    ''' <summary>
    ''' Filtered field list bound to olvQueryColumns; MapColumnTypes and CreateAggregationObjects
    ''' both read it, so it must be filled before OK is pressed.
    ''' </summary>
    Private mSourceColumns As List(Of AggregateTemplateItem)
    Private mConnectionString As String = String.Empty 'Storage connection string

    ''' <summary>
    ''' Returns the stored field, not the live text box, so edits typed after the last SetTableName
    ''' call are not reflected here.
    ''' </summary>
    Public Function GetTableName() As String
        Return mResultName
    End Function

    ''' <summary>
    ''' Keeps the field and text box in step; ProcessQuery calls this before formatting the SQL so
    ''' the created name and the success message agree.
    ''' </summary>
    Public Sub SetTableName(ByVal value As String)
        mResultName = value
        txtTableName.Text = value
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first because LoadSourceColumns writes to designer controls
    ''' such as ColumnHeader1 and olvQueryColumns.
    ''' </summary>
    Public Sub New(ByVal StorageConnectionString As String, ByVal sType As EnumStorageType, ByVal ListOfColumns As List(Of TemplateType), ByVal FieldsCollection As List(Of AggregateTemplateItem))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        mConnectionString = StorageConnectionString
        mStorageType = sType
        LoadSourceColumns(ListOfColumns, FieldsCollection)
    End Sub

    ''' <summary>
    ''' Keeps only the items whose FlowField is found in ListOfColumns, in FieldsCollection order;
    ''' for example, fields A, B, C filtered by a list holding C and A give the rows A, C.
    ''' Duplicates in FieldsCollection are kept.
    ''' </summary>
    Private Sub LoadSourceColumns(ByVal ListOfColumns As List(Of TemplateType), ByVal FieldsCollection As List(Of AggregateTemplateItem))
        ' AspectGetter delegates supply the cell text per row object, so each row object must be
        ' an AggregateTemplateItem or the cast fails.
        ColumnHeader1.AspectGetter = Function(rowObject As Object) CType(rowObject, AggregateTemplateItem).FlowField
        ColumnHeader2.AspectGetter = Function(rowObject As Object)
                                         Dim TargetColumn As String = CType(rowObject, AggregateTemplateItem).TargetColumn
                                         ' VB string equality treats Nothing as equal to
                                         ' String.Empty, so a missing target name also shows the
                                         ' resource placeholder text.
                                         If Not TargetColumn = String.Empty Then
                                             Return TargetColumn
                                         End If
                                         Return UiStrings.GetResourceString22()
                                     End Function

        mSourceColumns = New List(Of AggregateTemplateItem)
        For Each scol As AggregateTemplateItem In FieldsCollection
            If ListOfColumns.Contains(scol.FlowField) Then
                mSourceColumns.Add(scol)
            End If
        Next
        ' Binds the filtered list; ProcessQuery later uses the bound item count to decide whether
        ' any columns were chosen.
        olvQueryColumns.SetObjects(mSourceColumns)
        olvQueryColumns.Refresh()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Show the wait cursor
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' On success the dialog reports the created name and closes with OK; on failure
        ' DialogResult is reset to None so the form stays open for correction.
        If ProcessQuery() = True Then
            MessageBox.Show(String.Format(UiStrings.GetResourceString28(), Me.GetTableName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when one of the create methods reports success. Each validation failure
    ''' either marks txtTableName through ShowError or stops after a declined prompt, and ends at
    ''' the final Return False.
    ''' </summary>
    Private Function ProcessQuery() As Boolean
        Dim TableName As String = String.Empty
        Dim CreateTableSql As String
        ' Check table name
        TableName = txtTableName.Text
        If Not String.IsNullOrEmpty(TableName) Then
            ' Check if table exists
            If TableExists(TableName, mStorageType, mConnectionString) Then
                If MessageBox.Show(Me, UiStrings.GetResourceString29(), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' If table and view and procedure exists ask for overwrite 
                    If MessageBox.Show(Me, UiStrings.GetResourceString16(), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                        ' A failing check here only flags the text box; control still falls
                        ' through to the column check and the create step.
                        If Not TableEverythingExists(TableName, mStorageType, mConnectionString) Then
                            ShowError(txtTableName, UiStrings.GetResourceString27())
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
            ' With no bound rows there is nothing to define, so the name box is flagged instead of
            ' building SQL.
            If olvQueryColumns.Items.Count > 0 Then
                SetTableName(TableName)
                ' The format resource receives the table name, the joined column definitions and
                ' the key clause, in that order.
                CreateTableSql = String.Format(ResourceStrings.GetString(1690993487), GetTableName, MapColumnTypes(mSourceColumns), GetStrategy(mStorageType, cmbPrimaryKeys.SelectedIndex))
                Select Case mStorageType
                    Case EnumStorageType.SqlDatabase
                        Return CreateAggregattionSQLServer(CreateTableSql)
                    Case EnumStorageType.MySqlDatabase
                        Return CreateAggregattionMySQL(CreateTableSql)
                    Case Else
                        Throw New Exception("Not supported")
                End Select
            Else
                ShowError(txtTableName, UiStrings.GetResourceString09())
            End If
        Else
            ShowError(txtTableName, UiStrings.GetResourceString10())
        End If
        Return False
    End Function

    ''' <summary>
    ''' Maps the key combo index to a clause. Index 0, and any other index including -1 when nothing
    ''' is selected, gives an empty string. For MySQL, index 1 and index 2 both give "PRIMARY KEY
    ''' (idx)"; for SQL Server they give the two WITH clauses, each with a leading space.
    ''' </summary>
    Private Function GetStrategy(ByVal storageType As EnumStorageType, ByVal sIndex As Integer) As String
        Select Case sIndex
            Case 0
                Return String.Empty
            Case 1
                If storageType = EnumStorageType.SqlDatabase Then
                    Return " WITH PRIMARY KEY"
                Else
                    Return "PRIMARY KEY (idx)"
                End If
            Case 2
                If storageType = EnumStorageType.SqlDatabase Then
                    Return " WITH UNIQUE KEY"
                Else
                    Return "PRIMARY KEY (idx)"
                End If
        End Select
        Return String.Empty
    End Function

    ''' <summary>
    ''' Creates the table on one connection and, when chkDropIfExists is checked, runs the extra
    ''' object script on that same open connection before the Using block disposes it. Any exception
    ''' shows a message and yields False.
    ''' </summary>
    Private Function CreateAggregattionSQLServer(ByVal CreateTableSql As String) As Boolean
        Try
            Using locConnection As New SqlClient.SqlConnection(mConnectionString)
                locConnection.Open()
                Dim sqlCreate As New SqlClient.SqlCommand(CreateTableSql, locConnection)
                sqlCreate.ExecuteNonQuery()
                If chkDropIfExists.Checked Then
                    CreateAggregationObjects(locConnection)
                End If
            End Using
            Return True
        Catch sqlex As SqlClient.SqlException
            ' SqlException number 2714 gets an information message built from resource 27; other
            ' SqlExceptions get the generic error message.
            If sqlex.Number = 2714 Then
                MessageBox.Show(String.Format(UiStrings.GetResourceString27(), sqlex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(String.Format(UiStrings.GetResourceString06(), sqlex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format(UiStrings.GetResourceString06(), ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Runs a script file from the application folder in batches. Lines accumulate until a line
    ''' equal to the separator resource (trimmed, case-insensitive) is read; then the tokens are
    ''' replaced and the batch is executed. Text after the last separator line is never executed.
    ''' </summary>
    Private Sub CreateAggregationObjects(ByVal Connection As SqlClient.SqlConnection)
        ' Repeats the storage check, so calling this for MySQL storage does nothing.
        If mStorageType = EnumStorageType.SqlDatabase Then
            Dim Script As String = String.Empty
            Dim ResultTable As String = txtTableName.Text
            Dim ColumnList As New System.Text.StringBuilder()
            Dim ScriptValue1 As String = ResourceStrings.GetString(1690995812)
            Dim ScriptValue2 As String = ResourceStrings.GetString(1690995806)
            Dim ScriptValue3 As String = ResourceStrings.GetString(1690995943)
            Dim ScriptValue4 As String = ResourceStrings.GetString(1690995920)
            ' Builds the column fragment: columns of one particular type, or whose target name is
            ' one of four fixed names, each add a formatted piece; all others add nothing.
            For Each Column As AggregateTemplateItem In mSourceColumns
                If Column.TargetColumnType = ResourceStrings.GetString(1690996018) Then
                    ColumnList.Append(String.Format(ResourceStrings.GetString(1690996025), Column.TargetColumn))
                ElseIf Column.TargetColumn = ResourceStrings.GetString(1690996201) OrElse Column.TargetColumn = ResourceStrings.GetString(1690996165) OrElse Column.TargetColumn = ResourceStrings.GetString(1690996177) OrElse Column.TargetColumn = ResourceStrings.GetString(1690996141) Then
                    ColumnList.Append(String.Format(ResourceStrings.GetString(1690996099), Column.TargetColumn))
                End If
            Next
            Dim ScriptLines As String() = System.IO.File.ReadAllLines(System.IO.Path.Combine(Application.StartupPath, ResourceStrings.GetString(1690996341)))
            For Each ScriptLine As String In ScriptLines
                Dim CleanLine As String = ScriptLine
                ' The leading line feed is stripped only for the separator comparison; the
                ' appended text still uses the original ScriptLine.
                If ScriptLine.StartsWith(vbLf) Then
                    CleanLine = ScriptLine.TrimStart(ControlChars.Lf)
                End If
                If String.Compare(CleanLine.Trim(), ResourceStrings.GetString(1690996290), True) = 0 Then
                    ' Each Replace runs over the whole batch text, so a token appearing several
                    ' times is replaced everywhere, and ResultTable comes from the text box at run
                    ' time.
                    Script = Script.Replace(ResourceStrings.GetString(1690996299), ScriptValue2)
                    Script = Script.Replace(ResourceStrings.GetString(1690996260), ScriptValue4)
                    Script = Script.Replace(ResourceStrings.GetString(1690996284), ColumnList.ToString())
                    Script = Script.Replace(ResourceStrings.GetString(1690996235), ScriptValue1)
                    Script = Script.Replace(ResourceStrings.GetString(1690996450), ScriptValue3)
                    Script = Script.Replace(ResourceStrings.GetString(1690996472), ResultTable)
                    Dim ScriptCommand As New SqlClient.SqlCommand(Script, Connection)
                    ' Allows each batch up to 300 seconds instead of the provider default.
                    ScriptCommand.CommandTimeout = 300
                    ' Errors from a batch are swallowed so later batches still run, and Script is
                    ' cleared either way.
                    Try
                        ScriptCommand.ExecuteNonQuery()
                    Catch
                    End Try
                    Script = String.Empty
                Else
                    Script = Script & ScriptLine & ResourceStrings.GetString(1690996438)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' MySQL path only runs the CREATE statement; no extra objects are made, matching the checkbox
    ''' being disabled for non-SQL Server storage in the Load handler.
    ''' </summary>
    Private Function CreateAggregattionMySQL(ByVal CreateTableSql As String) As Boolean
        Try
            Using locConnection As New MySql.Data.MySqlClient.MySqlConnection(mConnectionString)
                locConnection.Open()
                Dim sqlCreate As New MySql.Data.MySqlClient.MySqlCommand(CreateTableSql, locConnection)
                sqlCreate.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show(String.Format(UiStrings.GetResourceString06(), ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Attaches the message to the control through dlgError. The negative padding of -20 pulls the
    ''' icon left, inside the control's right edge.
    ''' </summary>
    Private Sub ShowError(ByVal ControlToShow As System.Windows.Forms.Control, ByVal ErrorText As String)

        dlgError.SetError(ControlToShow, ErrorText)
        dlgError.SetIconAlignment(ControlToShow, ErrorIconAlignment.MiddleRight)
        dlgError.SetIconPadding(ControlToShow, -20)
    End Sub

    ''' <summary>
    ''' Table names are wrapped in square brackets. A SqlException shows resource 13, and other
    ''' exceptions are ignored.
    ''' </summary>
    Private Sub DeleteTable(ByVal TableName As String)
        Try
            Using locConnection As New Data.SqlClient.SqlConnection(mConnectionString)
                locConnection.Open()
                Dim sqlCreate As New Data.SqlClient.SqlCommand(String.Format("drop table [{0}]", TableName), locConnection)
                sqlCreate.ExecuteNonQuery()
                If MessageBox.Show(Me, UiStrings.GetResourceString29(), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    If MessageBox.Show(Me, UiStrings.GetResourceString16(), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                        Dim sqlDelete As New Data.SqlClient.SqlCommand(String.Format("drop table [{0}]", TableName), locConnection)
                        sqlDelete.ExecuteNonQuery()
                    End If
                End If
            End Using
        Catch sqlex As SqlClient.SqlException
            MessageBox.Show(Me, UiStrings.GetResourceString13(), Application.ProductName)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub CollectorMapView(ByVal TableName As String)
    End Sub

    ''' <summary>
    ''' Turns each item into a "name type" definition. The lowercased TargetColumnType is matched
    ''' against resource keys, so TargetColumnType must not be Nothing. Several source types share
    ''' one target type, and unmatched types fall to Case Else, so the initial ColumnType value is
    ''' always replaced. An empty list yields an empty string from String.Join.
    ''' </summary>
    Private Shared Function MapColumnTypes(ByVal Columns As List(Of AggregateTemplateItem)) As String
        Dim Definitions As New List(Of String)
        For Each Column As AggregateTemplateItem In Columns
            Dim ColumnName As String = Column.TargetColumn
            Dim ColumnType As String = ResourceStrings.GetString(1690996363)
            Select Case Column.TargetColumnType.ToLower()
                Case ResourceStrings.GetString(1690996377)
                    ColumnType = ResourceStrings.GetString(1690996480)
                Case ResourceStrings.GetString(1690996588)
                    ColumnType = ResourceStrings.GetString(1690996498)
                Case ResourceStrings.GetString(1690996593)
                    ColumnType = ResourceStrings.GetString(1690996504)
                Case ResourceStrings.GetString(1690996546)
                    ColumnType = ResourceStrings.GetString(1690996504)
                Case ResourceStrings.GetString(1690996567)
                    ColumnType = ResourceStrings.GetString(1690996717)
                Case ResourceStrings.GetString(1690996568)
                    ColumnType = ResourceStrings.GetString(1690996568)
                Case ResourceStrings.GetString(1690996523)
                    ColumnType = ResourceStrings.GetString(1690996568)
                Case ResourceStrings.GetString(1690996538)
                    ColumnType = ResourceStrings.GetString(1690996728)
                Case ResourceStrings.GetString(1690996018)
                    ColumnType = ResourceStrings.GetString(1690996694)
                Case Else
                    ColumnType = ResourceStrings.GetString(1690996642)
            End Select
            Definitions.Add(String.Format(ResourceStrings.GetString(1690996671), ColumnName, ColumnType))
        Next
        Return String.Join(ResourceStrings.GetString(1690996609), Definitions.ToArray())
    End Function

    ''' <summary>
    ''' Reports existence as "the probe command ran without error". Any exception, including a
    ''' failed Open, returns False, so an unreachable server reads as a missing table. An
    ''' unsupported storage type throws before the Try, so no connection is left open.
    ''' </summary>
    Private Shared Function TableExists(ByVal TableName As String, ByVal StorageType As EnumStorageType, ByVal ConnectionString As String) As Boolean
        Dim locConnection As Data.Common.DbConnection
        Dim locCommand As Data.Common.DbCommand
        Select Case StorageType
            Case EnumStorageType.SqlDatabase
                locConnection = New SqlClient.SqlConnection(ConnectionString)
                locCommand = New SqlClient.SqlCommand(String.Format(ResourceStrings.GetString(1690996630), TableName), CType(locConnection, SqlClient.SqlConnection))
            Case EnumStorageType.MySqlDatabase
                locConnection = New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
                locCommand = New MySql.Data.MySqlClient.MySqlCommand(String.Format(ResourceStrings.GetString(1690996447), TableName), CType(locConnection, MySql.Data.MySqlClient.MySqlConnection))
            Case Else
                Throw New Exception(ResourceStrings.GetString(1690993453))
        End Select
        Try
            locConnection.Open()
            locCommand.ExecuteNonQuery()
            Return True
        Catch
            Return False
        Finally
            ' Finally closes the connection on both the True and False paths.
            locConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Same probe pattern as TableExists but with a different query per provider; success of the
    ''' command alone decides the result.
    ''' </summary>
    Private Shared Function TableEverythingExists(ByVal TableName As String, ByVal StorageType As EnumStorageType, ByVal ConnectionString As String) As Boolean
        Dim locConnection As Data.Common.DbConnection
        Dim locCommand As Data.Common.DbCommand
        Select Case StorageType
            Case EnumStorageType.SqlDatabase
                locConnection = New SqlClient.SqlConnection(ConnectionString)
                locCommand = New SqlClient.SqlCommand(String.Format(ResourceStrings.GetString(1690994807), TableName), CType(locConnection, SqlClient.SqlConnection))
            Case EnumStorageType.MySqlDatabase
                locConnection = New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
                locCommand = New MySql.Data.MySqlClient.MySqlCommand(String.Format(ResourceStrings.GetString(1690996414), TableName), CType(locConnection, MySql.Data.MySqlClient.MySqlConnection))
            Case Else
                Throw New Exception(ResourceStrings.GetString(1690993453))
        End Select
        Try
            locConnection.Open()
            locCommand.ExecuteNonQuery()
            Return True
        Catch
            Return False
        Finally
            locConnection.Close()
        End Try
    End Function

    Private Sub AggregateTemplateForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Index 0 selects the empty key clause, so the default statement carries no key
        ' definition.
        cmbPrimaryKeys.SelectedIndex = 0
        ' Only the SQL Server path can run the object script, so the option is pre-checked there
        ' and disabled for every other storage type.
        If mStorageType = EnumStorageType.SqlDatabase Then
            chkDropIfExists.Checked = True
        Else
            chkDropIfExists.Enabled = False
        End If
    End Sub

End Class
