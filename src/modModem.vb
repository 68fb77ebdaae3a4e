Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility


Module modModem
	
	'***************************************************************************
	'
	' $Workfile: modModem.bas $
	'
	'   Purpose:
	'
	'           This module has routines for commands specific to modem
	'
	' $NoKeywords: $
	'***************************************************************************
	
	Const mcMODULE_NAME As String = "modModem"
	Const CHAR_TIMEOUT As Short = 5
	
	
	'Private Declarations
	Private iMsgTimeOut As Short
	
	Const MAX_BUFFER_SIZE As Integer = 65535
	
	'******************************************************************************
	'Name: SendCmd
	'
	'Description: Sends the command to the port
	'
	'Returns:     0           = no error
	'             error number= EZ200 Specific Error code
	'******************************************************************************
	Public Function SendCmd(ByRef msg As clsMessage) As Integer
		Dim Status As Integer
		Dim Data() As Byte
		Dim BufferSize As Short
		Dim cMsg As clsPanelMsg
		Dim icnt As Short
		Dim cModem As clsModem
		Dim Response As Object
		Dim pBuffer As Object
		Dim Index As Short
		Dim TempBuffer() As Byte
		Dim bErr As Boolean
		Dim BuffLen As Short
		Dim Temp As Object
		Dim Data1 As Object
		Dim sMsg As String
		Dim PanelMsg As Object
		Dim ErrNumber As Short
		
		On Error GoTo ErrorHandler
		
		cModem = gCommControl
		cMsg = GetGUIDObject(msg.ClientGUID)
		
		iMsgTimeOut = 15 ' gGlobalTimeOutSeconds ' EventLogTimeOut
		
		TempBuffer = cMsg.OutputData
		'---- Send the command
		BufferSize = UBound(TempBuffer)
		cModem.CommControl.InputMode = MSCommLib.InputModeConstants.comInputModeBinary
		
		'--- Retry Label ---
