''' <summary>
''' Value key that pairs an exporter address with an interface id; Equals compares both fields and
''' GetHashCode XORs their hashes, so it can key a dictionary.
''' </summary>
Public Structure ExporterInterfaceKey
    Public _exporterAddress As UInteger
    Public _interfaceId As Integer

    Public Overrides Function GetHashCode() As Integer
        Return Me._exporterAddress.GetHashCode() Xor Me._interfaceId.GetHashCode()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As ExporterInterfaceKey = DirectCast(obj, ExporterInterfaceKey)
        Return other._exporterAddress = Me._exporterAddress AndAlso other._interfaceId = Me._interfaceId
    End Function
End Structure
