Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The frame rules: CRC16, the passcode XOR key, and the retry of clsNetwork.ProcessReceive
''' after a NAK or a corrupt reply, seen on the wire by a test that plays the panel.
''' </summary>
Public Class FrameTests

	<Fact>
	Public Sub Crc16IsCcittFalse()
		Assert.Equal(&H29B1, Calc_crc16(Text.Encoding.ASCII.GetBytes("123456789")))
	End Sub

	<Fact>
	Public Sub NakOrCorruptReplyMakesThePluginSendTheCommandAgain()
		NewWorkDir()
		Dim panel As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
		Dim iPort As Integer = CType(panel.Client.LocalEndPoint, IPEndPoint).Port
		Dim frames As New List(Of Byte())
		RunHost("--timeout 30 --port " & iPort & " unattended:",
				Function()
					Do While panel.Available > 0
						Dim ep As New IPEndPoint(IPAddress.Any, 0)
						Dim baFrame() As Byte = panel.Receive(ep)
						frames.Add(baFrame)
						' First a NAK asking to retry at once, then a reply with a broken CRC.
						Dim baReply() As Byte = Reply(baFrame, IIf(frames.Count = 1, &H4E, &H41), &H2D)
						If frames.Count = 2 Then baReply(UBound(baReply)) = baReply(UBound(baReply)) Xor &HFF
						If frames.Count < 3 Then panel.Send(baReply, baReply.Length, ep)
					Loop
					Return frames.Count >= 3
				End Function)
		Shutdown()
		panel.Close()
		Assert.Equal(3, frames.Count)
		For i As Integer = 0 To 2
			Dim f() As Byte = frames(i)
			Dim bKey As Byte = (f(13) + &H56) And &HFF
			Assert.Equal(f.Length, MakeLong(f(1), f(2)))
			Assert.Equal(Calc_crc16(f.Take(f.Length - 2).ToArray()), MakeLong(f(f.Length - 2), f(f.Length - 1)))
			Assert.Equal(CByte(ECommands.cmdGetChallenge), f(14) Xor bKey)
			Assert.Equal(HashAlgo(f(2), f(13), 1), f(18) Xor bKey)
			Assert.Equal(HashAlgo(f(2), f(13), 2), f(19) Xor bKey)
			If i > 0 Then Assert.Equal((frames(i - 1)(13) + 1) And &HFF, CInt(f(13)))
		Next
	End Sub

	' A reply to a request frame, encoded with the key of the passcode 123456 ("56").
	Private Function Reply(ByVal baRequest() As Byte, ByVal bCode As Byte, ByVal bReason As Byte) As Byte()
		Dim f(27) As Byte
		Dim bKey As Byte = (baRequest(13) + &H56) And &HFF
		f(0) = 68 : f(2) = 28 : f(13) = baRequest(13) : f(14) = bCode : f(16) = bReason
		For i As Integer = 14 To 25
			f(i) = f(i) Xor bKey
		Next
		Dim lCrc As Integer = Calc_crc16(f.Take(26).ToArray())
		f(26) = HiByte(lCrc) : f(27) = LoByte(lCrc)
		Return f
	End Function

End Class