Retry: 
		Temp = Nothing
		
		'--- Make sure comm buffer is empty ---
		cModem.CommControl.InBufferCount = 0
		cModem.CommControl.RThreshold = 0
		
		If (gCommControl.Connected Or Not gCommControl.Remote Or cMsg.Name = "Passcode Verification") And (Not gCommControl.AbortPending Or cMsg.Name = "Panel Goodbye") Then
			
			If Not gCommControl.Remote Then
				
				'--- Listen for any response ---
				Status = ReceiveResponse(Temp)
				
				'--- Receive Break (For EZ300, framing error for ESER Soft Reset) ---
				If Status = 2 Then
					Err.Raise(NO_LOCAL_CONNECTION)
				End If
				
			End If
			If BufferSize > 1120 Then
				
				ReDim Data(0)
				
				'--- Send the command 1 char at a time ---
				For Index = 0 To BufferSize
					Data(0) = TempBuffer(Index)
					Data1 = VB6.CopyArray(Data)
					'--- Make sure comm buffer is empty ---
					cModem.CommControl.InBufferCount = 0
					cModem.CommControl.Output = Data1
				Next 
			Else
				'--- Make sure comm buffer is empty ---
				cModem.CommControl.InBufferCount = 0
				cModem.CommControl.Output = VB6.CopyArray(TempBuffer)
				
			End If
			
			
			DebugPrint("Send: " & DebugConvert(TempBuffer, -1, -1, False))
			If cMsg.MsgType = eMsgType.mtSDI Then
				AddLogEntry(GetMultiString(328), TempBuffer)
			Else
				AddLogEntry(GetMultiString(329), TempBuffer)
			End If
			
			'--- Only Listen for a response if a TimeOut is Specified ---
			If cMsg.TimeOut And Not gCommControl.AbortPending Then
				
				'--- Listen for a response ---
				Status = ReceiveResponse(Temp)
				
				If Not IsNothing(Temp) Then
					If (Temp(15) = 255) Then
						If Not FQueue Is Nothing Then
							If Not (FQueue.IgnoreNewEvents) And cMsg.Name <> "Panel Goodbye" Then
								
								Call DisplayPanelEventForm()
							End If
						End If
					End If
					
					'Convert results to byte array to get returned
					ReDim Data(UBound(Temp))
					For Index = 0 To UBound(Temp)
						Data(Index) = Temp(Index)
					Next 
					msg.Data = VB6.CopyArray(Data)
					
					DebugPrint("Receive: " & DebugConvert(Data, -1, -1, False))
					AddLogEntry(GetMultiString(330), Data)
				End If
				
				If Status = ERR_NAK_RESPONSE Then
					
					BuffLen = BuffLen + 1
					cMsg.RetryCount = cMsg.RetryCount + 1
					If (cMsg.RetryCount <= cMsg.RetryMax) And (BuffLen <= cMsg.RetryMax) Then
						
						'--- Command response was not received succesfully ---
						If Not (gCommControl.AbortPending) Then
							
							
							DebugPrint("Retry " & CStr(cMsg.RetryCount))
							
							System.Threading.Thread.Sleep(iMsgTimeOut * 1000)
							
							cMsg.OutputData = cMsg.OutputBuffer
							Data1 = cMsg.OutputData
							TempBuffer = Data1
							'--- Retry the send operation ---
							GoTo Retry
						End If
					Else
						
						'---We sent it, but they did not receive it
						GoTo SendError
					End If
				ElseIf Status = ERR_CHAR_TIMEOUT Then
					cMsg.RetryCount = cMsg.RetryCount + 1
					If cMsg.RetryCount <= cMsg.RetryMax Then
						
						'--- Command response was not received succesfully ---
						DebugPrint("Retry " & CStr(cMsg.RetryCount))
						cMsg.OutputData = cMsg.OutputBuffer
						Data1 = cMsg.OutputData
						TempBuffer = Data1
						'--- Retry the send operation ---
						GoTo Retry
					Else
						'---We received it, but their could have been an error in communication
						GoTo SendError
					End If
				Else
					If Status Then
						
						cMsg.RetryCount = cMsg.RetryCount + 1
						
						If (cMsg.RetryCount > cMsg.RetryMax) Or (Status = ERR_BUFFERSIZE_OVERFLOW) Then
							
							If cMsg.RetryCount > cMsg.RetryMax Then
								
								sMsg = GetMultiString(331)
								sMsg = ReplaceVariable(sMsg, "MAX", CStr(cMsg.RetryMax))
								AddLogEntry(sMsg)
								'add a new entry for when too many retries are made
							Else
								If Status = ERR_BUFFERSIZE_OVERFLOW Then
									'add a new entry for violating buffer limit
									sMsg = GetMultiString(332)
									sMsg = ReplaceVariable(sMsg, "MAX", CStr(MAX_BUFFER_SIZE))
									AddLogEntry(sMsg)
								End If
							End If
							
							GoTo SendError
						Else
							
							If Not (gCommControl.AbortPending) Then
								
								sMsg = GetMultiString(333)
								sMsg = ReplaceVariable(sMsg, "COUNT", CStr(cMsg.RetryCount))
								AddLogEntry(sMsg)
								
								DebugPrint("Retry " & CStr(cMsg.RetryCount))
								
								cMsg.OutputData = cMsg.OutputBuffer
								
								Data1 = cMsg.OutputData
								TempBuffer = Data1
								
								System.Threading.Thread.Sleep(iMsgTimeOut * 1000)
								
								'--- Retry the send operation ---
								GoTo Retry
							Else
								GoTo SendError
							End If
						End If
					Else
						'No error - everything is ok
						GoTo EndSend
						
					End If
					
				End If
				
			Else
				GoTo ReceiveError
			End If
			
		Else
			GoTo AbortOperation
		End If
		
