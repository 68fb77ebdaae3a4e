Option Strict Off
Option Explicit On

''' <summary>
''' Byte, CRC and key helpers of the panel protocol.
''' </summary>
Module modToolbox

	Public gSavedCRCs() As Integer

	Public Function MakeLong(ByVal bHi As Byte, ByVal bLo As Byte) As Integer
		MakeLong = CInt(bHi) * 256 + bLo
	End Function

	Public Function HiByte(ByVal lValue As Integer) As Byte
		HiByte = (lValue >> 8) And &HFF
	End Function

	Public Function LoByte(ByVal lValue As Integer) As Byte
		LoByte = lValue And &HFF
	End Function

	Public Function ShiftIR(ByVal lValue As Integer, ByVal iBits As Integer) As Integer
		ShiftIR = lValue >> iBits
	End Function

	Public Function Rand(ByVal lLow As Integer, ByVal lHigh As Integer) As Integer
		Rand = Int((lHigh - lLow + 1) * Rnd() + lLow)
	End Function

	Public Sub StringToByte(ByVal sText As String, ByRef Buffer() As Byte)
		Buffer = System.Text.Encoding.ASCII.GetBytes(sText)
	End Sub

	' The bytes as characters, one per byte (all of them when lStart and lEnd are -1).
	Public Function ToString_Renamed(ByVal Data As Object, ByVal lStart As Integer, ByVal lEnd As Integer) As String
		Dim Bytes() As Byte = Data
		If lStart < 0 Then lStart = 0
		If lEnd < 0 Then lEnd = UBound(Bytes)
		ToString_Renamed = System.Text.Encoding.GetEncoding(28591).GetString(Bytes, lStart, lEnd - lStart + 1)
	End Function

	' CRC-16/CCITT-FALSE: polynomial &H1021, initial value &HFFFF.
	Public Function Calc_crc16(ByVal Data() As Byte) As Integer
		Dim lCrc As Integer = &HFFFF
		Dim i, j As Integer
		For i = 0 To UBound(Data)
			lCrc = lCrc Xor (CInt(Data(i)) << 8)
			For j = 1 To 8
				If (lCrc And &H8000) <> 0 Then lCrc = ((lCrc << 1) Xor &H1021) And &HFFFF Else lCrc = (lCrc << 1) And &HFFFF
			Next j
		Next i
		Calc_crc16 = lCrc
	End Function

	' Check bytes 18 (iWhich 1) and 19 (iWhich 2) of a frame, from its length byte 2 and its
	' transaction id.
	Public Function HashAlgo(ByVal bLength As Byte, ByVal lTransactionID As Integer, ByVal iWhich As Short) As Byte
		If iWhich = 1 Then
			HashAlgo = (bLength Xor lTransactionID Xor &H5A) And &HFF
		Else
			HashAlgo = (bLength + 3 * lTransactionID) And &HFF
		End If
	End Function

	' The answer to the panel's four challenge bytes, as eight hex digits: the bytes in reverse
	' order, each XOR-ed with &HA5.
	Public Function ChallengeDescAlgo(ByVal b0 As Byte, ByVal b1 As Byte, ByVal b2 As Byte, ByVal b3 As Byte) As String
		Dim bChallenge() As Byte = {b3, b2, b1, b0}
		Dim i As Integer
		ChallengeDescAlgo = ""
		For i = 0 To 3
			ChallengeDescAlgo &= Right("0" & Hex(bChallenge(i) Xor &HA5), 2)
		Next i
	End Function

End Module
