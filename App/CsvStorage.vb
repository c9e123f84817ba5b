Imports System.IO
Imports QuataRo.FlowCollector.Protocols
Imports FlowCollector.Aggregator.Standalone

Namespace QuataRo.FlowCollector.Storage

    ''' <summary>
    ''' Appends one line per record to the file named by ConnectionString: the field values in
    ''' column order, joined by ColumnDelimiter, without header or quoting.
    ''' </summary>
    Public NotInheritable Class CsvStorage
        Inherits StorageBase

        Private _state As ConnectionState = ConnectionState.Closed

        Public Sub New(ByVal properties As StorageProperties)
            MyBase.New(properties)
        End Sub

        ''' <summary>Opens the file for appending once, creating it, to see that it can be written.</summary>
        Protected Overrides Sub Open()
            _state = ConnectionState.Closed
            File.AppendAllText(Properties.ConnectionString, String.Empty)
            _state = ConnectionState.Open
        End Sub

        Public Overrides ReadOnly Property State() As ConnectionState
            Get
                Return _state
            End Get
        End Property

        Protected Overrides Sub Write(ByVal records As List(Of FlowRecord))
            Dim lines As New List(Of String)
            For Each record As FlowRecord In records
                lines.Add(String.Join(Properties.ColumnDelimiter, Columns.Select(Function(c) FieldText(record, c))))
            Next
            Try
                File.AppendAllLines(Properties.ConnectionString, lines)
            Catch
                _state = ConnectionState.Broken
                Throw
            End Try
        End Sub

    End Class

End Namespace
