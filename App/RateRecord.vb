' Holds seven values that are fixed at construction and read back through getters. There are no
' setters, so an instance never changes after New. Several getter names differ from the
' constructor parameters they return.
Option Explicit On

Public NotInheritable Class RateRecord
    Private _type As Integer
    Private _threshold As Integer
    Private _interval As Integer
    Private _value As Decimal

    Private _triggerTime As DateTime
    Private _normalTime As DateTime

    Private _packetsCount As UInt64

    Public Sub New(ByVal type As Integer, _
                   ByVal threshold As Integer, _
                   ByVal interval As Integer, _
                   ByVal value As Decimal, _
                   ByVal triggerTime As DateTime, _
                   ByVal normalTime As DateTime, _
                   ByVal packetsCount As UInt64)
        _type = type
        _threshold = threshold
        _interval = interval
        _value = value
        _triggerTime = triggerTime
        _normalTime = normalTime
        _packetsCount = packetsCount
    End Sub

    ''' <summary>
    ''' Returns the constructor's type argument.
    ''' </summary>
    Public Function GetId() As Integer
        Return _type
    End Function

    ''' <summary>
    ''' Returns the threshold argument.
    ''' </summary>
    Public Function GetLevel() As Integer
        Return _threshold
    End Function

    ''' <summary>
    ''' Returns the interval argument.
    ''' </summary>
    Public Function GetGroup() As Integer
        Return _interval
    End Function

    Public Function GetAmount() As Decimal
        Return _value
    End Function

    ''' <summary>
    ''' Returns triggerTime. GetValidUntil below returns normalTime.
    ''' </summary>
    Public Function GetValidFrom() As DateTime
        Return _triggerTime
    End Function

    Public Function GetValidUntil() As DateTime
        Return _normalTime
    End Function

    ''' <summary>
    ''' Returns the packetsCount argument.
    ''' </summary>
    Public Function GetCode() As UInt64
        Return _packetsCount
    End Function
End Class
