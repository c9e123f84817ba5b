Imports QuataRo.FlowCollector.Protocols

Namespace QuataRo.FlowCollector.Storage

    ''' <summary>
    ''' The records parsed and not yet taken by the aggregator. All members are thread-safe.
    ''' </summary>
    Public Class FlowsStorage

        Private _records As New List(Of FlowRecord)
        Private ReadOnly _lock As New Object()

        ''' <summary>
        ''' Set when a replay has finished, which ends the console loop.
        ''' </summary>
        Public Property IsCollectorTerminated As Boolean

        Public Sub AddRecord(record As FlowRecord)
            SyncLock _lock
                _records.Add(record)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Takes the pending records; they are no longer stored.
        ''' </summary>
        Public Function GetRecords() As List(Of FlowRecord)
            SyncLock _lock
                Dim taken As List(Of FlowRecord) = _records
                _records = New List(Of FlowRecord)
                Return taken
            End SyncLock
        End Function

        Public Function GetRecordsCopy() As List(Of FlowRecord)
            SyncLock _lock
                Return New List(Of FlowRecord)(_records)
            End SyncLock
        End Function

        Public ReadOnly Property RecordsCount As Integer
            Get
                SyncLock _lock
                    Return _records.Count
                End SyncLock
            End Get
        End Property

    End Class

End Namespace
