Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
''' <summary>
''' Output layout is a 16-byte random salt, a 2-byte big-endian plain length, then ciphertext padded
''' to 16-byte blocks. Segments are at most 1024 bytes, so DecryptData splits the data the same way.
''' </summary>
Module modEncryption
	'*  DESCRIPTION:					This module contains functions used to encrypt and decrypt
	'*									data using the Security Sub-System (SSS).  The SSS applet
	'*									is called at run-time (Declares).
	'*
	'*  SOFTWARE COMPONENT RSP NO:		0034B
	'*
	'**************************************************************************
	Private Const mcMODULE_NAME As String = "modEncryption"
	Private Const MAX_DATA_SIZE As Short = 1024
	
	Private Declare Sub VB_blockEncrypt Lib "cbx_enc" Alias "_VB_blockEncrypt@20" (ByRef VBcipher As Byte, ByVal VBkey As String, ByVal VBbytes As Integer, ByRef VBtext As Byte, ByVal VBRijndael As Byte)
	'****************************************************************************
	'* DESCRIPTION: This function is used to encrypt data using the Security
	'*    Sub-System (SSS) applet.  Once called SSS will return a series of bytes
	'*    of encrypted data.
	'*  INPUT:
	'*    OutData    ==> This is an array of bytes that the user wishes to encrypt;
	'*                 the unencrypted data.
	'*    Key        ==> This is the key or cipher that will be used to
	'*                   encrypt the data.
	'*
	'*  OUTPUT:
	'*    ReturnVal  ==> Returns the encrypted data in an array of bytes.
	'****************************************************************************
	Public Function EncryptData(ByVal OutData As Object, ByVal Key As String) As Object
		' The key is padded or cut to 32 characters before it reaches the native call.
		Dim keyBuffer As New VB6.FixedLengthString(32)
		Dim i As Short
		Dim DataSegSize As Integer
		Dim j As Short
		Dim pos As Short
		Dim Salt(15) As Byte
		Dim InBuff(MAX_DATA_SIZE - 1) As Byte

		On Error GoTo HandlerForEncryptData
		keyBuffer.Value = Key

		' DataSize is a Short and is stored in two header bytes, so the input must stay under
		' 32768 bytes.
		Dim DataSize As Short = VB.UBound(CType(OutData, Array)) + 1
		Dim InOutBuff() As Byte
		InOutBuff = New Byte(17) {}
		Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
		rng.GetBytes(Salt)
		rng.Dispose()
		For i = 0 To 15
			InOutBuff(i) = Salt(i)
		Next i
		' Plain length, high byte first. DecryptData uses it to drop the padding.
		InOutBuff(16) = HiByte(DataSize)
		InOutBuff(17) = LoByte(DataSize)

		pos = 0
		Dim BytesToEncrypt As Short
		' UBound(InOutBuff) - 17 counts the ciphertext bytes written so far, and the loop ends
		' once they cover DataSize. Empty input yields only the 18-byte header.
		Do

			If DataSize - pos < MAX_DATA_SIZE Then
				BytesToEncrypt = DataSize - pos
			Else
				BytesToEncrypt = MAX_DATA_SIZE
			End If

			For j = pos To CShort(pos + BytesToEncrypt - 1)
				InBuff(j - pos) = CByte(OutData(j))
			Next j
			' Zero the unused tail so the padding in the last block is always zeros.
			For j = CShort(pos + BytesToEncrypt) To CShort(pos + MAX_DATA_SIZE - 1)
				InBuff(j - pos) = CByte(0)
			Next j
			pos += BytesToEncrypt
			DataSegSize = BytesToEncrypt
			' Round up to whole 16-byte blocks. For example, 20 bytes become 32, giving 18 + 32 =
			' 50 output bytes.
			If DataSegSize Mod 16 Then
				DataSegSize += 16 - DataSegSize Mod 16
			End If
			' InBuff is encrypted in place. Passing element 0 ByRef gives the native routine the
			' start of each array.
			VB_blockEncrypt(Salt(0), keyBuffer.Value, DataSegSize, InBuff(0), 255)

			Dim tempUBound As Short = VB.UBound(InOutBuff)
			ReDim Preserve InOutBuff(tempUBound + DataSegSize)
			For i = 0 To CShort(DataSegSize - 1)
				InOutBuff(CShort(i + tempUBound) + 1) = InBuff(i)
			Next i
		Loop While DataSize > VB.UBound(InOutBuff) - 17

		EncryptData = VB6.CopyArray(InOutBuff)

