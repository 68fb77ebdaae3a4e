Option Strict Off
Option Explicit On

''' <summary>
''' Synchronisation of the panel's 21 configuration blocks (cBlocks) with the parameter file,
''' and the unattended arm. A block is 64 bytes of gPIF.PifContents; its checksum is the CRC16
''' of its bytes and its time stamp in the file is parameter (60, block, 1), twelve hex digits
''' (year - 2000, month, day, hour, minute, second).
''' </summary>
Module modExecFunctions

	Private Const mcMODULE_NAME As String = "modExecFunctions"
	Public Const NUMBER_OF_CBLOCKS As Short = 21
	Public Const CBLOCK_SIZE As Short = 64

	Public Enum eSyncMode
		smCancel = 0
		smRecv = 1
		smSend = 2
		smAutoSync = 3
	End Enum

	' Direction of one block; the same values as eSyncMode's receive and send.
	Public Enum CDFD
		FLOW_RECV = eSyncMode.smRecv
		FLOW_SEND = eSyncMode.smSend
	End Enum

	Public Enum eCBlocks
		WLPARAMS = 8
	End Enum

	Public Enum eMSG_LEN
		ML_CRC = 5
	End Enum

	Public Enum eMsgErr
		eInvalidMsgReply = vbObjectError + 5025
	End Enum

	Public Enum eRPSCustomErrs
		eMsgRetNoData = vbObjectError + 5001
	End Enum

	Private mFileChecksums(NUMBER_OF_CBLOCKS - 1) As Integer
	Private mClockWrittenFor As Object

	' First call for a sync form: writes the panel's UTC offset, whose reply writes the clock and
	' calls back here. Second call: asks the panel's total CRC. Returns 0 or the error number.
	Public Function CheckPanelSyncronization(ByVal frm As frmPanelSyncro) As Integer
		If mClockWrittenFor Is frm Then
			CheckPanelSyncronization = SMReqTotalCRC(frm, 10, False)
		Else
			mClockWrittenFor = frm
			CheckPanelSyncronization = SMPutPanelMinUTC(TimeZoneInfo.Local.GetUtcOffset(Now).TotalMinutes, frm, 10, False)
		End If
	End Function

	Public Function CompareCRC(ByRef bDifferent As Boolean, ByVal vReserved As Object) As Integer
		bDifferent = (gPanelCRC <> Calc_crc16(gPIF.PifContents))
		CompareCRC = 0
	End Function

	Public Sub CalCBlockChecksums()
		Dim i As Short
		gDatabyte = gPIF.PifContents
		For i = 0 To NUMBER_OF_CBLOCKS - 1
			mFileChecksums(i) = Calc_crc16(GetCBlockArray(i, 0))
		Next i
	End Sub

	' gChkDiff(i) is True where block i of the file differs from the panel's.
	Public Function CompareCBlockChksums(ByVal frm As Object, ByVal bReserved As Boolean) As Integer
		Dim i As Short
		CalCBlockChecksums()
		For i = 0 To NUMBER_OF_CBLOCKS - 1
			gChkDiff(i) = (mFileChecksums(i) <> gCBlockChk_Panel(i))
		Next i
		CompareCBlockChksums = 0
	End Function

	' The newer copy wins: the panel's (FLOW_RECV) when it is newer or as new, the file's
	' (FLOW_SEND) when the file's is newer.
	Public Function CompareTimestamps(ByVal i As Short) As Integer
		Dim vFile As Object = ""
		gPIF.GetParam(60, i, 1, vFile)
		If String.CompareOrdinal(CStr(vFile), PanelTimestamp(i)) > 0 Then
			CompareTimestamps = CDFD.FLOW_SEND
		Else
			CompareTimestamps = CDFD.FLOW_RECV
		End If
	End Function

	' Block i's time stamp from the panel as twelve hex digits; gCBlockTmp_Panel holds the bytes
	' as hex text or as numbers.
	Private Function PanelTimestamp(ByVal i As Short) As String
		Dim j As Short
		PanelTimestamp = ""
		For j = 0 To 5
			If TypeOf gCBlockTmp_Panel(6 * i + j) Is String Then
				PanelTimestamp &= gCBlockTmp_Panel(6 * i + j)
			Else
				PanelTimestamp &= Right("0" & Hex(gCBlockTmp_Panel(6 * i + j)), 2)
			End If
		Next j
	End Function

	' The block numbers, with their count as the last element.
	Public Sub ItemPrep(ByRef Items As Object, ByVal v1 As Object, ByVal v2 As Object, ByVal v3 As Object)
		Dim i As Short
		Dim aItems(NUMBER_OF_CBLOCKS) As Object
		For i = 0 To NUMBER_OF_CBLOCKS - 1
			aItems(i) = i
		Next i
		aItems(NUMBER_OF_CBLOCKS) = NUMBER_OF_CBLOCKS
		Items = aItems
	End Sub

	' Asks the panel for the blocks that hold wireless devices; the sync decision waits for the
	' reply of the last one.
	Public Function ValidateWirelessInformation(ByVal frm As frmPanelSyncro) As Integer
		Dim iCBlock As Short
		For Each iCBlock In New Short() {0, 8, 9, 14, 15}
			ValidateWirelessInformation = SMGetWirelessData(iCBlock, frm, 10, False)
			If ValidateWirelessInformation <> 0 Then Exit Function
			gWirelessCBlock = CStr(iCBlock)
		Next
	End Function

	' Moves every block that has a direction, with a progress window that gets the replies. Run
	' unattended, the window is not shown, so the checksum check that ends it is queued here.
	Public Function PerformPanelSyncronization() As Integer
		Dim frm As frmWorkInProgress
		Dim i As Short
		On Error GoTo PROC_ERR

		gUpdateMode = gFlowDirection
		frm = New frmWorkInProgress
		frm.Display(gUpdateMode)
		For i = 0 To NUMBER_OF_CBLOCKS - 1
			If gDataFlowDirection(i) = CDFD.FLOW_RECV Then
				If SMReqCBlock(i, frm, 10, False) <> 0 Then Err.Raise(eMsgErr.eInvalidMsgReply)
			ElseIf gDataFlowDirection(i) = CDFD.FLOW_SEND Then
				If SMWriteCBlock(i, GetCBlockArray(i, 0), frm, 10, False) <> 0 Then Err.Raise(eMsgErr.eInvalidMsgReply)
			End If
		Next i
		If gUnattendedMode Then SMGetChksmsTmp(frm, 5, False)
		PerformPanelSyncronization = 0
		Exit Function

