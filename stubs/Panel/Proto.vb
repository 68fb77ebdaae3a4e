' Stand-in for the alarm panel device: frame functions (CRC, hash bytes, XOR layer).
Module Proto
    Function Calc_crc16(data As Byte(), start As Integer, count As Integer) As Integer
        Dim crc As Integer = &HFFFF
        For i = start To start + count - 1
            crc = crc Xor (CInt(data(i)) << 8)
            For b = 1 To 8
                If (crc And &H8000) <> 0 Then crc = ((crc << 1) Xor &H1021) And &HFFFF Else crc = (crc << 1) And &HFFFF
            Next
        Next
        Return crc
    End Function

    Function HashAlgo(b As Integer, tx As Integer, which As Integer) As Integer
        If which = 1 Then Return (b Xor tx Xor &H5A) And &HFF
        Return (b + 3 * tx) And &HFF
    End Function

    ' True when w is a whole D frame whose CRC is right.
    Function IsFrame(w As Byte()) As Boolean
        If w.Length < 24 OrElse w(0) <> 68 OrElse CInt(w(1)) * 256 + w(2) <> w.Length Then Return False
        Dim crc = Calc_crc16(w, 0, w.Length - 2)
        Return w(w.Length - 2) = (crc >> 8) AndAlso w(w.Length - 1) = (crc And &HFF)
    End Function

    ' XOR bytes 14..N-3 with k.
    Sub XorBody(f As Byte(), k As Integer)
        For i = 14 To f.Length - 3
            f(i) = f(i) Xor k
        Next
    End Sub

    Function BuildFrame(code As Integer, tx As Integer, payload As Byte(), k As Integer, Optional flags As Integer = 0, Optional reason As Integer = 0) As Byte()
        Dim n = 24 + payload.Length
        Dim f(n - 1) As Byte
        f(0) = 68 : f(1) = n >> 8 : f(2) = n And &HFF
        f(13) = tx : f(14) = code : f(15) = flags : f(16) = reason
        f(18) = HashAlgo(f(2), tx, 1) : f(19) = HashAlgo(f(2), tx, 2)
        Array.Copy(payload, 0, f, 22, payload.Length)
        XorBody(f, k)
        Dim crc = Calc_crc16(f, 0, n - 2)
        f(n - 2) = crc >> 8 : f(n - 1) = crc And &HFF
        Return f
    End Function

    ' Packed BCD of digits in nBytes bytes: account left-padded with 0, phone right-padded with F.
    Function Bcd(digits As String, nBytes As Integer, padF As Boolean) As Byte()
        Dim s = If(padF, digits.PadRight(nBytes * 2, "F"c), digits.PadLeft(nBytes * 2, "0"c))
        s = If(padF, s.Substring(0, nBytes * 2), s.Substring(s.Length - nBytes * 2))
        Dim r(nBytes - 1) As Byte
        For i = 0 To nBytes - 1
            r(i) = Convert.ToByte(s.Substring(i * 2, 2), 16)
        Next
        Return r
    End Function
End Module
