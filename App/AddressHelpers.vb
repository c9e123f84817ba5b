Namespace QuataRo.Shared.Components

    Public NotInheritable Class AddressHelpers

        ''' <summary>
        ''' IPAddress.Address (first octet in the low byte) to a number with the first octet in the
        ''' high byte, e.g. 1.2.3.4 gives &amp;H01020304.
        ''' </summary>
        Public Shared Function AddressToUInt(address As Long) As UInt32
            Dim bytes As Byte() = BitConverter.GetBytes(CUInt(address And &HFFFFFFFFL))
            Return (CUInt(bytes(0)) << 24) Or (CUInt(bytes(1)) << 16) Or (CUInt(bytes(2)) << 8) Or bytes(3)
        End Function

        Public Shared Function IPv4ToString(address As UInt32) As String
            Return String.Format("{0}.{1}.{2}.{3}", address >> 24, (address >> 16) And &HFFUI, (address >> 8) And &HFFUI, address And &HFFUI)
        End Function

    End Class

End Namespace
