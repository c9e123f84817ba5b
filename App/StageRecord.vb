' Holds a sequence number, a stage and a decimal price. All three are set once in the constructor
' and read back through getters with matching names.
Option Explicit On

Public NotInheritable Class StageRecord
    Private _sequence As Integer
    Private _stage As Integer
    Private _price As Decimal

    Public Sub New(ByVal sequence As Integer, ByVal stage As Integer, ByVal price As Decimal)
        _sequence = sequence
        _stage = stage
        _price = price
    End Sub

    Public Function GetSequence() As Integer
        Return _sequence
    End Function

    Public Function GetStage() As Integer
        Return _stage
    End Function

    Public Function GetPrice() As Decimal
        Return _price
    End Function
End Class
