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
  ''' Compares the offsets: 1 when this offset is greater, -1 when it is smaller, otherwise 0; a
  ''' non-FlowSlice argument gives 0.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

    Try
      Return Me.GetOffset().CompareTo(CType(obj, FlowSlice).GetOffset())
    Catch
      Return 0
    End Try

  End Function
End Class
