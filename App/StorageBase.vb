Imports System.Data.Common
Imports System.Globalization
Imports System.Net
Imports QuataRo.FlowCollector.Protocols
Imports FlowCollector.Aggregator.Standalone

Namespace QuataRo.FlowCollector.Storage

    ''' <summary>
    ''' A storage target: records are appended to a buffer and written out by WriteBuffer. The
    ''' columns are the fields named by StorageProperties.Fields, in order.
    ''' </summary>
    Public MustInherit Class StorageBase

        Protected ReadOnly Properties As StorageProperties
        Protected ReadOnly Columns As New List(Of TemplateType)
        Private ReadOnly _buffer As New List(Of FlowRecord)

        Protected Sub New(ByVal properties As StorageProperties)
            Me.Properties = properties
        End Sub

        ''' <summary>
        ''' Reads the columns and opens the target; throws on an unknown field name or when the
        ''' target can't be opened.
        ''' </summary>
        Public Sub Connect()
            Columns.Clear()
            ' Each entry is "<column type>,<field name>"; an entry without a comma is the name alone.
            For Each field As String In Properties.Fields
                Columns.Add(CType([Enum].Parse(GetType(TemplateType), field.Substring(field.LastIndexOf(","c) + 1).Trim()), TemplateType))
            Next
            Open()
        End Sub

        Protected MustOverride Sub Open()

        Public MustOverride ReadOnly Property State() As ConnectionState

        Public Sub AppendRecords(ByVal records As List(Of FlowRecord))
            SyncLock _buffer
                _buffer.AddRange(records)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Writes and empties the buffer. On an error the records are dropped and the error thrown.
        ''' </summary>
        Public Sub WriteBuffer()
            Dim records As List(Of FlowRecord)
            SyncLock _buffer
                records = New List(Of FlowRecord)(_buffer)
                _buffer.Clear()
            End SyncLock
            SyncLock Me
                Write(records)
            End SyncLock
        End Sub

        Protected MustOverride Sub Write(ByVal records As List(Of FlowRecord))

        ''' <summary>
        ''' The value of a field: RECORD_DATE as the record date, an address field of 4 or 16 bytes as
        ''' its text, up to 8 bytes as an unsigned number, longer values as hex text; Nothing when the
        ''' record lacks the field.
        ''' </summary>
        Protected Shared Function FieldValue(ByVal record As FlowRecord, ByVal field As TemplateType) As Object
            Dim value As Byte() = Nothing
            If Not record.Fields.TryGetValue(field, value) Then Return Nothing
            If field = TemplateType.RECORD_DATE Then Return record.RecordDate
            Dim name As String = field.ToString()
            If (value.Length = 4 OrElse value.Length = 16) AndAlso (name.Contains("ADDR") OrElse name.Contains("NEXT_HOP")) Then
                Return New IPAddress(value).ToString()
            End If
            If value.Length <= 8 Then Return AggregateProcessor.ToNumber(value)
            Return BitConverter.ToString(value).Replace("-", String.Empty)
        End Function

        Protected Shared Function FieldText(ByVal record As FlowRecord, ByVal field As TemplateType) As String
            Dim value As Object = FieldValue(record, field)
            If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

    End Class

    ''' <summary>
    ''' A database target: one parameterized INSERT per record into TargetTableName, its columns
    ''' named after the fields, all records of a write in one transaction.
    ''' </summary>
    Public MustInherit Class DatabaseStorage
        Inherits StorageBase

        Private _connection As DbConnection

        Protected Sub New(ByVal properties As StorageProperties)
            MyBase.New(properties)
        End Sub

        Protected MustOverride Function CreateConnection(ByVal connectionString As String) As DbConnection
        Protected MustOverride Function QuoteName(ByVal name As String) As String

        ''' <summary>
        ''' The connection is kept only once Open has finished: a provider may report Open while it
        ''' still reads the server's settings, and a flush must not use it then.
        ''' </summary>
        Protected Overrides Sub Open()
            Dim connection As DbConnection = CreateConnection(Properties.ConnectionString)
            connection.Open()
            If _connection IsNot Nothing Then _connection.Dispose()
            _connection = connection
        End Sub

        Public Overrides ReadOnly Property State() As ConnectionState
            Get
                Return If(_connection Is Nothing, ConnectionState.Closed, _connection.State)
            End Get
        End Property

        Protected Overrides Sub Write(ByVal records As List(Of FlowRecord))
            Dim names As New List(Of String), params As New List(Of String)
            For i As Integer = 0 To Columns.Count - 1
                names.Add(QuoteName(Columns(i).ToString()))
                params.Add("@p" & i)
            Next
            Dim sql As String = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", QuoteName(Properties.TargetTableName), String.Join(",", names), String.Join(",", params))
            Try
                Using transaction As DbTransaction = _connection.BeginTransaction()
                    For Each record As FlowRecord In records
                        Using command As DbCommand = _connection.CreateCommand()
                            command.Transaction = transaction
                            command.CommandText = sql
                            For i As Integer = 0 To Columns.Count - 1
                                Dim p As DbParameter = command.CreateParameter()
                                p.ParameterName = params(i)
                                p.Value = If(FieldValue(record, Columns(i)), DBNull.Value)
                                command.Parameters.Add(p)
                            Next
                            command.ExecuteNonQuery()
                        End Using
                    Next
                    transaction.Commit()
                End Using
            Catch
                ' A failed write closes the connection, so the next flush reconnects.
                _connection.Close()
                Throw
            End Try
        End Sub

    End Class

End Namespace
