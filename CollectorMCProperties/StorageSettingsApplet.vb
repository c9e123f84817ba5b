' Edits the storage section of the collector's XML configuration: where aggregated flow records go
' (SQL Server, MySQL or a CSV file), which flow fields are stored and in what order, and the
' command text built from them. The host calls Init, then Show, which loads the field catalogue
' once into _templateItems and calls ReadConfig to fill the form. Hide offers to save and removes
' the toolbar buttons Show added. templateFields holds the ordered selection, and the list view's
' check callbacks, the preset handler, PopulateFields and SaveConfig all share it. SaveConfig
' merges the form into the stored settings, rewrites the file and signals the collector service.
Imports System.IO
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BrightIdeasSoftware
Imports FlowCollector.Aggregator.Standalone
Imports FlowCollector.Applets
Imports IPCollector
Imports MySql.Data.MySqlClient
Imports SerializeExtensions
Imports QuataRo.Shared.Components

''' <summary>
''' Settings applet for the storage back end. SaveConfig writes into the _storage object that
''' ReadConfig loaded, or into the saved configuration's storage when ReadConfig failed.
''' </summary>
Public NotInheritable Class StorageSettingsApplet
    Inherits UserControl
    Implements IManagementApplet

    ''' <summary>
    ''' Host that owns the toolbar and options; set in Init and used by Show and Hide, so Init has
    ''' to run before either of them.
    ''' </summary>
    Private _managementHost As IManagementHost
    Private _configId As String
    ''' <summary>
    ''' Set by the text-change handlers and by PopulateFields, and cleared at the end of ReadConfig
    ''' and after a successful SaveConfig; Hide reads it to decide whether to ask about saving.
    ''' </summary>
    Private _hasChanges As Boolean
    ''' <summary>
    ''' Storage section loaded by ReadConfig. SaveConfig edits this same object and stores it back,
    ''' so settings with no control on the form survive a save. It stays Nothing until a ReadConfig
    ''' call succeeds.
    ''' </summary>
    Private _storage As StorageProperties
    ''' <summary>
    ''' Field catalogue from GetTemplateItems, loaded on the first Show and reused afterwards; it is
    ''' the list view's object list and the lookup table for column names and data types.
    ''' </summary>
    Private _templateItems As List(Of AggregateTemplateItem)

    ''' <summary>
    ''' Selected flow fields in selection order; that order sets the column order of the generated
    ''' command and of the saved Fields list.
    ''' </summary>
    Private templateFields As New List(Of TemplateType)

    ''' <summary>
    ''' Stacks the CSV and MySQL panels exactly over the SQL Server group, so the three share one
    ''' area and cbStorageType_SelectedIndexChanged only has to toggle their visibility.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        pnCsv.Location = grpSqlServer.Location
        pnCsv.Size = grpSqlServer.Size

        pnMySql.Location = grpSqlServer.Location
        pnMySql.Size = grpSqlServer.Size
    End Sub

#Region "***** IManagementApplet Interface Implementation *****"

    Private Function CanHide() As Boolean Implements IManagementApplet.CanHide
        Return True
    End Function

    Private Function CanProcess(configId As String) As Boolean Implements IManagementApplet.CanProcess
        ' The applet claims only the single configuration id held in this resource string.
        Return configId = ResourceStrings.GetString(1690998911)
    End Function

    Private Function Hide() As Boolean Implements IManagementApplet.Hide
        ' Unsaved edits prompt the user; answering No drops them, and the applet hides either way
        ' because the function returns True.
        If _hasChanges Then
            If MessageBox.Show(UiStrings.GetResourceString11(), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                SaveConfig()
            End If
        End If

        'Remove toolbar buttons
        _managementHost.RemoveButton(ResourceStrings.GetString(1690998849))
        ' Together with the line above, removes the two buttons Show adds under the same resource
        ' ids, so repeated Show and Hide cycles do not pile up buttons.
        _managementHost.RemoveButton(ResourceStrings.GetString(1690993990))
        'Save listview column order and width
        SaveListViewSate()

        Return True
    End Function

    Private Sub Init(managementHost As IManagementHost) Implements IManagementApplet.Init
        ' _managementHost is assigned before GetOption runs, so it is set even if reading the
        ' option throws; that failure is swallowed and _configId stays Nothing.
        Try
            _managementHost = managementHost
            Me._configId = Convert.ToString(_managementHost.GetOption(ResourceStrings.GetString(1690998871)))
        Catch ex As Exception
        End Try

        Try
            ' CreateDirectory does nothing when the folder already exists, and any error here is
            ' ignored.
            Directory.CreateDirectory(Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder, ResourceStrings.GetString(1690998829)))
        Catch
        End Try

        ListViewState.LocalizeListView(lvTemplateFields)
    End Sub

    Private Function ItemClick(itemId As String) As Boolean Implements IManagementApplet.ItemClick
        Return False 'Not supported
    End Function

    Private Function PopupMenu(menuId As String) As Boolean Implements IManagementApplet.PopupMenu
        Return False 'Not supported
    End Function

    Private Function Show(configId As String) As Boolean Implements IManagementApplet.Show
        Try
            ' The buttons are added before any loading, so they are present even when ReadConfig
            ' throws and the exception is shown below.
            _managementHost.AddButton(ResourceStrings.GetString(1690998849), String.Empty, ManagementButtonTypeEnum.Splitter)
            _managementHost.AddButton(ResourceStrings.GetString(1690993990), UiStrings.GetResourceString25(), ManagementButtonTypeEnum.Button)
            ' The catalogue is read from disk only on the first Show; later calls reuse it.
            If (_templateItems Is Nothing) Then
                _templateItems = GetTemplateItems()
            End If
            ReadConfig()
            RestoreListViewSate()
        Catch ex As Exception
            ' Any exception from loading is shown as its full text, and Show still returns True.
            MessageBox.Show(ex.ToString)
        End Try

        Return True
    End Function

    Private Function ToolbarPressed(actionId As String) As Boolean Implements IManagementApplet.ToolbarPressed
        ' The action id is upper-cased before comparing, so the ids in these resource strings must
        ' be upper case to match; unknown ids return False and are left unhandled here.
        Select Case actionId.ToUpper()
            Case ResourceStrings.GetString(1690994030)
                ReadConfig()
            Case ResourceStrings.GetString(1690993990)
                SaveConfig()
            Case Else
                Return False
        End Select

        Return True
    End Function

