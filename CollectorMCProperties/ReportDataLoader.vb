' Reads an XML configuration file into two tables, one of named data-source connection strings and
' one of named report queries. On request it runs a report's query against SQL Server and returns
' the rows as a DataTable. Load must run before GetQueryData, which opens each data source's
' connection at most once and caches each report's table. CloseConnections closes the opened
' connections and discards both tables, so Load has to run again before further queries.
Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Pairs a data source's connection string with the SqlConnection that GetQueryData opens for it.
''' Connection stays Nothing until the first query on that data source.
''' </summary>
Friend NotInheritable Class ConnectionEntry
    Public ConnectionString As String
    Public Connection As SqlConnection

    Public Sub New(ByVal connectionString As String)
        Me.ConnectionString = connectionString
    End Sub
End Class

Friend NotInheritable Class ReportDataLoader

    ''' <summary>
    ''' Path of the main file. Its directory is also where AddConnectionSetting looks for the
    ''' per-collector .config files.
    ''' </summary>
    Private configFileName As String
    Private connections As System.Collections.Generic.Dictionary(Of String, ConnectionEntry)
    ''' <summary>
    ''' Keyed by the report name attribute. Each definition also carries the DataTable cached by
    ''' GetQueryData.
    ''' </summary>
    Private reports As System.Collections.Generic.Dictionary(Of String, ReportQueryDefinition)

    Public Sub New(ByVal configFileName As String)
        Me.configFileName = configFileName
    End Sub

    ''' <summary>
    ''' Takes the connection string from a separate file named after configurationID in the main
    ''' file's directory, so "dir\reports.xml" with ID "c1" reads "dir\c1.config" and uses the text
    ''' of configuration/collectorsetting/dbconnection. A missing file or node throws and aborts
    ''' Load.
    ''' </summary>
    Private Sub AddConnectionSetting(ByVal Name As String, ByVal configurationID As String)
        Dim configFile As New System.Xml.XmlDocument
        Dim ConfigPath As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Me.configFileName), configurationID + ".config")
        configFile.Load(ConfigPath)
        Dim configuration As System.Xml.XmlNode = configFile.SelectSingleNode("configuration")
        Dim dbConnection As System.Xml.XmlNode = configuration.SelectSingleNode("collectorsetting/dbconnection")
        Dim connectionString As String = dbConnection.InnerText
        Me.connections.Add(Name, New ConnectionEntry(connectionString))
    End Sub

    Private Sub LoadConnectionSections(ByVal configFile As Xml.XmlDocument, ByVal xmlnsManager As System.Xml.XmlNamespaceManager)
        Me.connections = New System.Collections.Generic.Dictionary(Of String, ConnectionEntry)
        Dim dataSourceSection As Xml.XmlNode = configFile.SelectSingleNode("configuration/datasourceconnectionstrings", xmlnsManager)
        ' With no datasourceconnectionstrings section the table stays empty, and any report naming
        ' a data source then fails with KeyNotFoundException in GetQueryData.
        If dataSourceSection Is Nothing Then
            Return
        End If
        Dim list As Xml.XmlNodeList = dataSourceSection.SelectNodes("datasource", xmlnsManager)
        For Each nodeDataSource As Xml.XmlNode In list
            Dim vName As String = nodeDataSource.Attributes.GetNamedItem("name").InnerText
            Dim usersettings As Xml.XmlNode = nodeDataSource.SelectSingleNode("userstringsettings", xmlnsManager)
            ' A datasource without userstringsettings borrows the dbconnection of the collector
            ' configuration whose ID is the usecollectorconnectionstring text. Otherwise its own
            ' connectionstring text is used. A repeated name makes Add throw.
            If (usersettings Is Nothing) Then
                Dim settings As Xml.XmlNode = nodeDataSource.SelectSingleNode("usecollectorconnectionstring", xmlnsManager)
                Dim connectionID As String = settings.InnerText
                Me.AddConnectionSetting(vName, connectionID)
            Else
                Dim defaultConnection = usersettings.SelectSingleNode("connectionstring", xmlnsManager)
                Dim connectionString As String = defaultConnection.InnerText
                Me.connections.Add(vName, New ConnectionEntry(connectionString))
            End If
        Next
    End Sub

    Private Sub LoadReportSections(ByVal configFile As Xml.XmlDocument, ByVal xmlnsManager As System.Xml.XmlNamespaceManager)
        Me.reports = New System.Collections.Generic.Dictionary(Of String, ReportQueryDefinition)
        Dim repsection As Xml.XmlNode = configFile.SelectSingleNode("configuration/reports", xmlnsManager)
        If repsection Is Nothing Then
            Return
        End If
        Dim list As Xml.XmlNodeList = repsection.SelectNodes("report", xmlnsManager)
        ' Each report needs datasource/adohocquerysetting with datasourcename and selectcommand,
        ' or a NullReferenceException stops Load partway, keeping the reports already added.
        For Each nodeReport As Xml.XmlNode In list
            Dim vName As String = nodeReport.Attributes.GetNamedItem("name").InnerText
            Dim settings As Xml.XmlNode = nodeReport.SelectSingleNode("datasource", xmlnsManager)
            Dim querysetting As Xml.XmlNode = settings.SelectSingleNode("adohocquerysetting", xmlnsManager)
            Dim datasourcename As Xml.XmlNode = querysetting.SelectSingleNode("datasourcename", xmlnsManager)
            Dim datasource As String = datasourcename.InnerText
            Dim selectcommand As Xml.XmlNode = querysetting.SelectSingleNode("selectcommand", xmlnsManager)
            Dim sqlcmd As String = selectcommand.InnerText
            Dim parametercollection As Xml.XmlNode = querysetting.SelectSingleNode("parametercollection", xmlnsManager)
            ' Stays Nothing when there is no parametercollection, which GetQueryData treats as a
            ' query without parameters. An empty collection gives an empty list instead.
            Dim parameterlist As System.Collections.Generic.IList(Of QueryParameter) = Nothing
            If (parametercollection IsNot Nothing) Then
                parameterlist = New System.Collections.Generic.List(Of QueryParameter)
                Dim list1 As Xml.XmlNodeList = parametercollection.SelectNodes("parameter", xmlnsManager)
                For Each nodeParameter As Xml.XmlNode In list1
                    Dim name As String = nodeParameter.Attributes.GetNamedItem("name").InnerText
                    Dim sqlparametername As Xml.XmlNode = nodeParameter.SelectSingleNode("sqlparmetername", xmlnsManager)
                    Dim repparametername As String = sqlparametername.InnerText
                    Dim param As New QueryParameter(name, repparametername)
                    parameterlist.Add(param)
                Next
            End If
            Dim reporsetting As New ReportQueryDefinition(datasource, sqlcmd)
            reporsetting.ParametersSettings = parameterlist
            Me.reports.Add(vName, reporsetting)
        Next
    End Sub

    Public Sub Load()
        Dim configFile As New Xml.XmlDocument
        configFile.Load(Me.configFileName)
        Dim xmlroot As Xml.XmlElement = configFile.DocumentElement
        Dim xmlnsmanager As New Xml.XmlNamespaceManager(configFile.NameTable)
        xmlnsmanager.AddNamespace("ns", xmlroot.NamespaceURI)
        xmlnsmanager.AddNamespace("xs", "http://www.w3.org/2001/XMLSchema")
        ' Each call replaces both dictionaries, so report tables cached by an earlier GetQueryData
        ' are discarded and rebuilt on demand.
        Me.LoadConnectionSections(configFile, xmlnsmanager)
        Me.LoadReportSections(configFile, xmlnsmanager)
    End Sub

    ''' <summary>
    ''' Returns the cached table when the report already has one, without rerunning the query even
    ''' if reportParameters changed. Otherwise it builds a command on the data source's connection,
    ''' binds each configured parameter from the report's current values, and caches the result. An
    ''' unknown report key or data source name throws KeyNotFoundException.
    ''' </summary>
    Public Function GetQueryData(ByVal key As String, ByVal reportParameters As Microsoft.Reporting.WinForms.ReportParameterInfoCollection, ByVal defaultConnectionSetting As String) As System.Data.DataTable
        Dim reportSetting As ReportQueryDefinition = Me.reports.Item(key)
        If reportSetting.ReportData Is Nothing Then
            Dim cs As ConnectionEntry = Me.connections(reportSetting.DataSourceName)
            ' The connection is built from the data source's own string (defaultConnectionSetting when
            ' that is empty) and kept on the entry. Later reports on the same data source reuse it.
            If cs.Connection Is Nothing Then
                cs.Connection = New SqlConnection(If(String.IsNullOrEmpty(cs.ConnectionString), defaultConnectionSetting, cs.ConnectionString))
                cs.Connection.Open()
            End If
            Dim cmd As System.Data.SqlClient.SqlCommand = cs.Connection.CreateCommand
            cmd.CommandText = reportSetting.SqlCommand

            If (reportSetting.ParametersSettings IsNot Nothing) Then
                For Each parsetting As QueryParameter In reportSetting.ParametersSettings
                    Dim strName As String = parsetting.SqlParameterName
                    If Not strName.StartsWith(ResourceStrings.GetString(1691001676)) OrElse Not strName.EndsWith(".value") Then
                        Throw New Exception("the parameter name is invalid." + strName)
                    End If
                    ' name :remove prefix and suffix
                    Dim len = strName.Length - 12 - 6
                    Dim repname As String = strName.Substring(12, len)
                    ' Only the first value of the report parameter is used, and a Nothing value is
                    ' sent as DBNull.
                    Dim parval As String = reportParameters.Item(repname).Values.Item(0)
                    ' DateTime, Integer and Boolean values are converted from their string form,
                    ' with Integer widened to Int64, and other types are bound as the raw string.
                    ' CObj of an empty Nullable is Nothing, so If(..., DBNull.Value) sends SQL
                    ' NULL.
                    If (reportParameters.Item(repname).DataType = Microsoft.Reporting.WinForms.ParameterDataType.DateTime) Then
                        Dim sqlparam = If(parval IsNot Nothing, System.Convert.ToDateTime(parval), CType(Nothing, System.Nullable(Of DateTime)))
                        cmd.Parameters.AddWithValue(parsetting.ReportParameterName, If(CObj(sqlparam), DBNull.Value))
                    ElseIf (reportParameters.Item(repname).DataType = Microsoft.Reporting.WinForms.ParameterDataType.Integer) Then
                        Dim sqlparam = If(parval IsNot Nothing, System.Convert.ToInt64(parval), CType(Nothing, System.Nullable(Of Int64)))
                        cmd.Parameters.AddWithValue(parsetting.ReportParameterName, If(CObj(sqlparam), DBNull.Value))
                    ElseIf (reportParameters.Item(repname).DataType = Microsoft.Reporting.WinForms.ParameterDataType.Boolean) Then
                        Dim sqlparam = If(parval IsNot Nothing, System.Convert.ToBoolean(parval), CType(Nothing, System.Nullable(Of Boolean)))
                        cmd.Parameters.AddWithValue(parsetting.ReportParameterName, If(CObj(sqlparam), DBNull.Value))
                    Else
                        cmd.Parameters.AddWithValue(parsetting.ReportParameterName, If(CObj(parval), DBNull.Value))
                    End If
                Next
            End If
            ' The reader is disposed once DataTable.Load has read every row. The connection stays
            ' open for later reports.
            Using rd As System.Data.SqlClient.SqlDataReader = cmd.ExecuteReader
                Dim dt As New DataTable
                dt.Load(rd)
                reportSetting.ReportData = dt
            End Using
        End If
        Return reportSetting.ReportData
    End Function

    ''' <summary>
    ''' Closes only the connections GetQueryData opened, then drops both dictionaries, so
    ''' GetQueryData needs a fresh Load afterwards. Calling this before Load throws because
    ''' connections is still Nothing.
    ''' </summary>
    Public Sub CloseConnections()
        For Each entry As ConnectionEntry In Me.connections.Values
            If entry.Connection Is Nothing Then
                Continue For
            End If
            entry.Connection.Close()
        Next
        Me.connections = Nothing
        Me.reports = Nothing
    End Sub

End Class
