''' <summary>
''' Holds six values fixed at construction: an integer ident, a label, a priority, a level, an
''' enabled flag and a limit. The constructor stores its arguments unchanged with no checks, so a
''' Nothing label stays Nothing. Each getter returns its field, and no member changes a field
''' afterwards, so an instance keeps its values once built.
''' </summary>
Public NotInheritable Class ExportOptions

    Private _ident As Integer
    Private _label As String
    Private _priority As Integer
    Private _level As Integer
    Private _enabled As Boolean
    Private _limit As Integer

    Public Sub New(ByVal ident As Integer, ByVal label As String, ByVal priority As Integer, ByVal level As Integer, ByVal enabled As Boolean, ByVal limit As Integer)
        _ident = ident
        _label = label
        _priority = priority
        _level = level
        _enabled = enabled
        _limit = limit
    End Sub

    Public Function GetIdent() As Integer
        Return _ident
    End Function

    Public Function GetLabel() As String
        Return _label
    End Function

    Public Function GetPriority() As Integer
        Return _priority
    End Function

    Public Function GetLevel() As Integer
        Return _level
    End Function

    Public Function IsEnabled() As Boolean
        Return _enabled
    End Function

    Public Function GetLimit() As Integer
        Return _limit
    End Function

End Class