EndSend: 
SendError: 
		If cMsg.RetryCount > cMsg.RetryMax Then
			If Not IsNothing(Temp) Then
				Select Case Temp(16)
					Case 32
						Err.Raise(ERR_INVALID_MSG_LEN)
						
					Case 33
						Err.Raise(ERR_INVALID_CMD)
						
					Case 34
						Err.Raise(ERR_INVALID_CMD_MOD)
						
					Case 35
						Err.Raise(vbObjectError + 25041)
						
					Case 36
						Err.Raise(ERR_INVALID_PASSCODE)
						
					Case 37
						Err.Raise(ERR_POINT_NOT_BYPASSABLE)
						
					Case 38
						Err.Raise(ERR_INVALID_CRC16_CHK)
						
					Case 39
						Err.Raise(ERR_INVALID_MSG_HEADER)
						
					Case 40
						Err.Raise(ERR_INVALID_SESSION_ID)
						
					Case 41
						Err.Raise(ERR_INVALID_DATA)
						
					Case 42
						Err.Raise(ERR_SETTING_CHIME)
						
					Case Else
						Err.Raise(ERR_NAKSEXCEEDED)
						
				End Select
			Else
				'--- Send attempts exceeded the retry max - FLAG AN ERROR ---
				Err.Raise(ERR_NAKSEXCEEDED)
			End If
		End If
		
ReceiveError: 
		
		
AbortOperation: 
		PanelMsg = GetGUIDObject(msg.OwnerGUID)
		If Not PanelMsg Is Nothing Then
			PanelMsg.ResponseReceived(msg)
		End If
		If Not FQueue Is Nothing Then
			FQueue.ReceiveComplete()
		End If
		SendCmd = 0
		
CleanUp: 
		
		On Error Resume Next
		cModem = Nothing
		PanelMsg = Nothing
		If bErr Then
			gCommControl.Connected = True
			If BuffLen > cMsg.RetryMax Then
				Disconnect(0, 49, 5)
			Else
				Disconnect(0, 50, 5)
			End If
		End If
		cMsg = Nothing 'Releases the message
		
		Exit Function
		
		
