''' <summary>
''' A part of an interval with the weight that applies to it.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class FlowSlice
  Implements IComparable

  ''' <summary>
  ''' The offset of the slice, in seconds
  ''' </summary>
  ''' <remarks></remarks>
  Private _offset As UInt64

  ''' <summary>
  ''' The weight of the slice
  ''' </summary>
  ''' <remarks></remarks>
  Private _weight As Double

  Public Function GetOffset() As UInt64
    Return _offset
  End Function

  Public Sub SetOffset(ByVal value As UInt64)
    _offset = value
  End Sub

  Public Function GetWeight() As Double
    Return _weight
  End Function

  Public Sub SetWeight(ByVal value As Double)
    _weight = value
  End Sub

  ''' <summary>
  ''' Returns 1 when this offset is greater, otherwise 0, even when it is smaller; a non-FlowSlice
  ''' argument also gives 0.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

    Try
      Return If(Me.GetOffset() > CType(obj, FlowSlice).GetOffset(), 1, 0)
    Catch
      Return 0
    End Try

  End Function
End Class
