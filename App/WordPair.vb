' Value type that pairs two 32-bit halves, with equality defined over both of them.
Option Explicit On

Public Structure WordPair
    Public Low As UInteger
    Public High As UInteger

    Public Overrides Function GetHashCode() As Integer
        ' Because XOR ignores order, Low 1 High 2 hashes the same as Low 2 High 1, and Equals
        ' still tells them apart.
        Return High.GetHashCode() Xor Low.GetHashCode()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As WordPair = CType(obj, WordPair)
        Return High = other.High AndAlso Low = other.Low
    End Function
End Structure
