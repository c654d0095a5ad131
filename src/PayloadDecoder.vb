''' <summary>
''' Reverses a byte cipher in place: a linear congruential generator, seeded from input bytes 0 and
''' 2 plus a value built from input(1) and the data length, yields key bytes, and each result also
''' mixes in the previous encoded byte.
''' </summary>
Friend Module PayloadDecoder
    Public Function Decode(ByVal input As Byte(), ByVal data As Byte()) As Byte()
        Dim ser1 As Byte = input(1)
        Dim ser2 As Integer = data.Length
        ' With 4 data bytes and input(1) = 1, this is (4 + 11) Xor (1 + 7) = 15 Xor 8 = 7.
        Dim ser4 As Byte = CByte((ser2 + 11 Xor (ser1 + 7)) And &HFF)

        Dim rand As UInteger = CType(input(0) Or (CType(input(2), UShort) << 8), UInteger) + (CType(ser4, UInteger) << 3)

        Dim x As UShort = 0
        For i As Integer = 0 To ser2 - 1

            ' Each generator step yields two key bytes, low byte first, then high.
            If (i And 1) = 0 Then
                rand = CUInt((CULng(rand) * 214013UL + 2531011UL) And &HFFFFFFFFUL)
                x = CType(rand >> 16, UShort)
            End If
            Dim y As Byte = CType(x And &HFF, Byte)
            x >>= 8

            ' previous byte
            Dim temp2 As Byte = data(i)

            ' decode current byte and use previous data byte
            data(i) = CType((temp2 Xor ser1 Xor (ser4 + 3) Xor y) And &HFF, Byte)

            ' update ser4 with data byte
            ser4 = temp2
        Next

        Return data
    End Function
End Module
