''' <summary>
''' Transforms a byte array in place and returns that same array, reading the first three key bytes.
''' Each byte is XORed with key(1), with the previous input byte plus 3, and with one byte from a
''' linear congruential generator. For the first byte, the previous-byte term is seeded from the
''' data length and key(1). The generator advances once for every two bytes.
''' </summary>
Friend Module StreamMixer

    Public Function Transform(ByVal _key() As Byte, ByVal _data() As Byte) As Byte()
        Dim directKey As Byte = _key(1)
        Dim directDataLength As Int32 = _data.Length
        Dim indirectKey As Byte = CByte(((directDataLength + 11) Xor (directKey + 7)) And &HFF)
        Dim Countdown As UInt32 = (CUInt(_key(0)) Or (CUInt(_key(2)) << 8)) + (CUInt(indirectKey) << 3)
        Dim rand As UInt16 = 0
        Dim workByte As Byte
        For i As Int32 = 0 To directDataLength - 1
            If (i And &H1) = 0 Then
                Countdown = CUInt((CULng(Countdown) * 214013UL + 2531011UL) And &HFFFFFFFFUL)
                rand = CType(Countdown >> 16, UInt16)
            End If
            workByte = CByte(rand And &HFF)
            rand = rand >> 8
            Dim databyte As Byte = _data(i)
            _data(i) = CByte((databyte Xor directKey Xor (indirectKey + 3) Xor workByte) And &HFF)

            indirectKey = databyte
        Next

        Return _data

    End Function

End Module