#End Region

#Region "***** Search Capabilities *****"

    ''' <summary>
    ''' Search on the configuration is supported.
    ''' </summary>
    Public Function IsSearchSupported() As Boolean Implements IManagementApplet.IsSearchSupported
        Return True
    End Function

    Public Function StartSearch(search As String) As Boolean Implements IManagementApplet.StartSearch
        ' An empty search removes the filter and the highlighting; see InstallTextFilter.
        ApplyFilter(lvTemplateFields, search)
        Return True
    End Function
    ''' <summary>
    ''' Filter elements in a Listview using a semplified pattern on all sub-items of a listview
    ''' </summary>
    ''' <param name="lv">Listview to filter</param>
    ''' <param name="find">Filter pattern</param>
    Private Sub ApplyFilter(lv As ObjectListView, find As String)
        InstallTextFilter(lv, find, StringComparison.CurrentCultureIgnoreCase)
    End Sub


    Private Sub InstallTextFilter(ByVal lv As ObjectListView, ByVal pattern As String, ByVal compare As StringComparison)
        ' Create a filter that checks every cell (not just the primary column)
        ' and tell it to highlight matches in any of them
        Dim filter As TextMatchFilter = Nothing

        ' A null or empty pattern leaves filter as Nothing, which clears the model filter and the
        ' renderer, so every row shows without highlighting.
        If Not String.IsNullOrEmpty(pattern) Then
            filter = New TextMatchFilter(lv, pattern, compare)
        End If

        If filter Is Nothing Then
            lv.DefaultRenderer = Nothing
        Else
            lv.DefaultRenderer = New HighlightTextRenderer(filter)
            lv.DefaultRenderer = New HighlightTextRenderer() With {.Filter = filter, .UseGdiTextRendering = False}
        End If

        ' Install the filter and render rows with highlights
        Dim highlightRenderer = TryCast(lv.GetColumn(0).Renderer, HighlightTextRenderer)
        ' Column 0 may carry its own highlight renderer that does not follow the default one, so
        ' it receives the same filter, or Nothing.
        If highlightRenderer IsNot Nothing Then highlightRenderer.Filter = filter
        ' TextMatchFilter checks the text of every column, and setting ModelFilter hides rows with
        ' no match.
        lv.ModelFilter = filter
    End Sub

#End Region

