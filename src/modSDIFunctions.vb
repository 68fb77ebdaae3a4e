Option Strict Off
Option Explicit On

''' <summary>
''' The message builders: each builds one "D" frame for a panel command, registers it as a
''' clsPanelMsg and queues it in FQueue, owned by the form that gets the reply. They return 0 or
''' the error number.
''' </summary>
Module modSDIFunctions

	Private Const mcMODULE_NAME As String = "modSDIFunctions"

	' Frame layout: 'D', length (hi, lo), transaction id at 13, command at 14, check bytes at 18
	' and 19, payload from 22, CRC16 (hi, lo) last. The plain frame stays in OutputData and
	' OutputBuffer for a retry and for the serial path; on the network the bytes 14..N-3 are
	' XOR-ed with the passcode key before the CRC is computed.
	Private Function NewCommand(ByVal sName As String, ByVal eCommand As ECommands, ByVal baPayload() As Byte, ByVal frm As Object, ByVal iTimeOut As Short, ByVal iParam As Short, ByVal iPriority As Short) As clsMessage
		Dim pnl As New clsPanelMsg
		Dim msg As New clsMessage
		Dim lLength As Integer = 24 + baPayload.Length
		Dim baFrame(lLength - 1) As Byte

		gTransactionID = (gTransactionID + 1) And &HFF
		baFrame(0) = 68
		baFrame(1) = HiByte(lLength)
		baFrame(2) = LoByte(lLength)
		baFrame(13) = gTransactionID
		baFrame(14) = eCommand
		baFrame(18) = HashAlgo(baFrame(2), gTransactionID, 1)
		baFrame(19) = HashAlgo(baFrame(2), gTransactionID, 2)
		baPayload.CopyTo(baFrame, 22)
		PutCRC(baFrame)

		AddGUIDObject(pnl)
		pnl.Name = sName
		pnl.TimeOut = iTimeOut
		pnl.Priority = iPriority
		pnl.MsgParams(1) = iParam
		pnl.OutputData = baFrame
		pnl.OutputBuffer = baFrame.Clone()

		msg.Name = sName
		msg.ClientGUID = pnl.szGUID
		msg.OwnerGUID = frm.szGUID
		msg.OwnerName = frm.Name
		msg.Data = IIf(MsgQ.frmMsgQueue.bIsNetwork, EncodeFrame(baFrame), baFrame.Clone())
		NewCommand = msg
	End Function

	' Queues the command, or with bSendNow sends it at once (msg then holds the reply, if any).
	Private Function QueueCommand(ByVal sName As String, ByVal eCommand As ECommands, ByVal baPayload() As Byte, ByVal frm As Object, ByVal iTimeOut As Short, Optional ByVal iParam As Short = 0, Optional ByVal iPriority As Short = 1, Optional ByVal bSendNow As Boolean = False, Optional ByRef msg As clsMessage = Nothing) As Integer
		On Error GoTo PROC_ERR
		msg = NewCommand(sName, eCommand, baPayload, frm, iTimeOut, iParam, iPriority)
		If bSendNow Then
			QueueCommand = gCommControl.SendData(msg)
		Else
			FQueue.Add(msg)
			QueueCommand = 0
		End If
		Exit Function

PROC_ERR:
		QueueCommand = Err.Number
		With gErrObj
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "QueueCommand()", "", 0, "", "", gWarningLevel, "")
			.AddlText = "Msg Name = " & sName
			.LogError()
			.Clear()
		End With
	End Function

	Private Sub PutCRC(ByRef baFrame() As Byte)
		Dim baHead(UBound(baFrame) - 2) As Byte
		Dim lCrc As Integer
		Array.Copy(baFrame, baHead, baHead.Length)
		lCrc = Calc_crc16(baHead)
		baFrame(UBound(baFrame) - 1) = HiByte(lCrc)
		baFrame(UBound(baFrame)) = LoByte(lCrc)
	End Sub

	Private Function EncodeFrame(ByVal baPlain() As Byte) As Byte()
		Dim baFrame() As Byte = baPlain.Clone()
		Dim bKey As Byte = (baFrame(13) + Val("&H" & Right(gPassCode, 2))) And &HFF
		Dim i As Integer
		For i = 14 To UBound(baFrame) - 2
			baFrame(i) = baFrame(i) Xor bKey
		Next i
		PutCRC(baFrame)
		EncodeFrame = baFrame
	End Function

	Public Function SMGetChallenge(ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMGetChallenge = QueueCommand("Get Challenge", ECommands.cmdGetChallenge, New Byte() {}, frm, iTimeOut)
	End Function

	' vNext holds the answer to the challenge as eight hex digits.
	Public Function SMEstablishConnection(ByRef vNext As Object, ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		Dim baAnswer(3) As Byte
		Dim i As Integer
		For i = 0 To 3
			baAnswer(i) = CByte("&H" & Mid(vNext, 2 * i + 1, 2))
		Next i
		SMEstablishConnection = QueueCommand("Establish Connection", ECommands.cmdEstablishConnection, baAnswer, frm, iTimeOut)
	End Function

	Public Function SMPasscode(ByVal sPasscode As String, ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMPasscode = QueueCommand("Passcode Verification", ECommands.cmdPasscode, System.Text.Encoding.ASCII.GetBytes(sPasscode), frm, iTimeOut)
	End Function

	Public Function SMGetVerInfo(ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMGetVerInfo = QueueCommand("Get Version Information", ECommands.cmdGetVerInfo, New Byte() {}, frm, iTimeOut)
	End Function

	Public Function SMAuthenticated(ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMAuthenticated = QueueCommand("RPS Authenticated", ECommands.cmdAuthenticated, New Byte() {}, frm, iTimeOut)
	End Function

	Public Function GetDSTStatus(ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		GetDSTStatus = QueueCommand("DST Status", ECommands.cmdDSTStatus, New Byte() {}, frm, iTimeOut)
	End Function

	Public Function SMGetPanelMinUTC(ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMGetPanelMinUTC = QueueCommand("GetPanelMinUTC", ECommands.cmdGetPanelMinUTC, New Byte() {}, frm, iTimeOut)
	End Function

	Public Function SMTestComm(ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMTestComm = QueueCommand("Test Comm Path Integrity", ECommands.cmdTestComm, New Byte() {}, frm, iTimeOut)
	End Function

	' Keep-alive: the panel keeps waiting for commands.
	Public Function SMWaitCommand(ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMWaitCommand = QueueCommand("Wait", ECommands.cmdWait, New Byte() {}, frm, iTimeOut)
	End Function

	Public Function SMNullCommand(ByVal Buffer() As Byte, ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMNullCommand = QueueCommand("Null", ECommands.cmdNull, Buffer, frm, iTimeOut)
	End Function

	Public Function SMPutPanelMinUTC(ByVal iMinutes As Integer, ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMPutPanelMinUTC = QueueCommand("PutPanelMinUTC", ECommands.cmdPutPanelMinUTC, New Byte() {HiByte(iMinutes), LoByte(iMinutes)}, frm, iTimeOut)
	End Function

	Public Function SMReqPanelDateTime(ByVal frm As Object, ByVal iTimeOut As Short, ByRef bResponseProcessed As Boolean) As Integer
		bResponseProcessed = False
		SMReqPanelDateTime = QueueCommand("Request Panel Date", ECommands.cmdReqPanelDate, New Byte() {}, frm, iTimeOut)
	End Function

	' Sets the panel clock to the PC's date and time.
	Public Function WritePanelDate(ByVal frm As Object, ByVal bFlag As Boolean) As Integer
		Dim dNow As Date = Now
		WritePanelDate = QueueCommand("Change Panel Date", ECommands.cmdChangePanelDate, New Byte() {dNow.Day, dNow.Month, HiByte(dNow.Year), LoByte(dNow.Year), dNow.Hour, dNow.Minute, dNow.Second}, frm, 5)
	End Function

	Public Function SMReqTotalCRC(ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMReqTotalCRC = QueueCommand("Request Total CRC", ECommands.cmdReqTotalCRC, New Byte() {}, frm, iTimeOut)
	End Function

	Public Function SMGetChksmsTmp(ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMGetChksmsTmp = QueueCommand("GetChecksumsTimeStamps", ECommands.cmdGetChksmsTmp, New Byte() {}, frm, iTimeOut)
	End Function

	Public Function SMGetWirelessData(ByVal iCBlock As Short, ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMGetWirelessData = QueueCommand("Get Wireless Data", ECommands.cmdGetWirelessData, New Byte() {iCBlock}, frm, iTimeOut, iCBlock)
	End Function

	Public Function SMReqCBlock(ByVal iCBlock As Short, ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMReqCBlock = QueueCommand("Request cBlock", ECommands.cmdReqCBlock, New Byte() {iCBlock}, frm, iTimeOut, iCBlock)
	End Function

	Public Function SMWriteCBlock(ByVal iCBlock As Short, ByVal baBlock() As Byte, ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		Dim baPayload(baBlock.Length) As Byte
		baPayload(0) = iCBlock
		baBlock.CopyTo(baPayload, 1)
		SMWriteCBlock = QueueCommand("Write cBlock", ECommands.cmdWriteCBlock, baPayload, frm, iTimeOut, iCBlock)
	End Function

	' iArmState: 1 away, 2 stay, 3 off.
	Public Function SMArm(ByVal iArmState As Short, ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMArm = QueueCommand("Arm", ECommands.cmdArm, New Byte() {iArmState}, frm, iTimeOut)
	End Function

	' bSinceLastArm False asks for every event, True for those since the last arm.
	Public Function SMReqHistory(ByVal bSinceLastArm As Boolean, ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMReqHistory = QueueCommand("Request History", ECommands.cmdReqHistory, New Byte() {IIf(bSinceLastArm, 1, 0)}, frm, iTimeOut)
	End Function

	Public Function SMReqStatus(ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMReqStatus = QueueCommand("Request Status", ECommands.cmdReqStatus, New Byte() {}, frm, iTimeOut)
	End Function

	' Asks a panel that called in for its account and phone, at once; Response gets the reply.
	Public Function SMNotify(ByVal frm As Object, ByVal iTimeOut As Short, ByRef Response As Object) As Integer
		Dim msg As clsMessage = Nothing
		SMNotify = QueueCommand("Notify", ECommands.cmdNotify, New Byte() {}, frm, iTimeOut, 0, 1, True, msg)
		Response = msg.Data
	End Function

	' The goodbye goes last: with the lowest priority it waits until every other queued message
	' has gone; with no time-out it needs no reply. While the session is being ended it goes at once.
	Public Function SMEndSession(ByVal iGoodbyeOption As Short, ByVal iReserved As Short, ByVal frm As Object, ByVal iTimeOut As Short, ByVal bFlag As Boolean) As Integer
		SMEndSession = QueueCommand("Panel Goodbye", ECommands.cmdEndSession, New Byte() {iGoodbyeOption}, frm, iTimeOut, 0, 0, FQueue.Disconnecting)
	End Function

End Module
