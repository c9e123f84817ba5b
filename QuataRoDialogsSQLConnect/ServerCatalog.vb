Imports System.Data.Sql
Imports System.Data.SqlClient

''' <summary>
''' SQL Server discovery on the network and the database list of a server.
''' </summary>
Friend NotInheritable Class ServerCatalog

    ''' <summary>
    ''' The servers that answer the discovery, as server\instance names when WithInstanceNames is
    ''' set. A platform without discovery finds nothing, which gives an empty list.
    ''' </summary>
    Public Shared Function EnumAvailableSqlServers(ByVal WithInstanceNames As Boolean) As List(Of String)
        Dim Servers As New List(Of String)
        Dim Sources As DataTable

        Try
            Sources = SqlDataSourceEnumerator.Instance.GetDataSources()
        Catch ex As NotImplementedException
            Return Servers
        End Try

        For Each Row As DataRow In Sources.Rows
            Dim Name As String = Row("ServerName").ToString()
            If WithInstanceNames AndAlso Row("InstanceName").ToString().Length > 0 Then Name &= "\" & Row("InstanceName").ToString()
            If Not Servers.Contains(Name) Then Servers.Add(Name)
        Next
        Return Servers
    End Function

    ''' <summary>
    ''' The names of the databases on the server of an open connection.
    ''' </summary>
    Public Shared Function GetDBsList(ByVal Connection As SqlConnection) As List(Of String)
        Dim DBList As New List(Of String)

        Using Command As New SqlCommand("SELECT name FROM sys.databases ORDER BY name", Connection)
            Using Reader As SqlDataReader = Command.ExecuteReader()
                While Reader.Read()
                    DBList.Add(Reader.GetString(0))
                End While
            End Using
        End Using
        Return DBList
    End Function

End Class
