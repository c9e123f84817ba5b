' Holds an index, an unsigned 64-bit counter and a single-precision value. Only the index can
' change after construction.
Option Explicit On

Public NotInheritable Class SampleRecord
    Private _interval As Integer
    Private _counter As UInt64
    Private _average As Single

    Public Sub New(ByVal interval As Integer, _
            ByVal counter As UInt64, _
            ByVal average As Single)
        _interval = interval
        _counter = counter
        _average = average
    End Sub

    Public Function GetIndex() As Integer
        Return _interval
    End Function

    ''' <summary>
    ''' Overwrites the interval passed to New, and GetIndex returns the new value from then on.
    ''' </summary>
    Public Sub SetIndex(ByVal value As Integer)
        _interval = value
    End Sub

    Public Function GetCode() As UInt64
        Return _counter
    End Function

    Public Function GetWeight() As Single
        Return _average
    End Function
End Class
