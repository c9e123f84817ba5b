''' <summary>
''' A measured value with its time, sequence number and code.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class TimedMeasurement

  Private _timestamp As DateTime
  Private _sequence As Integer
  Private _value As Decimal
  Private _code As Integer

  ''' <summary>
  ''' Stores the four arguments unchanged with no checks. The class has no setters, so an instance
  ''' keeps these values for its lifetime.
  ''' </summary>
  Public Sub New(ByVal timestamp As DateTime, ByVal sequence As Integer, ByVal value As Decimal, ByVal code As Integer)
    _timestamp = timestamp
    _sequence = sequence
    _value = value
    _code = code
  End Sub

  Public Function GetTimestamp() As DateTime
    Return _timestamp
  End Function

  Public Function GetSequence() As Integer
    Return _sequence
  End Function

  Public Function GetValue() As Decimal
    Return _value
  End Function

  Public Function GetCode() As Integer
    Return _code
  End Function

End Class