PROC_ERR:
		PerformPanelSyncronization = Err.Number
		With gErrObj
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "PerformPanelSyncronization()", "", 0, "", "", gWarningLevel, "")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		Disconnect(0, 50, 5)
	End Function

	Public Function GetCBlockArray(ByVal iCBlock As Short, ByVal lReserved As Integer) As Object
		Dim baBlock(CBLOCK_SIZE - 1) As Byte
		Array.Copy(CType(gPIF.PifContents, Byte()), iCBlock * CBLOCK_SIZE, baBlock, 0, CBLOCK_SIZE)
		GetCBlockArray = baBlock
	End Function

	' Puts the block of a "Request cBlock" reply into the file, with the panel's time stamp.
	Public Sub InsertResponse(ByVal RecvData As Object, ByVal iCBlock As Short)
		Dim baContents() As Byte = gPIF.PifContents
		Array.Copy(CType(RecvData, Byte()), 22, baContents, iCBlock * CBLOCK_SIZE, CBLOCK_SIZE)
		gPIF.PifContents = baContents
		gPIF.SetParam(60, iCBlock, 1, PanelTimestamp(iCBlock))
	End Sub

	Public Function GetConfigurationData(ByVal lReserved As Integer, ByVal frm As Object) As Integer
		CalCBlockChecksums()
		GetConfigurationData = 0
	End Function

	' iArmState: 1 away, 2 stay, 3 off; frmUOMArm gets the reply.
	Public Function UnattendedArmStartup(ByVal frm As frmUOMArm, ByVal iArmState As Short, ByVal iTimeOut As Short) As Integer
		UnattendedArmStartup = SMArm(iArmState, frm, iTimeOut, False)
	End Function

End Module