ErrorHandler: 
		lErrNumber = Err.Number
		bErr = True
		SendCmd = Err.Number
		gErrObj.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "SendCmd()", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		gErrObj.LogError()
		Resume CleanUp
		
	End Function
	
	'******************************************************************************
	'Name: ReceiveResponse
	'
	'Description:    Listens for a message from the keypad
	'
	'
	'Returns:        0           = no error
	'                EZ200 error = error returned from comm library
	'******************************************************************************
	Public Function ReceiveResponse(ByRef Response As Object) As Integer
		Dim [char] As Byte
		Dim pBuffer As Object
		Dim Status As Integer
		Dim TempBuffer(3) As Byte
		Dim ErrNumber As Integer
		Dim TempChar As Byte
		Dim TempBuffer1() As Byte
		Dim TempBuffer2() As Byte
		Dim Index As Integer
		Dim bErr As Boolean
		Dim DataLen As Short
		Dim cModem As clsModem
		
		On Error GoTo ErrorHandler
		
		cModem = gCommControl
		iMsgTimeOut = 15 ' gGlobalTimeOutSeconds '12  'EventLogTimeOut
		
		'--- Reads Start, Length and LSB of LETM ---
		For Index = 0 To 2
			
			
			Status = cModem.GetCharacter([char], iMsgTimeOut)
			If Status Then
				Err.Raise(ERR_CHAR_TIMEOUT)
			End If
			
			TempBuffer(Index) = [char]
			
		Next 
		
		TempChar = TempBuffer(0) '' Start chr
		'--- Verify Data Start ---
		If TempChar <> 68 Then
			Err.Raise(ERR_BAD_TRANSACTION)
		End If
		
		DataLen = MakeLong(TempBuffer(1), TempBuffer(2))
		'--- Verify Data Len does not exceed MAXIMUM ---
		If DataLen > MAX_BUFFER_SIZE Then
			Err.Raise(ERR_BUFFERSIZE_OVERFLOW)
		End If
		
		'--- Allocate memory for the string being read
		ReDim TempBuffer1(DataLen - 1)
		
		ReDim TempBuffer2(DataLen - 3)
		
		For Index = LBound(TempBuffer) To UBound(TempBuffer)
			TempBuffer1(Index) = TempBuffer(Index)
		Next 
		
		'--- Read the rest of the message ---
		For Index = 3 To DataLen - 1
			
			
			Status = cModem.GetCharacter([char], iMsgTimeOut)
			If Status Then
				Err.Raise(ERR_CHAR_TIMEOUT)
			End If
			
			TempBuffer1(Index) = [char]
		Next 
		
		For Index = 0 To DataLen - 3
			TempBuffer2(Index) = TempBuffer1(Index)
		Next 
		
		gPanelType = ePanelType.pnlEZ300
		If UBound(TempBuffer1) > 42 Then
			If (TempBuffer1(42) = &H82) Or (TempBuffer1(42) = &H77) Or (TempBuffer1(42) = &HA2) Or (TempBuffer1(42) = &HA3) Or (TempBuffer1(42) = &H78) Or (TempBuffer1(42) = &H83) Or (TempBuffer1(42) = &H84) Or (TempBuffer1(42) = &H79) Or (TempBuffer1(42) = &HA0) Or (TempBuffer1(42) = &HA4) Or (TempBuffer1(42) = &HA8) Or (TempBuffer1(42) = &HA7) Or (TempBuffer1(42) = &HA6) Or (TempBuffer1(42) = &HA9) Then
				Select Case TempBuffer1(42)
					Case &H82
						gPanelType = ePanelType.pnl9412GV3_8_1
					Case &H77
						gPanelType = ePanelType.pnl7412GV3_8_1
					Case &HA2
						gPanelType = ePanelType.pnl7212GV3_8_1
					Case &H83
						gPanelType = ePanelType.pnl9412GV4
					Case &H78
						gPanelType = ePanelType.pnl7412GV4
					Case &HA3
						gPanelType = ePanelType.pnl7212GV4
					Case &H84
						gPanelType = ePanelType.pnl9412GV4_V2
					Case &H79
						gPanelType = ePanelType.pnl7412GV4_V2
					Case &HA0
						gPanelType = ePanelType.pnlB4512
					Case &HA4
						gPanelType = ePanelType.pnlB5512
					Case &HA8
						gPanelType = ePanelType.pnlB3512
					Case &HA7
						gPanelType = ePanelType.pnlB9512
					Case &HA6
						gPanelType = ePanelType.pnlB8512
					Case &HA9
						gPanelType = ePanelType.pnlB6512
					Case &HA1
					Case &HA5
				End Select
			ElseIf TempBuffer1(42) = &H2F Then 'EZM
				gPanelType = ePanelType.pnlEZ300
			End If
		End If
		
		If gPanelType = ePanelType.pnlEZ300 Then
			'--- Calculate CRC16 ---
			If (Calc_crc16(TempBuffer2) <> MakeLong(TempBuffer1(DataLen - 2), TempBuffer1(DataLen - 1))) Then
				'--- Data was corrupted ---
				Err.Raise(ERR_INVALIDCHECKSUM)
			End If
		Else
		End If
		
		Response = VB6.CopyArray(TempBuffer1)
		
		If TempBuffer1(14) = ECommands.cmdNAK Then
			'--- Received a negative acknowledgement ---
			Err.Raise(ERR_NAK_RESPONSE)
		End If
		
		ReceiveResponse = 0
		
CleanUp: 
		On Error Resume Next
		cModem = Nothing
		
		Exit Function
		
ErrorHandler: 
		ReceiveResponse = Err.Number
		gErrObj.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ReceiveResponse()", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		gErrObj.LogError()
		Resume CleanUp
	End Function
	
	'Name:           IsValidCommand
	'Description:    Determines if command is valid for this message type
	'Modifications:  8/10/94     First Revision
	Public Function IsValidCommand(ByRef baCommand As Byte) As Boolean
		On Error GoTo ErrorHandler
		IsValidCommand = (baCommand = 2 Or baCommand = 3 Or baCommand = 10)
		
