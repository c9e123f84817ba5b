' Stands in for Microsoft.Reporting.WinForms (the ReportViewer control and its local report), a report
' renderer that is not served. Plain stand-in with only the members the console calls: it holds the
' report path, reads the report's declared parameters and data sets from the .rdlc XML, keeps parameter
' values and data sources, and shows the data sources' tables when refreshed. It renders no layout.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Text

Public Enum ProcessingMode
    Local
    Remote
End Enum

Public Enum ParameterDataType
    [Boolean]
    DateTime
    [Integer]
    Float
    [String]
End Enum

''' <summary>The viewer: a line with the report and its parameter values, and one tab per data source.</summary>
Public Class ReportViewer
    Inherits UserControl

    Private ReadOnly _header As New Label With {.Dock = DockStyle.Top, .AutoSize = True}
    Private ReadOnly _tabs As New TabControl With {.Dock = DockStyle.Fill}
    Private _localReport As New LocalReport

    Public Property Messages As IReportViewerMessages
    Public Property ProcessingMode As ProcessingMode = ProcessingMode.Local

    Public Sub New()
        Controls.Add(_tabs)
        Controls.Add(_header)
    End Sub

    Public ReadOnly Property LocalReport As LocalReport
        Get
            Return _localReport
        End Get
    End Property

    ''' <summary>Drops the report, its parameters and data sources.</summary>
    Public Sub Reset()
        _localReport = New LocalReport
        _header.Text = String.Empty
        _tabs.TabPages.Clear()
    End Sub

    Public Sub RefreshReport()
        _header.Text = _localReport.Describe(False)
        _tabs.TabPages.Clear()
        For Each source As ReportDataSource In _localReport.DataSources
            Dim page As New TabPage(source.Name)
            page.Controls.Add(New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .DataSource = source.Value})
            _tabs.TabPages.Add(page)
        Next
    End Sub

End Class