#Region "***** Configuration Management *****"
    ''' <summary>
    ''' Build a list of available fields used into templates
    ''' </summary>
    ''' <returns>List of fields</returns>
    Private Function GetTemplateItems() As List(Of AggregateTemplateItem)
        Dim fieldsFile As String
        Dim fields As New FieldsInfo

        ' The first resource string is a path pattern with a placeholder for the UI culture name,
        ' such as it-IT; when that file is missing the fixed default file is used. Any load error
        ' is swallowed, and the loop below then runs over the FieldsInfo created above.
        Try
            'Look for the fields file of the current culture
            fieldsFile = String.Format(Path.Combine(Application.StartupPath, ResourceStrings.GetString(1690998977)), System.Globalization.CultureInfo.CurrentUICulture.Name)
            'else load default (English) configuration
            If Not File.Exists(fieldsFile) Then
                fieldsFile = Path.Combine(Application.StartupPath, ResourceStrings.GetString(1690998950))
            End If
            fields = Serializer.FromXMLFile(Of FieldsInfo)(fields, fieldsFile)
        Catch

        End Try

        Dim f As New List(Of AggregateTemplateItem)

        ' Each catalogue entry is keyed by its flow type; TargetColumn is the type's enum name,
        ' which PopulateFields uses as the column name.
        For Each field As FieldInfo In fields.Fields
            f.Add(New AggregateTemplateItem(field.Type) With {
                  .Description = field.Description,
                  .DisplayName = field.Name,
                  .TargetColumn = field.Type.ToString(),
                  .TargetColumnType = field.DataType})
        Next

        Return f
    End Function
    ''' <summary>
    ''' Load configuration
    ''' </summary>
    Private Sub ReadConfig()
        ' Nothing here catches errors: a missing file or bad XML throws to the caller, where Show
        ' reports it, and _storage keeps its previous value, which is Nothing after a first
        ' failure.
        Dim filename = Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder, ResourceStrings.GetString(1690998788))
        Dim config As New FlowCollectorConfig
        config = Serializer.FromXMLFile(Of FlowCollectorConfig)(config, filename)
        Dim pluginCfg As New StandaloneAggregatorConfiguration
        ' The storage settings sit as an XML string inside AggregatorSpecialOptions, so they are
        ' deserialized in a second step.
        pluginCfg = Serializer.FromXML(Of StandaloneAggregatorConfiguration)(pluginCfg, config.AggregatorSpecialOptions)
        _storage = pluginCfg.Storage

        ' The enum value is used directly as the combo index, so the combo's item order must match
        ' EnumStorageType; SaveConfig maps it back the same way.
        cbStorageType.SelectedIndex = CInt(_storage.Type)

        Select Case _storage.Type
            Case EnumStorageType.SqlDatabase
                ' Only the controls of the stored type are filled; the other panels keep whatever
                ' they held before.
                Dim sqlProps As New SqlConnectionStringBuilder(_storage.ConnectionString)

                txtSqlHostname.Text = sqlProps.DataSource
                txtSqlLogin.Text = sqlProps.UserID
                txtSqlPassword.Text = sqlProps.Password
                cbSqlTable.Text = _storage.TargetTableName
                txtSqlInitialCatalog.Text = sqlProps.InitialCatalog

            Case EnumStorageType.MySqlDatabase
                Dim mysqlProps As New MySqlConnectionStringBuilder(_storage.ConnectionString)

                txtMyHostname.Text = mysqlProps.Server
                txtMyLogin.Text = mysqlProps.UserID
                txtMyPassword.Text = mysqlProps.Password
                numMyPort.Value = mysqlProps.Port
                cbMyTable.Text = _storage.TargetTableName
                txtMyDatabase.Text = mysqlProps.Database
            Case EnumStorageType.Csv
                ' For CSV the connection string field holds the output file path.
                txtCsvPath.Text = _storage.ConnectionString
                txtCsvDelimiter.Text = _storage.ColumnDelimiter
        End Select
        txtCommandText.Text = _storage.CommandText
        ' The box is ticked only when the stored command equals the fixed text that PopulateFields
        ' writes when the box is checked for SQL Server, so that choice survives a save and
        ' reload.
        chkTruncateExistingTables.Checked = (_storage.CommandText = ResourceStrings.GetString(1690999022))

        templateFields = New List(Of TemplateType)()
        ' Each stored entry is a data type and a TemplateType name, laid out by SaveConfig; the
        ' part after the first comma is parsed as the name. An entry without a comma, or with an
        ' unknown name, throws, and Show reports it.
        For Each field As String In pluginCfg.Storage.Fields
            templateFields.Add(CType([Enum].Parse(GetType(TemplateType), field.Split(","c)(1)), TemplateType))
        Next

        'Carica lo stato selezionato
        cbTemplatePreset.SelectedIndex = CInt(_storage.PresetType)

        'Set Event to load ListView Checks at redraw
        lvTemplateFields.BooleanCheckStateGetter = New BooleanCheckStateGetterDelegate(Function(x As Object) As Boolean
                                                                                           Return templateFields.Contains(DirectCast(x, AggregateTemplateItem).FlowField)
                                                                                       End Function)
        'Set Event to generate Names of Virtual columns
        colVirtual.AspectGetter = New AspectGetterDelegate(AddressOf DisplayIpfixFieldName)
        'Set Event to Track checks in ListView
        lvTemplateFields.BooleanCheckStatePutter = New BooleanCheckStatePutterDelegate(Function(x As Object, newState As Boolean) As Boolean
                                                                                            'if a field is changed, remove the preset
                                                                                            cbTemplatePreset.SelectedIndex = 0

                                                                                            If newState Then
                                                                                                templateFields.Add(DirectCast(x, AggregateTemplateItem).FlowField)
                                                                                            Else
                                                                                                templateFields.Remove(DirectCast(x, AggregateTemplateItem).FlowField)
                                                                                            End If
                                                                                            PopulateFields()
                                                                                            Return newState
                                                                                        End Function)

        ' Loads the catalogue into the list; the rows are the shared _templateItems objects.
        lvTemplateFields.SetObjects(_templateItems)

        ' The control assignments above can raise change handlers that set _hasChanges, so the
        ' flag is cleared last to mark the freshly loaded form as unchanged.
        _hasChanges = False
    End Sub

    ''' <summary>
    ''' Save configuration
    ''' </summary>
    Private Sub SaveConfig()
        'Load Collector configuration
        Dim filename = Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder, ResourceStrings.GetString(1690998788))
        ' Starts from a default configuration; the FileNotFoundException case below keeps it, so
        ' saving when no file exists writes a new one.
        Dim config As New FlowCollectorConfig

        Try
            config = Serializer.FromXMLFile(Of FlowCollectorConfig)(config, filename)
        Catch ex As FileNotFoundException

        Catch ex As Exception
            ' A file that exists but cannot be read is not written over.
            MessageBox.Show(ex.ToString)
            Return
        End Try
        'Load xml configuration
        Dim pluginCfg As New StandaloneAggregatorConfiguration
        Try
            ' If the nested storage XML cannot be parsed, the save is abandoned and the file is
            ' left as it was.
            pluginCfg = Serializer.FromXML(Of StandaloneAggregatorConfiguration)(pluginCfg, config.AggregatorSpecialOptions)
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            Return
        End Try
        If _storage Is Nothing Then
            ' ReadConfig failed: the storage starts from the saved one, and unset choices take the first item.
            _storage = pluginCfg.Storage
            cbStorageType.SelectedIndex = Math.Max(0, cbStorageType.SelectedIndex)
            cbTemplatePreset.SelectedIndex = Math.Max(0, cbTemplatePreset.SelectedIndex)
        End If
        ' The combo indexes map straight onto the enums, as in ReadConfig.
        _storage.Type = CType(cbStorageType.SelectedIndex, EnumStorageType)
        _storage.PresetType = CType(cbTemplatePreset.SelectedIndex, EnumPresetType)

        Select Case _storage.Type
            Case EnumStorageType.SqlDatabase
                Dim sqlProps As New SqlConnectionStringBuilder

                ' Starting from the saved connection string keeps any keys the form does not edit;
                ' if the builder rejects the string, the error is ignored and the builder starts
                ' empty. The four form values then overwrite their keys.
                Try
                    sqlProps.ConnectionString = _storage.ConnectionString
                Catch
                End Try
                sqlProps.DataSource = txtSqlHostname.Text
                sqlProps.UserID = txtSqlLogin.Text
                sqlProps.Password = txtSqlPassword.Text
                sqlProps.InitialCatalog = txtSqlInitialCatalog.Text
                ' A login that is empty or only spaces turns integrated security on; any other
                ' login turns it off.
                sqlProps.IntegratedSecurity = (sqlProps.UserID.Trim = String.Empty)
                _storage.TargetTableName = cbSqlTable.Text
                _storage.ConnectionString = sqlProps.ConnectionString

            Case EnumStorageType.MySqlDatabase

                Dim myProps As New MySqlConnectionStringBuilder

                ' The same merge as for SQL Server: existing keys are kept, and the form's values
                ' overwrite their own keys.
                Try
                    myProps.ConnectionString = _storage.ConnectionString
                Catch
                End Try
                myProps.Server = txtMyHostname.Text
                ' Decimal.ToUInt32 truncates the numeric box value toward zero.
                myProps.Port = Decimal.ToUInt32(numMyPort.Value)
                myProps.UserID = txtMyLogin.Text
                myProps.Password = txtMyPassword.Text
                myProps.Database = txtMyDatabase.Text
                _storage.TargetTableName = cbMyTable.Text
                _storage.ConnectionString = myProps.ConnectionString
            Case EnumStorageType.Csv
                ' For CSV only the path and the delimiter change; the table name stays as stored.
                _storage.ConnectionString = txtCsvPath.Text
                _storage.ColumnDelimiter = txtCsvDelimiter.Text
        End Select
        _storage.CommandText = txtCommandText.Text

        ' Fields is rebuilt from templateFields in selection order. Each entry is the item's
        ' TargetColumnType, the separator string and the TemplateType name, and ReadConfig later
        ' reads the name back as the part after a comma.
        _storage.Fields = New List(Of String)
        'Salva lo stato e l'ordine degli elementi selezionati
        For Each fieldType As TemplateType In templateFields
            ' IndexOf finds the catalogue entry by comparing it with a new item built from the
            ' field type, the same lookup PopulateFields uses.
            _storage.Fields.Add(_templateItems(_templateItems.IndexOf(New AggregateTemplateItem(fieldType))).TargetColumnType & ResourceStrings.GetString(1690998714) & fieldType.ToString())
        Next

        pluginCfg.Storage = _storage

        ' The storage settings are serialized back into the nested XML string before the outer
        ' configuration is written.
        config.AggregatorSpecialOptions = Serializer.ToXML(Of StandaloneAggregatorConfiguration)(pluginCfg)
        'Save Collector configuration
        If Not Serializer.ToXMLFile(Of FlowCollectorConfig)(config, filename) Then
            MessageBox.Show(String.Format(UiStrings.GetResourceString08(), Application.ProductName))
            Return
        End If

        'Send signal(reload configuration) to the collector
        ServiceInstallerAPI.ServiceSendSignal(ResourceStrings.GetString(1690999029), 129)
        _hasChanges = False
    End Sub

    Private Sub SaveListViewSate()
        Dim state As New ListViewState()
        state.SaveOrder(lvTemplateFields)
    End Sub

    Private Sub RestoreListViewSate()
        ' A missing or unreadable saved state is ignored, and the current column layout stays.
        Try
            ListViewState.RestoreOrder(lvTemplateFields)
        Catch
        End Try
    End Sub