CleanUp: 
		On Error Resume Next
		Exit Function
		
ErrorHandler: 
		gErrObj.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "IsValidCommand()", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		gErrObj.LogError()
		Resume CleanUp
	End Function
	
	'*****************************************************************************
	'Name:           CalculateCheckSum
	'Description:    Calculates the check sum for the specified buffer
	'Returns         0 == Success
	'*****************************************************************************
	Public Function CalculateMsgChecksum(ByRef baRBuff As Object, ByRef lIndex As Integer, ByRef cCalcCheckSum As Byte) As Integer
		Dim lTotal As Integer
		Dim i As Integer
		Dim iSend As Integer
		Dim iRemainder As Integer
		Dim bErr As Boolean
		Dim ErrNumber As Integer
		Dim intVar As Integer
		
		On Error GoTo ErrorHandler
		
		For i = lIndex To UBound(baRBuff) - 1
			lTotal = lTotal + baRBuff(i)
		Next 
		
		iSend = lTotal And 255
		iRemainder = 127 - (iSend Mod 256)
		
		cCalcCheckSum = iRemainder And 255
		
		CalculateMsgChecksum = 0
		
CleanUp: 
		On Error Resume Next
		Exit Function
		
ErrorHandler: 
		CalculateMsgChecksum = Err.Number
		gErrObj.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "CalculateMsgChecksum()", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		gErrObj.LogError()
		Resume CleanUp
		
	End Function
	
	'******************************************************************************
	'Name: WaitForSync
	'
	'Description: Reads characters from the port until three sync characters
	'             (0x77) arrive in a row.
	'             This a sync function to sync the panel and the download stratigy
	'
	'Returns:    0             = no error
	'
	'******************************************************************************
	Public Function WaitForSync() As Integer
		Dim Status As Integer
		Dim Data() As Byte
		Dim NakCode As Short
		Dim cMsg As clsPanelMsg
		Dim InputBuffer As Object
		Dim cModem As clsModem
		Dim [char] As Byte
		Dim NumOfA As Short
		
		On Error GoTo ErrorHandler
		
		iMsgTimeOut = 15 'gGlobalTimeOutSeconds
		
		cModem = gCommControl
		Do 
			
			Status = cModem.GetCharacter([char], iMsgTimeOut)
			If Status Then
				Err.Raise(ERR_WAITSYNC)
			End If
			
			If [char] = 119 Then
				NumOfA = NumOfA + 1
			Else
				NumOfA = 0
			End If
			
		Loop Until NumOfA = 3
		
		'No error - everything is ok
		WaitForSync = 0
		
CleanUp: 
		On Error Resume Next
		cModem = Nothing
		Exit Function
		
ErrorHandler: 
		WaitForSync = Err.Number
		gErrObj.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "WaitForSync()", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		gErrObj.LogError()
		Resume CleanUp
		
	End Function
	
	'******************************************************************************
	'Name: Sendsync
	'
	'Description: Sends the sync character
	'             This a sync function to sync the panel and the download in proc
	'
	'Returns:    0             = no error
	'
	'******************************************************************************
	Public Function Sendsync() As Integer
		Dim Status As Integer
		Dim cModem As clsModem
		
		On Error GoTo ErrorHandler
		
		iMsgTimeOut = 15 '     'gGlobalTimeOutSeconds '4  'EventLogTimeOut
		cModem = gCommControl
		Status = cModem.SetCharacter(iMsgTimeOut)
		If Status Then
			Err.Raise(ERR_WAITSYNC)
		End If
		
		Sendsync = 0 'No error - everything is ok
		
CleanUp: 
		On Error Resume Next
		Exit Function
		
ErrorHandler: 
		Sendsync = Err.Number
		gErrObj.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "GetCharacter()", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		gErrObj.LogError()
		Resume CleanUp
		
	End Function
	
End Module