Public Class LocalReport

    Private _reportPath As String
    Private m_reportParameterInfoCollection As ReportParameterInfoCollection

    Public Property EnableExternalImages As Boolean
    Public Property EnableHyperlinks As Boolean
    Public ReadOnly Property DataSources As New ReportDataSourceCollection

    Public Event SubreportProcessing As EventHandler(Of SubreportProcessingEventArgs)

    Public Property ReportPath As String
        Get
            Return _reportPath
        End Get
        Set(value As String)
            _reportPath = value
            m_reportParameterInfoCollection = Nothing
        End Set
    End Property

    Private Function Definition() As IEnumerable(Of XElement)
        Return XDocument.Load(_reportPath).Descendants()
    End Function

    ''' <summary>The parameters the report declares, with their default or set values.</summary>
    Public Function GetParameters() As ReportParameterInfoCollection
        If m_reportParameterInfoCollection Is Nothing Then
            Dim items As New List(Of ReportParameterInfo)
            For Each node As XElement In Definition().Where(Function(x) x.Name.LocalName = "ReportParameter")
                Dim child = Function(name As String) node.Elements().FirstOrDefault(Function(x) x.Name.LocalName = name)
                Dim info As New ReportParameterInfo(CStr(node.Attribute("Name")), If(CStr(child("Prompt")), String.Empty),
                    CType([Enum].Parse(GetType(ParameterDataType), If(CStr(child("DataType")), "String")), ParameterDataType))
                If child("DefaultValue") IsNot Nothing Then
                    For Each value As XElement In child("DefaultValue").Descendants().Where(Function(x) x.Name.LocalName = "Value")
                        info.Values.Add(value.Value)
                    Next
                End If
                items.Add(info)
            Next
            m_reportParameterInfoCollection = New ReportParameterInfoCollection(items)
        End If
        Return m_reportParameterInfoCollection
    End Function

    Public Sub SetParameters(parameters As IEnumerable(Of ReportParameter))
        Dim infos = GetParameters()
        For Each parameter As ReportParameter In parameters
            Dim info = infos(parameter.Name)
            If info Is Nothing Then Throw New ArgumentException(parameter.Name)
            info.Values.Clear()
            For Each value As String In parameter.Values
                info.Values.Add(value)
            Next
        Next
    End Sub

    ''' <summary>The names of the data sets the report declares.</summary>
    Public Function GetDataSourceNames() As IList(Of String)
        Return Definition().Where(Function(x) x.Name.LocalName = "DataSet").Select(Function(x) CStr(x.Attribute("Name"))).ToList()
    End Function

    Public Function ListRenderingExtensions() As String()
        Return New String() {"Text"}
    End Function

    ''' <summary>Renders no layout: any format gives the report's parameters and tables as plain text.</summary>
    Public Function Render(format As String, deviceInfo As String, ByRef mimeType As String, ByRef encoding As String, ByRef fileNameExtension As String, ByRef streams As String(), ByRef warnings As Warning()) As Byte()
        mimeType = "text/plain"
        encoding = "utf-8"
        fileNameExtension = "txt"
        streams = New String() {}
        warnings = New Warning() {}
        Return System.Text.Encoding.UTF8.GetBytes(Describe(True))
    End Function

    Friend Function Describe(withTables As Boolean) As String
        Dim text As New StringBuilder(_reportPath)
        For Each info As ReportParameterInfo In GetParameters()
            text.AppendLine().Append(info.Prompt).Append(" (").Append(info.Name).Append("): ").Append(String.Join(", ", info.Values))
        Next
        For Each source As ReportDataSource In DataSources.Where(Function(x) withTables)
            Dim table = TryCast(source.Value, DataTable)
            text.AppendLine().AppendLine().Append(source.Name)
            If table Is Nothing Then Continue For
            text.AppendLine().Append(String.Join(vbTab, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each row As DataRow In table.Rows
                text.AppendLine().Append(String.Join(vbTab, row.ItemArray))
            Next
        Next
        Return text.ToString()
    End Function

End Class

Public Class ReportParameter
    Public Property Name As String
    Public ReadOnly Property Values As New StringCollection

    Public Sub New()
    End Sub

    Public Sub New(name As String)
        Me.Name = name
    End Sub
End Class

Public NotInheritable Class ReportParameterInfo
    Private m_minCount As Boolean
    Private m_maxCount As Boolean

    Public ReadOnly Property Name As String
    Public ReadOnly Property Prompt As String
    Public ReadOnly Property DataType As ParameterDataType
    Public ReadOnly Property Values As IList(Of String) = New List(Of String)

    Friend Sub New(name As String, prompt As String, dataType As ParameterDataType)
        Me.Name = name
        Me.Prompt = prompt
        Me.DataType = dataType
    End Sub
End Class

Public NotInheritable Class ReportParameterInfoCollection
    Inherits ReadOnlyCollection(Of ReportParameterInfo)

    Friend Sub New(items As IList(Of ReportParameterInfo))
        MyBase.New(items)
    End Sub

    Default Public Overloads ReadOnly Property Item(name As String) As ReportParameterInfo
        Get
            Return Me.FirstOrDefault(Function(x) x.Name = name)
        End Get
    End Property

    Friend Function GetItems() As IList
        Return CType(Items, IList)
    End Function
End Class

Public NotInheritable Class ReportDataSource
    Public ReadOnly Property Name As String
    Public ReadOnly Property Value As Object

    Public Sub New(name As String, dataSourceValue As DataTable)
        Me.Name = name
        Me.Value = dataSourceValue
    End Sub
End Class

Public NotInheritable Class ReportDataSourceCollection
    Inherits Collection(Of ReportDataSource)
End Class

Public NotInheritable Class Warning
End Class

Public NotInheritable Class SubreportProcessingEventArgs
    Inherits EventArgs
    Public ReadOnly Property ReportPath As String
    Public ReadOnly Property DataSourceNames As IList(Of String)
    Public ReadOnly Property Parameters As ReportParameterInfoCollection
    Public ReadOnly Property DataSources As New ReportDataSourceCollection
End Class

Public NotInheritable Class DrillthroughEventArgs
    Inherits EventArgs
    Public ReadOnly Property ReportPath As String
    Public ReadOnly Property Report As LocalReport
End Class

''' <summary>The viewer's own texts.</summary>
Public Interface IReportViewerMessages
    ReadOnly Property BackButtonToolTip As String
    ReadOnly Property BackMenuItemText As String
    ReadOnly Property ChangeCredentialsText As String
    ReadOnly Property CurrentPageTextBoxToolTip As String
    ReadOnly Property DocumentMapButtonToolTip As String
    ReadOnly Property DocumentMapMenuItemText As String
    ReadOnly Property ExportButtonToolTip As String
    ReadOnly Property ExportMenuItemText As String
    ReadOnly Property FalseValueText As String
    ReadOnly Property FindButtonText As String
    ReadOnly Property FindButtonToolTip As String
    ReadOnly Property FindNextButtonText As String
    ReadOnly Property FindNextButtonToolTip As String
    ReadOnly Property FirstPageButtonToolTip As String
    ReadOnly Property LastPageButtonToolTip As String
    ReadOnly Property NextPageButtonToolTip As String
    ReadOnly Property NoMoreMatches As String
    ReadOnly Property NullCheckBoxText As String
    ReadOnly Property NullCheckBoxToolTip As String
    ReadOnly Property NullValueText As String
    ReadOnly Property PageOf As String
    ReadOnly Property PageSetupButtonToolTip As String
    ReadOnly Property PageSetupMenuItemText As String
    ReadOnly Property ParameterAreaButtonToolTip As String
    ReadOnly Property PasswordPrompt As String
    ReadOnly Property PreviousPageButtonToolTip As String
    ReadOnly Property PrintButtonToolTip As String
    ReadOnly Property PrintLayoutButtonToolTip As String
    ReadOnly Property PrintLayoutMenuItemText As String
    ReadOnly Property PrintMenuItemText As String
    ReadOnly Property ProgressText As String
    ReadOnly Property RefreshButtonToolTip As String
    ReadOnly Property RefreshMenuItemText As String
    ReadOnly Property SearchTextBoxToolTip As String
    ReadOnly Property SelectAValue As String
    ReadOnly Property SelectAll As String
    ReadOnly Property StopButtonToolTip As String
    ReadOnly Property StopMenuItemText As String
    ReadOnly Property TextNotFound As String
    ReadOnly Property TotalPagesToolTip As String
    ReadOnly Property TrueValueText As String
    ReadOnly Property UserNamePrompt As String
    ReadOnly Property ViewReportButtonText As String
    ReadOnly Property ViewReportButtonToolTip As String
    ReadOnly Property ZoomControlToolTip As String
    ReadOnly Property ZoomMenuItemText As String
    ReadOnly Property ZoomToPageWidth As String
    ReadOnly Property ZoomToWholePage As String
End Interface
