' Hosts a local report viewer as a management applet. Init takes the connection string from a host
' option and fills a combo with report files from a common documents subfolder, between an empty
' first entry and a last entry that opens a file picker. Show then replaces that connection string
' with the one in the collector configuration file. Opening a report prompts for parameters,
' prefilled from the previously opened report, and fills each dataset through a ReportDataLoader
' driven by a config file beside the report definition. Subreports are resolved next to their
' parent report and filled the same way.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Reporting.WinForms
Imports FlowCollector.Applets
Imports IPCollector
Imports QuataRo.Dialogs.vDialog

Public NotInheritable Class ReportViewerApplet
    Inherits UserControl
    Implements IManagementApplet

#Region " Admin Applet "

    Private Function CanHide() As Boolean Implements IManagementApplet.CanHide

        Return True

    End Function

    ''' <summary>
    ''' Only one fixed path is handled by this applet.
    ''' </summary>
    Private Function CanProcess(ByVal path As String) As Boolean Implements IManagementApplet.CanProcess
        Return (path = ResourceStrings.GetString(1691002801))
    End Function

    Private Function Hide() As Boolean Implements IManagementApplet.Hide
        Return True
    End Function

    ''' <summary>
    ''' Kept after Init; its options supply the first connection string.
    ''' </summary>
    Dim fhost As IManagementHost
    ''' <summary>
    ''' Connection string handed to every dataset query. Init sets it from the host option, and Show
    ''' overwrites it only if the configuration loads completely.
    ''' </summary>
    Private fConnectionString As String
    Private fStorage As FlowCollector.Aggregator.Standalone.StorageProperties
    ''' <summary>
    ''' Parameters of the last opened report, captured after its parameter dialog, so the next
    ''' report can prefill parameters with the same name.
    ''' </summary>
    Private fparameters As ReportParameterInfoCollection

    ''' <summary>
    ''' Any exception ends initialization silently, leaving the list as far as it was built.
    ''' </summary>
    Private Sub Init(ByVal host As IManagementHost) Implements IManagementApplet.Init
        Dim files() As String
        Try
            Me.fhost = host
            Me.fConnectionString = Convert.ToString(fhost.GetOption(ResourceStrings.GetString(1690998871)))
            Me.fReportViewer.Messages = New ReportViewerMessages

            ' Label1 stays visible until a report opens without error in fTbAbrirClip_Click.
            Me.Label1.Visible = True
            Me.Label1.BringToFront()
            Me.fClipList.Items.Clear()
            ' The empty entry sits at index 0, the index that keeps the open button disabled.
            Me.fClipList.Items.Add(String.Empty)
            'Crea la lista con los archivos en el directorio de documentos comunes
            Try
                ' A missing folder makes GetFiles throw; the empty Catch then leaves only the
                ' blank entry and the open-another entry.
                files = Directory.GetFiles(Path.Combine(GetCommonDocumentsFolder(), ResourceStrings.GetString(1691002755)), ResourceStrings.GetString(1691000935))

                Me.fClipList.Items.AddRange(files)

            Catch
            End Try

            ' Crea la entrada para abrir otro archivo
            Me.fClipList.Items.Add(UiStrings.GetResourceString03())
            ' This raises SelectedIndexChanged. With no files found the list has two entries, so
            ' index 0 is not the last entry and no file dialog opens at startup.
            Me.fClipList.SelectedIndex = 0
        Catch
        End Try
    End Sub

    Private Function ItemClick(ByVal path As String) As Boolean Implements IManagementApplet.ItemClick
        Return False
    End Function

    Private Function GetCommonDocumentsFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
    End Function

    Private Function PopupMenu(ByVal path As String) As Boolean Implements IManagementApplet.PopupMenu
        Return False
    End Function

    ''' <summary>
    ''' Reads the collector configuration from the common folder. The aggregator options are stored
    ''' inside it as an XML string, so they are deserialized a second time. On any error a message
    ''' is shown, fConnectionString keeps its previous value and True is still returned.
    ''' </summary>
    Private Function Show(ByVal path As String) As Boolean Implements IManagementApplet.Show
        Dim commonFolder As String
        Dim configFile As String
        Try

            commonFolder = CollectorCommonPath.GetQuataRoCommonFolder()

            ' Configuration file name inside the common folder.
            configFile = System.IO.Path.Combine(commonFolder, ResourceStrings.GetString(1690998788))

            Dim configuration As New FlowCollectorConfig()
            configuration = SerializeExtensions.Serializer.FromXMLFile(Of FlowCollectorConfig)(configuration, configFile)

            Dim ASOptions As New FlowCollector.Aggregator.Standalone.StandaloneAggregatorConfiguration()
            ASOptions = SerializeExtensions.Serializer.FromXML(Of FlowCollector.Aggregator.Standalone.StandaloneAggregatorConfiguration)(ASOptions, configuration.AggregatorSpecialOptions)
            Me.fStorage = ASOptions.Storage

            ' Every later FillDataSources call queries with this value.
            Me.fConnectionString = Me.fStorage.ConnectionString

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try

        Return True
    End Function

    Private Function ToolbarPressed(ByVal path As String) As Boolean Implements IManagementApplet.ToolbarPressed
        ' The path is upper-cased before matching; both recognized commands are reported as
        ' handled without further action.
        Select Case path.ToUpper
            Case ResourceStrings.GetString(1690994030), ResourceStrings.GetString(1690993990)
                Return True
            Case Else
                Return False
        End Select

    End Function