#End Region
#Region "***** GUI Management*****"

    ''' <summary>
    ''' btnTest is shown for every type, including CSV, where TestDbConnection returns False with no
    ''' message. Case Else also covers an index of -1.
    ''' </summary>
    Private Sub cbStorageType_SelectedIndexChanged(sender As Object, e As EventArgs)
        'Hide all panels
        pnMySql.Visible = False
        grpSqlServer.Visible = False
        pnCsv.Visible = False
        btnTest.Visible = True
        'Show panels for selected storage type
        Select Case cbStorageType.SelectedIndex
            Case EnumStorageType.MySqlDatabase
                pnMySql.Visible = True
            Case EnumStorageType.SqlDatabase
                grpSqlServer.Visible = True
            Case Else
                pnCsv.Visible = True
        End Select
        'Create exec command
        PopulateFields()
    End Sub

    Private Sub btnTest_Click(sender As Object, e As EventArgs)
        ' TestDbConnection leaves msg empty when the selected type is not a database, so in that
        ' case no message box appears.
        Dim msg As String = String.Empty
        'Shows Wait cursor
        Me.Cursor = Cursors.WaitCursor
        If Not TestDbConnection(msg) Then
            If msg <> String.Empty Then
                MessageBox.Show(String.Format(UiStrings.GetResourceString04(), msg), Application.ProductName)
            End If
        Else
            MessageBox.Show(UiStrings.GetResourceString12(), Application.ProductName)
        End If
        ' The cursor is restored on both paths, since TestDbConnection catches its own connection
        ' errors.
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub cbTemplatePreset_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim newList As List(Of TemplateType)
        ' The combo index is shifted down by one, so index 0, the custom state set by manual
        ' checks, gives -1 and leaves templateFields alone. Index 1 selects 11 fields; indexes 2
        ' and 3 select the same fields plus IN_PKTS and IN_BYTES, 13 in all; 4 selects the V5 set,
        ' 5 every member below 128 and 6 every TemplateType member.
        Select Case (cbTemplatePreset.SelectedIndex - 1)
            Case 0
                newList = New List(Of TemplateType)
                newList.Add(TemplateType.IPV4_SRC_ADDR)
                newList.Add(TemplateType.IPV4_DST_ADDR)
                newList.Add(TemplateType.L4_SRC_PORT)
                newList.Add(TemplateType.L4_DST_PORT)
                newList.Add(TemplateType.IPV4_NEXT_HOP)
                newList.Add(TemplateType.OUT_PKTS)
                newList.Add(TemplateType.OUT_BYTES)
                newList.Add(TemplateType.PROTOCOL)
                newList.Add(TemplateType.IP_TOS)
                newList.Add(TemplateType.RECORD_DATE)
                newList.Add(TemplateType.EXPORTER_IPV4_ADDRESS)
                templateFields = newList
            Case 1, 2
                newList = New List(Of TemplateType)
                newList.Add(TemplateType.IPV4_SRC_ADDR)
                newList.Add(TemplateType.IPV4_DST_ADDR)
                newList.Add(TemplateType.L4_SRC_PORT)
                newList.Add(TemplateType.L4_DST_PORT)
                newList.Add(TemplateType.IPV4_NEXT_HOP)
                newList.Add(TemplateType.OUT_PKTS)
                newList.Add(TemplateType.IN_PKTS)
                newList.Add(TemplateType.OUT_BYTES)
                newList.Add(TemplateType.IN_BYTES)
                newList.Add(TemplateType.PROTOCOL)
                newList.Add(TemplateType.IP_TOS)
                newList.Add(TemplateType.RECORD_DATE)
                newList.Add(TemplateType.EXPORTER_IPV4_ADDRESS)
                templateFields = newList
            Case 3
                templateFields = New List(Of TemplateType)
                templateFields.Add(TemplateType.RECORD_DATE)
                templateFields.Add(TemplateType.EXPORTER_IPV4_ADDRESS)
                templateFields.Add(TemplateType.EXPORTER_IPV6_ADDRESS)
                ' The cast keeps the numeric value, so each TemplateV5Fields value becomes the
                ' TemplateType with the same number; values already added are skipped.
                Dim values As Array = [Enum].GetValues(GetType(TemplateV5Fields))
                For Each value As Object In values
                    If Not templateFields.Contains(DirectCast(value, TemplateType)) Then
                        templateFields.Add(DirectCast(value, TemplateType))
                    End If
                Next
            Case 4
                templateFields = New List(Of TemplateType)
                templateFields.Add(TemplateType.RECORD_DATE)
                templateFields.Add(TemplateType.EXPORTER_IPV4_ADDRESS)
                templateFields.Add(TemplateType.EXPORTER_IPV6_ADDRESS)
                ' GetValues returns the members sorted by value, so the loop adds each member
                ' below 128 in order and stops at the first one at or above it.
                For Each fieldType As TemplateType In [Enum].GetValues(GetType(TemplateType))
                    If CInt(fieldType) >= 128 Then
                        Exit For
                    End If
                    templateFields.Add(fieldType)
                Next
            Case 5
                templateFields = New List(Of TemplateType)
                For Each fieldType As TemplateType In [Enum].GetValues(GetType(TemplateType))
                    templateFields.Add(fieldType)
                Next
            Case Else
                Return
        End Select
        ' BuildList redraws the rows, so the check getter and the virtual column re-read the new
        ' list.
        lvTemplateFields.BuildList()
        PopulateFields()
    End Sub

    Private Sub llEnableNMAll_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        ' Deselects every field and rebuilds the command from the now empty list; the preset combo
        ' is not touched.
        templateFields.Clear()
        lvTemplateFields.BuildList()
        PopulateFields()
    End Sub

    Private Sub btnSqlTableRefresh_Click(sender As Object, e As EventArgs)
        'Show wait cursor
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim errMsg As String = Nothing
        ' The connection is tested first, with the database included. Its error text is discarded
        ' here, and a general message is shown instead.
        If TestDbConnection(errMsg) Then
            Dim connectionString As String = GetSqlServerConnectionString(txtSqlInitialCatalog.Text)
            ' The form receives the live templateFields list and the catalogue; on OK only the
            ' table name is read back, and PopulateFields rebuilds the command from
            ' templateFields.
            Using templateForm As New AggregateTemplateForm(connectionString, EnumStorageType.SqlDatabase, templateFields, _templateItems)
                templateForm.SetTableName(cbSqlTable.Text)
                If templateForm.ShowDialog() = DialogResult.OK Then
                    cbSqlTable.Text = templateForm.GetTableName()
                    PopulateFields()
                End If
            End Using
        Else
            MessageBox.Show(UiStrings.GetResourceString07(), Application.ProductName)
        End If
    End Sub

    Private Sub btnMyTableRefresh_Click(sender As Object, e As EventArgs)
        'Show wait cursor
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim errMsg As String = Nothing
        ' Same flow as btnSqlTableRefresh_Click, using the MySQL database box and table combo.
        If TestDbConnection(errMsg) Then
            Dim connectionString As String = GetMySqlConnectionString(txtMyDatabase.Text)
            Using templateForm As New AggregateTemplateForm(connectionString, EnumStorageType.MySqlDatabase, templateFields, _templateItems)
                templateForm.SetTableName(cbMyTable.Text)
                If templateForm.ShowDialog() = DialogResult.OK Then
                    cbMyTable.Text = templateForm.GetTableName()
                    PopulateFields()
                End If
            End Using
        Else
            MessageBox.Show(UiStrings.GetResourceString07(), Application.ProductName)
        End If
    End Sub

    Private Sub btnSqlCreateTable_Click(sender As Object, e As EventArgs)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The name comes from the SQL Server catalog box; CreateDatabase connects without it.
        CreateDatabase(txtSqlInitialCatalog.Text, EnumStorageType.SqlDatabase)
    End Sub

    Private Sub btnMyCreateTable_Click(sender As Object, e As EventArgs)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        CreateDatabase(txtMyDatabase.Text, EnumStorageType.MySqlDatabase)
    End Sub

    ''' <summary>Create a database on the selected server</summary>
    ''' <param name="databaseName">Database to create</param>
    ''' <param name="storageType">Server type</param>
    Private Sub CreateDatabase(databaseName As String, storageType As EnumStorageType)
        Dim dbConn As DbConnection = Nothing
        Dim dbCommand As DbCommand = Nothing
        ' The name goes into the command text through String.Format instead of a parameter, so
        ' only non-empty names whose characters all pass IsSafeIdentifier get through. For
        ' example, Flows_1 is accepted, while flow-db or a name with a space gets the error
        ' message.
        If Not String.IsNullOrEmpty(databaseName) AndAlso IsSafeIdentifier(databaseName) Then
            Try
                Select Case storageType
                    Case EnumStorageType.SqlDatabase
                        ' The connection string is built with an empty database name, so the
                        ' connection opens on the server before the new database exists.
                        dbConn = New SqlConnection(GetSqlServerConnectionString(String.Empty))
                        dbCommand = New SqlCommand(String.Format(ResourceStrings.GetString(1690999175), databaseName), DirectCast(dbConn, SqlConnection))
                    Case EnumStorageType.MySqlDatabase
                        dbConn = New MySqlConnection(GetMySqlConnectionString(String.Empty))
                        dbCommand = New MySqlCommand(String.Format(ResourceStrings.GetString(1690999195), databaseName), DirectCast(dbConn, MySqlConnection))
                    Case Else
                        ' Other storage types throw, and the general handler below reports them
                        ' with the create-failed message.
                        Throw New Exception()
                End Select
                ' Using closes the connection even when ExecuteNonQuery throws.
                Using dbConn
                    dbConn.Open()
                    dbCommand.ExecuteNonQuery()
                End Using
                MessageBox.Show(String.Format(UiStrings.GetResourceString15(), databaseName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As DbException
                MessageBox.Show(String.Format(UiStrings.GetResourceString05(), ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                MessageBox.Show(String.Format(UiStrings.GetResourceString05(), ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            MessageBox.Show(UiStrings.GetResourceString17(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>Database names may only hold letters, digits, underscores and dollar signs</summary>
    Private Shared Function IsSafeIdentifier(name As String) As Boolean
        ' Char.IsLetterOrDigit accepts any Unicode letter or digit, not only ASCII, so a name like
        ' Données passes. All returns True for an empty string, so the caller checks for empty
        ' first.
        Return name.All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "$"c)
    End Function

    ''' <summary>
    ''' Try to connect to the database and check if it is reachable
    ''' </summary>
    ''' <param name="errMsg">the error message when the connection fails</param>
    ''' <returns>TRUE - correctly connected; FALSE connection failed (the error message in errMsg)</returns>
    ''' <remarks>The message box must be shown by the caller function</remarks>
    Private Function TestDbConnection(ByRef errMsg As String) As Boolean
        Dim connectionString As String = ""

        ' Each database branch needs both a host name and a database name before it tries to
        ' connect. A missing one sets errMsg to a resource message and returns False. CSV and any
        ' other index fall through to the final False with errMsg empty.
        errMsg = String.Empty
        'Test connection
        Select Case CType(cbStorageType.SelectedIndex, EnumStorageType)
            Case EnumStorageType.MySqlDatabase
                'MySql Connection
                If Not String.IsNullOrEmpty(txtMyHostname.Text) Then
                    If Not String.IsNullOrEmpty(txtMyDatabase.Text) Then
                        Try
                            connectionString = GetMySqlConnectionString(txtMyDatabase.Text)
                            ' Opening and disposing the connection is the whole test; no query is
                            ' run.
                            Using dbInstance As New MySqlConnection(connectionString)
                                dbInstance.Open()
                            End Using
                            Return True
                        Catch ex As Exception
                            errMsg = ex.Message
                            Return False
                        End Try
                    Else
                        errMsg = ResourceStrings.GetString(1690998963)
                    End If
                Else
                    errMsg = ResourceStrings.GetString(1690999110)
                End If
            Case EnumStorageType.SqlDatabase
                'MSSQL Connection
                If Not String.IsNullOrEmpty(txtSqlHostname.Text) Then
                    If Not String.IsNullOrEmpty(txtSqlInitialCatalog.Text) Then
                        Try
                            connectionString = GetSqlServerConnectionString(txtSqlInitialCatalog.Text)
                            Using dbInstance As New SqlConnection(connectionString)
                                dbInstance.Open()
                            End Using
                            Return True
                        Catch ex As SqlException
                            errMsg = ex.Message
                            Return False
                        Catch ex As Exception
                            errMsg = ex.Message
                            Return False
                        End Try
                    Else
                        errMsg = ResourceStrings.GetString(1690998963)
                    End If
                Else
                    errMsg = ResourceStrings.GetString(1690999110)
                End If
        End Select
        Return False
    End Function
    ''' <summary>Get MySql connectionstring</summary>
    ''' <param name="database">Database to connect</param>
    ''' <returns></returns>
    Private Function GetMySqlConnectionString(database As String) As String
        Dim mySqlProps As New MySqlConnectionStringBuilder

        mySqlProps.Server = txtMyHostname.Text
        mySqlProps.Port = Decimal.ToUInt32(numMyPort.Value)
        ' An empty name leaves Database unset, so CreateDatabase can connect to the server without
        ' choosing a database.
        If Not String.IsNullOrEmpty(database) Then
            mySqlProps.Database = database
        End If
        mySqlProps.UserID = txtMyLogin.Text
        mySqlProps.Password = txtMyPassword.Text

        Return mySqlProps.ConnectionString
    End Function
    ''' <summary>Get SqlServer connectionstring</summary>
    ''' <param name="database">Database to connect</param>
    ''' <returns></returns>
    Private Function GetSqlServerConnectionString(database As String) As String
        Dim sqlProps As New SqlConnectionStringBuilder

        sqlProps.DataSource = txtSqlHostname.Text
        sqlProps.InitialCatalog = database
        ' Credentials are used when either the login or the password has text, and integrated
        ' security only when both are empty. SaveConfig instead looks only at the trimmed login.
        If (Not String.IsNullOrEmpty(txtSqlLogin.Text)) OrElse (Not String.IsNullOrEmpty(txtSqlPassword.Text)) Then
            sqlProps.UserID = txtSqlLogin.Text
            sqlProps.Password = txtSqlPassword.Text
        Else
            'If username and password are empty, try "integrated connection"
            sqlProps.IntegratedSecurity = True
        End If

        Return sqlProps.ConnectionString
    End Function

    ''' <summary>Create SQL command Text</summary>
    Private Sub PopulateFields()
        Dim commandText As String = String.Empty
        Dim fieldSeparator As String = ResourceStrings.GetString(1690996609)

        ' The database types fill a command template from resources with the table name and two
        ' placeholder tokens, which are later replaced by the joined column names and joined value
        ' entries. For CSV the text starts as the value token alone, so the result is just the
        ' value entries joined by the CSV delimiter. With no type selected, the text stays empty.
        Select Case CType(cbStorageType.SelectedIndex, EnumStorageType)
            Case EnumStorageType.MySqlDatabase
                commandText = String.Format(ResourceStrings.GetString(1690999287), cbMyTable.Text, ResourceStrings.GetString(1690999260), ResourceStrings.GetString(1690999212))
            Case EnumStorageType.SqlDatabase
                ' With truncation checked, SQL Server gets a fixed command text and returns early,
                ' without building field lists or setting _hasChanges; ReadConfig recognizes this
                ' same text to tick the box.
                If chkTruncateExistingTables.Checked Then
                    txtCommandText.Text = ResourceStrings.GetString(1690999022)
                    Return
                End If
                commandText = String.Format(ResourceStrings.GetString(1690999287), cbSqlTable.Text, ResourceStrings.GetString(1690999260), ResourceStrings.GetString(1690999212))
            Case EnumStorageType.Csv
                commandText = ResourceStrings.GetString(1690999212)
                fieldSeparator = txtCsvDelimiter.Text
        End Select
        Dim fieldNamesList As New List(Of String)
        Dim fieldsList As New List(Of String)
        'Collect names and values of the selected fields
        For Each fieldId As TemplateType In templateFields
            Try
                Dim fieldIndex As Integer = _templateItems.IndexOf(New AggregateTemplateItem(fieldId))
                If fieldIndex >= 0 Then
                    Dim field As AggregateTemplateItem = _templateItems.Item(fieldIndex)
                    Dim sqlName As String = field.TargetColumn
                    ' The column name falls back to the enum name when TargetColumn is empty, but
                    ' the value entry below uses TargetColumn unchanged.
                    If String.IsNullOrEmpty(sqlName) Then
                        fieldNamesList.Add(field.FlowField.ToString)
                    Else
                        fieldNamesList.Add(sqlName)
                    End If
                    fieldsList.Add(ResourceStrings.GetString(1690999231) & sqlName)
                End If
            Catch

            End Try
        Next

        ' For example, with columns SrcAddr and DstAddr and separator S, the names token becomes
        ' SrcAddr S DstAddr joined, and the values token becomes P+SrcAddr S P+DstAddr, where P is
        ' the prefix added in the loop.
        commandText = commandText.Replace(ResourceStrings.GetString(1690999260), String.Join(fieldSeparator, fieldNamesList.ToArray))
        commandText = commandText.Replace(ResourceStrings.GetString(1690999212), String.Join(fieldSeparator, fieldsList.ToArray))

        'Insert compiled command in the textbox
        txtCommandText.Text = commandText
        ' Reaching this line marks the form as changed; the truncate branch above returns before
        ' it.
        _hasChanges = True
    End Sub

    ''' <summary>
    ''' Aspect getter for the virtual column: returns one of two UI strings, depending on whether
    ''' the row's field is in templateFields.
    ''' </summary>
    Private Function DisplayIpfixFieldName(x As Object) As Object
        If templateFields.Contains(DirectCast(x, AggregateTemplateItem).FlowField) Then
            Return UiStrings.GetResourceString21()
        End If
        Return UiStrings.GetResourceString20()
    End Function

    Private Sub cbTemplatePreset_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub lvTemplateFields_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub txtCommandText_TextChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' The table name is part of the command text, so editing it rebuilds the command; the MySQL
    ''' handler below does the same.
    ''' </summary>
    Private Sub cbSqlTable_TextChanged(sender As Object, e As EventArgs)
        PopulateFields()
    End Sub

    Private Sub cbMyTable_TextChanged(sender As Object, e As EventArgs)
        PopulateFields()
    End Sub

    ''' <summary>
    ''' The delimiter joins the CSV fields, so the command is rebuilt.
    ''' </summary>
    Private Sub txtCsvDelimiter_TextChanged(sender As Object, e As EventArgs)
        PopulateFields()
    End Sub

    ''' <summary>
    ''' Toggling truncation switches PopulateFields between the fixed text and the built command.
    ''' </summary>
    Private Sub chkTruncateExistingTables_CheckedChanged(sender As Object, e As EventArgs)
        PopulateFields()
    End Sub

    Private Sub btnCsvPathSelect_Click(sender As Object, e As EventArgs)
        ' A save dialog lets the user pick a file that does not exist yet.
        Using saveDialog As New SaveFileDialog
            If saveDialog.ShowDialog(Me) = DialogResult.OK Then
                txtCsvPath.Text = saveDialog.FileName
            End If
        End Using
    End Sub

    'Notify if the configuration have changes
    Private Sub txtSqlHostname_TextChanged(sender As Object, e As EventArgs)
        _hasChanges = True
    End Sub

    Private Sub txtSqlLogin_TextChanged(sender As Object, e As EventArgs)
        _hasChanges = True
    End Sub

    Private Sub txtSqlPassword_TextChanged(sender As Object, e As EventArgs)
        _hasChanges = True
    End Sub

    Private Sub txtSqlInitialCatalog_TextChanged(sender As Object, e As EventArgs)
        _hasChanges = True
    End Sub

    Private Sub txtMyPassword_TextChanged(sender As Object, e As EventArgs)
        _hasChanges = True
    End Sub

    Private Sub txtMyDatabase_TextChanged(sender As Object, e As EventArgs)
        _hasChanges = True
    End Sub

    Private Sub txtMyLogin_TextChanged(sender As Object, e As EventArgs)
        _hasChanges = True
    End Sub

    Private Sub txtMyHostname_TextChanged(sender As Object, e As EventArgs)
        _hasChanges = True
    End Sub

    ''' <summary>
    ''' The CSV path is not part of the command text, so only the flag is set.
    ''' </summary>
    Private Sub txtCsvPath_TextChanged(sender As Object, e As EventArgs)
        _hasChanges = True
    End Sub
#End Region

End Class
