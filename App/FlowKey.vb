' Dictionary key made of the concatenated bytes of a flow's key fields; two non-empty keys are
' equal when their bytes match.
Imports System.Data.SqlClient

Public Structure FlowKey
    Public Bytes As Byte()
    Private Shared counter As Integer

    Public Overrides Function GetHashCode() As Integer
        ' Each empty key takes the next value of a shared counter, which wraps to 0 at
        ' Integer.MaxValue.
        If Bytes.Length = 0 Then
            If counter = Integer.MaxValue Then
                counter = 0
            End If
            Dim current As Integer = counter
            counter = current + 1
            Return current
        End If
        Dim hash As Integer = 0
        Dim value As Byte
        For Each value In Bytes
            ' For bytes 1 then 2: 0*31 Xor 1 = 1, then 1*31 Xor 2 = 29.
            hash = CInt((CLng(hash) * 31 Xor value) And &H7FFFFFFFL)
        Next
        Return hash
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other As FlowKey = DirectCast(obj, FlowKey)
        ' An empty key equals nothing, not even another empty key.
        If other.Bytes.Length = 0 Then
            Return False
        End If
        If other.Bytes.Length <> Bytes.Length Then
            Return False
        End If
        Dim index As Integer
        For index = 0 To Bytes.Length - 1
            If Bytes(index) <> other.Bytes(index) Then
                Return False
            End If
        Next index
        Return True
    End Function
End Structure
