''' <summary>
''' Keeps two unsigned running totals. Add raises both by the same amount under a lock on the
''' instance, while the setters write without locking, so either total can be reset on its own.
''' </summary>
Public NotInheritable Class TrafficCounters

    Private _primaryCount As ULong
    Private _secondaryCount As ULong

    Public Function GetPrimaryCount() As ULong
        Return _primaryCount
    End Function

    Public Sub SetPrimaryCount(value As ULong)
        _primaryCount = value
    End Sub

    Public Function GetSecondaryCount() As ULong
        Return _secondaryCount
    End Function

    Public Sub SetSecondaryCount(value As ULong)
        _secondaryCount = value
    End Sub

    Public Sub Add(value As ULong)
        SyncLock Me
            SetSecondaryCount(GetSecondaryCount() + value)
            SetPrimaryCount(GetPrimaryCount() + value)
        End SyncLock
    End Sub

End Class