#End Region

#Region " Search "

    Public Function IsSearchSupported() As Boolean Implements IManagementApplet.IsSearchSupported
        Return True
    End Function

    Public Function StartSearch(ByVal searchValue As String) As Boolean Implements IManagementApplet.StartSearch
        Return True
    End Function

#End Region

#Region " Abrir el Reporte "

    ''' <summary>
    ''' Loads a report definition in local mode, settles its parameters, then fills datasets and
    ''' renders. The order matters: FillDataSources passes the report's current parameters to each
    ''' query, so the dialog must run before the datasets are loaded.
    ''' </summary>
    Private Sub DisplayReport(ByVal clip As String)
        Me.fReportViewer.Reset()
        Me.fReportViewer.ProcessingMode = Microsoft.Reporting.WinForms.ProcessingMode.Local
        Me.fReportViewer.LocalReport.EnableExternalImages = True
        Me.fReportViewer.LocalReport.EnableHyperlinks = True
        Me.fReportViewer.LocalReport.ReportPath = clip
        AddHandler Me.fReportViewer.LocalReport.SubreportProcessing, AddressOf SubreportProcessing

        ' Declared parameters and their defaults, readable once ReportPath is set.
        Dim parameters = Me.fReportViewer.LocalReport.GetParameters()

        Dim params As New List(Of ReportParameter)

        ' Se reutilizan los valores de los parámetros del reporte abierto anteriormente
        If Not Me.fparameters Is Nothing Then
            Dim parameter As ReportParameter

            ' Example: the previous report had Region = North; this one declares Region defaulting
            ' to South and Top defaulting to 10, so Region is rebuilt as North and Top keeps 10.
            ' If a name occurs twice in the previous set, the last match wins. An error here stops
            ' the copying, and params keeps only the parameters built so far.
            Try
                ' Se crean los nuevos parameters para el report
                For Each parameterInfo As ReportParameterInfo In parameters
                    ' Se crea un nuevo parámetro con los valores del reporte
                    parameter = New ReportParameter(parameterInfo.Name)
                    For Each value As String In parameterInfo.Values
                        parameter.Values.Add(value)
                    Next

                    ' Se recorre la colección de parámetros anteriores y se asigna el valor de la selección
                    For Each param As ReportParameterInfo In Me.fparameters
                        If parameterInfo.Name = param.Name Then
                            parameter.Values.Clear()
                            For Each value As String In param.Values
                                parameter.Values.Add(value)
                            Next
                        End If
                    Next

                    params.Add(parameter)
                Next
            Catch
            End Try
        End If

        ' The dialog opens whenever the report declares parameters, even when there was no
        ' previous report and params is empty.
        If parameters.Count > 0 Then

            Using dlg As New ReportParametersForm
                dlg.SetParameterValues(params)
                dlg.SetReportViewer(fReportViewer)
                dlg.ShowDialog()
            End Using
        End If

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Read after the dialog has run, so the stored values are the ones the next report will be
        ' seeded with.
        Me.fparameters = Me.fReportViewer.LocalReport.GetParameters()

        ' Datasets must be in place before RefreshReport renders the report.
        LoadAccesoryDatasources(Me.fReportViewer.LocalReport)

        Me.fReportViewer.RefreshReport()

    End Sub

    ''' <summary>
    ''' Raised for each subreport the local report processes. The subreport definition is looked up
    ''' in the parent report's folder, with a fixed extension appended to its name, and its datasets
    ''' are filled into e.DataSources using the parameters that subreport received.
    ''' </summary>
    Private Sub SubreportProcessing(ByVal sender As Object, ByVal e As SubreportProcessingEventArgs)
        ' Evento que crea el datasource de los reportes
        Dim localReport As LocalReport = DirectCast(sender, LocalReport)
        Dim parentReportName As String = localReport.ReportPath
        ' Resuelve la ruta a reporte.
        Dim reportPath As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(parentReportName), e.ReportPath & ResourceStrings.GetString(1691000939))

        FillDataSources(reportPath, e.DataSourceNames, e.Parameters, e.DataSources)

    End Sub

    Private Sub fAbrirOtroClip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fAbrirOtroClip.Click
        ' Exporta el reporte actual a un archivo
        If String.IsNullOrEmpty(Me.fReportViewer.LocalReport.ReportPath) Then Return
        ' The same string is the parameter prompt searched for and the render format used below.
        SelectFirstReportCombo(Me.fReportViewer, ResourceStrings.GetString(1691001076))
        Me.fReportViewer.LocalReport.ListRenderingExtensions()
        Dim mimeType As String
        Dim encoding As String
        Dim fileNameExtension As String
        Dim streams() As String
        Dim warnings() As Warning
        ' Render returns the whole output in memory; the out arguments receive the mime type,
        ' encoding, extension, stream ids and warnings, none of which are used afterwards.
        Dim bytes() As Byte = Me.fReportViewer.LocalReport.Render(ResourceStrings.GetString(1691001076), Nothing, mimeType, encoding, fileNameExtension, streams, warnings)
        ' FileMode.Create overwrites any existing file at this fixed path, so each export replaces
        ' the previous one.
        Dim fs As New FileStream(ResourceStrings.GetString(1691001030), FileMode.Create)
        fs.Write(bytes, 0, bytes.Length)
        fs.Close()
    End Sub

    Private Sub fClipList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles fClipList.SelectedIndexChanged
        ' Index 0 is the empty entry, so the button is enabled for a file path or the picker
        ' entry.
        Me.fTbAbrirClip.Enabled = Me.fClipList.SelectedIndex > 0
        ' La última entrada abre el diálogo para elegir otro archivo
        If Me.fClipList.SelectedIndex = Me.fClipList.Items.Count - 1 Then
            Dim dlg As OpenFileDialog = New OpenFileDialog With {.Filter = UiStrings.GetResourceString24()}
            If dlg.ShowDialog() = DialogResult.OK Then
                ' Inserting at the picker's index pushes the picker down. Example: blank, a, b,
                ' picker (count 4); choosing index 3 and confirming gives blank, a, b, c, picker.
                ' Selecting c re-raises this handler at index 3, which is no longer the last index
                ' (4), so the button stays enabled and no dialog reopens.
                Me.fClipList.Items.Insert(Me.fClipList.SelectedIndex, dlg.FileName)
                Me.fClipList.SelectedItem = dlg.FileName
                Return
            End If
            ' Cancelling returns to the blank entry, which re-raises this handler and disables the
            ' button.
            Me.fClipList.SelectedIndex = 0
        End If
    End Sub

    Private Sub fTbAbrirClip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fTbAbrirClip.Click
        ' Label1 is hidden only when DisplayReport succeeds. An exception from loading, the
        ' parameter dialog, data loading or refreshing is shown in an expandable error dialog that
        ' carries the full exception text.
        Try
            Me.DisplayReport(Me.fClipList.Text)
            Me.Label1.Visible = False
        Catch ex As Exception
            Dim dlg As VDialog = New VDialog With {
                .Content = String.Format(UiStrings.GetResourceString01(), ex.Message, ex.Source),
                .WindowTitle = Application.ProductName,
                .ExpandedInformation = ex.ToString(),
                .ExpandFooterArea = True,
                .ExpandedControlText = UiStrings.GetResourceString19(),
                .CollapsedControlText = UiStrings.GetResourceString30(),
                .MainIcon = VDialogIcon.Error}
            dlg.Buttons = New VDialogButton() {New VDialogButton(VDialogResult.Close)}
            dlg.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the drillthrough target in the folder of the report currently shown, trying one
    ''' extension first and falling back to the other. The target gets the same subreport handler,
    ''' and its datasets are filled with its own parameters.
    ''' </summary>
    Private Sub UserControlDrillthroughEventHandler(ByVal sender As Object, ByVal e As DrillthroughEventArgs)
        Dim parentReportName As String = Me.fReportViewer.LocalReport.ReportPath
        Dim reportPath As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(parentReportName), e.ReportPath & ResourceStrings.GetString(1691000959))
        If Not System.IO.File.Exists(reportPath) Then
            reportPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(parentReportName), e.ReportPath & ResourceStrings.GetString(1691000939))
        End If
        Dim lr As LocalReport = DirectCast(e.Report, LocalReport)
        AddHandler lr.SubreportProcessing, AddressOf Me.SubreportProcessing
        lr.ReportPath = reportPath
        Me.LoadAccesoryDatasources(lr)

    End Sub

#End Region

#Region " Manejo de DataSources "

    ''' <summary>
    ''' Fills a report's own datasets, using the parameter values it currently holds.
    ''' </summary>
    Private Sub LoadAccesoryDatasources(ByVal localReport As LocalReport)
        Me.FillDataSources(localReport.ReportPath, localReport.GetDataSourceNames(), localReport.GetParameters(), localReport.DataSources)
    End Sub

    ''' <summary>
    ''' Queries come from a .config file named after the report definition; for example, Sales.rdlc
    ''' reads Sales.config. Datasets are added in the order their names arrive. A Nothing table ends
    ''' the method and leaves later datasets unfilled. Finally closes the connections on that early
    ''' exit too, and when Load or a query throws, in which case the exception still reaches the
    ''' caller.
    ''' </summary>
    Private Sub FillDataSources(ByVal reportDefinitionFileName As String, ByVal dataSources As IList(Of String), ByVal reportParameters As ReportParameterInfoCollection, ByVal datasetsArray As ReportDataSourceCollection)
        Dim da As ReportDataLoader = New ReportDataLoader(Path.ChangeExtension(reportDefinitionFileName, ".config"))
        Dim dataSourceName As String

        Try
            da.Load()

            ' Itera el arreglo de los dataSets definidos.
            For Each dataSourceName In dataSources
                ' Leer los datos del dataSet dado
                Dim dataTable As DataTable = da.GetQueryData(dataSourceName, reportParameters, Me.fConnectionString)
                If dataTable Is Nothing Then
                    Exit Sub
                End If

                ' Add the dataTable to the report.
                datasetsArray.Add(New ReportDataSource(dataSourceName, dataTable))

            Next
        Finally
            da.CloseConnections()
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Works through private Report Viewer fields found by name. A report without parameters is
    ''' left as it is. Prompts are matched case-insensitively, and only the first match is changed.
    ''' </summary>
    Private Shared Sub SelectFirstReportCombo(ByVal viewer As ReportViewer, ByVal reportComboLabel As String)
        ' The field holds the report's parameter collection; its GetItems method yields the items
        ' as an IList.
        Dim paramInfo As System.Reflection.FieldInfo = viewer.LocalReport.GetType().GetField("m_reportParameterInfoCollection", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        Dim getItemsMethod As MethodInfo = paramInfo.FieldType.GetMethod("GetItems", BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or BindingFlags.NonPublic)
        Dim paramInfoValue As Object = paramInfo.GetValue(viewer.LocalReport)
        Dim reportParameters As IList = TryCast(getItemsMethod.Invoke(paramInfoValue, Nothing), IList)
        If reportParameters.Count = 0 Then Return
        ' Prompt is looked up on the first item's type and reused for every item, so all items are
        ' expected to share that type.
        Dim reportParamPrompt As PropertyInfo = reportParameters(0).GetType().GetProperty("Prompt", BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or BindingFlags.NonPublic)

        For Each reportParam As Object In reportParameters
            If String.Compare(reportParamPrompt.GetValue(reportParam, Nothing).ToString(), reportComboLabel, True) = 0 Then
                ' No existe en la API pública; se modifican los campos internos
                Dim minCount As FieldInfo = reportParam.GetType().GetField("m_minCount", BindingFlags.Instance Or BindingFlags.NonPublic)
                Dim maxCount As FieldInfo = reportParam.GetType().GetField("m_maxCount", BindingFlags.Instance Or BindingFlags.NonPublic)
                minCount.SetValue(reportParam, True)
                maxCount.SetValue(reportParam, True)
                Exit For
            End If
        Next
    End Sub

    Private Sub fClipList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fClipList.Click

    End Sub

    Private Sub ReportViewerApplet_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The width follows the control minus 200 pixels but never drops below 400. For example, a
        ' control 500 wide gives 400, and one 900 wide gives 700.
        Me.fClipList.Size = New Size(Math.Max(400, Me.Width - 200), Me.fClipList.Height)
    End Sub

End Class