ExitEncryptData:
		On Error Resume Next
		Exit Function

HandlerForEncryptData:
		' On any failure the error is logged and Nothing is returned.
		With gErrObj
			.Add(Err.Number.ToString, , , , Today, TimeOfDay, -1, mcMODULE_NAME, "EncryptData()", "", 0, "", , gWarningLevel)
			.AddlText = ""
			.LogError()
		End With
		Resume ExitEncryptData
		Resume
	End Function
	
	'****************************************************************************
	'* DATE    : 09/29/00
	'*
	'* DESCRIPTION: This function is used to decrypt an array of data once that
	'*    data has been encrypted by the SSS applet.
	'*
	'*  INPUT:
	'*    InData     ==> This is the data to be decrypted.
	'*    Key        ==> This is the key used to encrypt the data.
	'*
	'*  OUTPUT:
	'*    ReturnVal  ==> This in array of data is the decrypted result.
	'****************************************************************************
	Public Function DecryptData(ByVal InData As Object, ByVal Key As String) As Object
		Dim keyBuffer As New VB6.FixedLengthString(32)
		Dim ReturnVal() As Byte
		Dim i As Short
		Dim DataSegSize As Integer
		Dim j As Short
		Dim pos As Short
		Dim Salt(15) As Byte
		Dim InBuff(MAX_DATA_SIZE - 1) As Byte
		
		On Error GoTo HandlerForDecryptData
		keyBuffer.Value = Key
		Dim DataLength As Short
		Dim DataSize As Short = VB.UBound(CType(InData, Array)) + 1
		Dim InOutBuff() As Byte
		' Input whose length after the 18-byte header is not a multiple of 16 returns Nothing.
		If ((DataSize - 18) Mod 16 <> 0) Then
			Exit Function
		Else
			InOutBuff = New Byte(VB.UBound(CType(InData, Array)) - 18) {}
		End If

		For i = 0 To 15
			Salt(i) = CByte(InData(i))
		Next i
		DataLength = InData(16) * 256 + InData(17)
		For i = 18 To VB.UBound(CType(InData, Array))
			InOutBuff(i - 18) = CByte(InData(i))
		Next i

		ReDim ReturnVal(DataLength - 1)
		i = 0
		pos = 0
		Dim BytesToDecrypt As Short
		Do
			' Full segments of 1024 match the ones EncryptData wrote, since 1024 is already a
			' whole number of blocks.
			If DataSize - 18 - pos < MAX_DATA_SIZE Then
				BytesToDecrypt = DataSize - 18 - pos
			Else
				BytesToDecrypt = MAX_DATA_SIZE
			End If

			For j = pos To CShort(pos + BytesToDecrypt - 1)
				InBuff(j - pos) = InOutBuff(j)
			Next j
			For j = CShort(pos + BytesToDecrypt) To CShort(pos + MAX_DATA_SIZE - 1)
				InBuff(j - pos) = CByte(0)
			Next j
			pos += BytesToDecrypt
			DataSegSize = -BytesToDecrypt 'negative for decryption
			VB_blockEncrypt(Salt(0), keyBuffer.Value, DataSegSize, InBuff(0), 255)
			For j = 0 To BytesToDecrypt - 1
				' Bytes past the stored length are block padding and are dropped.
				If Not (i > VB.UBound(ReturnVal)) Then
					ReturnVal(i) = InBuff(j)
					i = i + CShort(1)
				End If

			Next j
		Loop While DataLength > i And pos < DataSize - 18
		DecryptData = VB6.CopyArray(ReturnVal)

ExitDecryptData:
		On Error Resume Next
		Exit Function

HandlerForDecryptData:
		With gErrObj
			.Add(Err.Number.ToString, , , , Today, TimeOfDay, -1, mcMODULE_NAME, "DecryptData()", "", 0, "", , gWarningLevel)
			.AddlText = ""
			.LogError()
		End With
		Resume ExitDecryptData
		Resume
	End Function
End Module
