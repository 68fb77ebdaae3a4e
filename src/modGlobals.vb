Option Strict Off
Option Explicit On

''' <summary>
''' Session state shared by every class and form of the component, and the helpers that act on
''' it: strings, logging, the GUID registry, callbacks to the host and the end of a session.
''' </summary>
Module modGlobals

	Private Const mcMODULE_NAME As String = "modGlobals"

	Public Enum eMsgType
		mtSDI
	End Enum

	' Panel types reported by the serial path; the values are the host's panel type numbers.
	Public Enum ePanelType
		pnlEZ300 = 59
		pnl9412GV3_8_1 = 66
		pnl7412GV3_8_1 = 67
		pnl7212GV3_8_1 = 68
		pnl9412GV4 = 69
		pnl7412GV4 = 70
		pnl7212GV4 = 71
		pnl9412GV4_V2 = 72
		pnl7412GV4_V2 = 73
		pnlB5512 = 74
		pnlB4512 = 75
		pnlB3512 = 76
		pnlB9512 = 77
		pnlB8512 = 78
		pnlB6512 = 82
	End Enum

	Public Const gEC_NO_ERROR As Integer = 0

	' Error handling and logging
	Public gErrObj As NET_ErrorObject.clsErrorObject
	Public gWarningLevel As Object
	Public lErrNumber As Integer
	Public gLog As clsSessionLog
	Public gIntDiagsLog As Object

	' Host, settings and forms
	Public ClientCallback As Object
	Public gSettings As ICommSettings
	Public gPIF As IPifDef
	Public gPanelGUID As String
	Public gRPSInstalledPath As String
	Public gUnattendedMode As Boolean
	Public LORRATRAActions As IDSComm.eUnattendedActions
	Public gCommControl As _IControlType
	Public FQueue As MsgQ.frmMsgQueue
	Public FComm As frmCommInterface
	Public Fsync As frmPanelSyncro
	Public FHistory As frmHistory
	Public FUOMArm As frmUOMArm
	Public FDateTime As frmDateTime
	Public FDiag As frmDiag
	Public gUnattendedControl As AxMSCommLib.AxMSComm
	Public App_Icon As String
	Public vUserResponse As Object

	' Session and protocol state
	Public gPassCode As String
	Public gTwoFish As Boolean
	Public gTransactionID As Integer
	Public gSessionId As Integer
	Public gSeqNum As Integer
	Public key1 As Object
	Public key2 As Object
	Public gAutoSync As Boolean
	Public gAck1 As Short
	Public gAck2 As Short
	Public gRingCount As Short
	Public gCallBackTime As Integer
	Public gbRinging As Boolean
	Public gbIs7400Panel As Boolean
	Public gbIs7400PanelBaud As Boolean
	Public bModemdial As Boolean
	Public gValidIp As String
	Public gPortInitlized As Boolean
	Public gEnableRP As Boolean
	Public gIgnoreCallBack As Boolean
	Public gPanelType As ePanelType
	Public gPnlRevision As String
	Public panel_DST As Short
	Public pMFU As Object
	Public bFirstSession As Boolean
	Public bFirstSessionHistory As Boolean
	Public count As Integer

	' Details of a panel calling home
	Public UPanelIP As String
	Public UPortIP As String
	Public UAcctNoNet As String
	Public UPhone As String
	Public UIP As String
	Public UIPCRC As String
	Public UPort As String
	Public Transfercontrol As Integer

	' Panel synchronisation
	Public gChkDiff(20) As Boolean
	Public gDataFlowDirection(20) As Integer
	Public gFlowDirection As eSyncMode
	Public gMode As eSyncMode
	Public gUpdateMode As eSyncMode
	Public gCBlockChk_Panel(20) As Integer
	Public gCBlockTmp_Panel(126) As Object
	Public gPanelCRC As Integer
	Public gWirelessData As String
	Public gWirelessCBlock As String
	Public gDatabyte() As Byte
	Public gDataSent As Boolean

	Private mMultiString As NET_MultiString.MultiString
	Private mGUIDObjects As New Dictionary(Of String, Object)

	' Runs for every new clsCommunication: a new instance starts attended, with fresh error
	' handling, until CommStartup or DoUnattended makes it unattended.
	Public Sub InitApplicationVariables()
		gErrObj = New NET_ErrorObject.clsErrorObject
		gWarningLevel = 0
		gRPSInstalledPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
		App_Icon = System.IO.Path.Combine(gRPSInstalledPath, "App.ico")
		gCallBackTime = 60
		gEnableRP = True
		gIgnoreCallBack = False
		gbIs7400Panel = False
		gUnattendedMode = False
		gWirelessData = CStr(False)
		gWirelessCBlock = CStr(eCBlocks.WLPARAMS)
		If mMultiString Is Nothing Then mMultiString = New NET_MultiString.MultiString
	End Sub

	Public Function GetMultiString(ByVal lStringId As Integer) As String
		GetMultiString = mMultiString.GetMultiString(lStringId)
	End Function

	' Fills the placeholder %TOKEN% of a string from the string table.
	Public Function ReplaceVariable(ByVal sText As String, ByVal sToken As String, ByVal sValue As String) As String
		ReplaceVariable = Replace(sText, "%" & sToken & "%", sValue)
	End Function

	Public Sub DebugPrint(ByVal sText As String)
		System.Diagnostics.Debug.WriteLine(sText)
	End Sub

	' Hex dump of a byte array, e.g. "44 00 18".
	Public Function DebugConvert(ByVal Data As Object, ByVal lStart As Integer, ByVal lEnd As Integer, ByVal bText As Boolean) As String
		Dim i As Integer
		Dim sOut As New System.Text.StringBuilder
		If IsNothing(Data) Then Return ""
		If lStart < 0 Then lStart = 0
		If lEnd < 0 Then lEnd = UBound(Data)
		For i = lStart To lEnd
			sOut.Append(Right("0" & Hex(Data(i)), 2) & " ")
		Next i
		DebugConvert = sOut.ToString().TrimEnd()
	End Function

	Public Sub AddLogEntry(ByVal sText As String, Optional ByVal Data As Object = Nothing)
		If Not gLog Is Nothing Then gLog.LogEntry(sText, Data)
	End Sub

	Public Function ReadFromRegistry(ByVal sApp As String, ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String) As String
		ReadFromRegistry = GetSetting(sApp, sSection, sKey, sDefault)
	End Function

	' Rewrites a host name to the dotted address that replies are compared with.
	Public Sub ConvertDNSToIP(ByRef sHost As String)
		Dim pIP As System.Net.IPAddress = Nothing
		If sHost = "" Or System.Net.IPAddress.TryParse(sHost, pIP) Then Exit Sub
		For Each pIP In System.Net.Dns.GetHostAddresses(sHost)
			If pIP.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
				sHost = pIP.ToString()
				Exit Sub
			End If
		Next
	End Sub

	Public Sub AddGUIDObject(ByVal obj As Object)
		Dim sGUID As String = System.Guid.NewGuid().ToString()
		obj.szGUID = sGUID
		SyncLock mGUIDObjects
			mGUIDObjects(sGUID) = obj
		End SyncLock
	End Sub

	Public Function GetGUIDObject(ByVal sGUID As String) As Object
		GetGUIDObject = Nothing
		If sGUID Is Nothing Then Exit Function
		SyncLock mGUIDObjects
			mGUIDObjects.TryGetValue(sGUID, GetGUIDObject)
		End SyncLock
	End Function

	Public Sub RemoveGUIDObject(ByVal sGUID As String)
		If sGUID Is Nothing Then Exit Sub
		SyncLock mGUIDObjects
			mGUIDObjects.Remove(sGUID)
		End SyncLock
	End Sub

	Public Sub MakeCallback(ByVal sName As String, Optional ByVal vParam1 As Object = Nothing, Optional ByVal vParam2 As Object = Nothing)
		If Not ClientCallback Is Nothing Then ClientCallback.MakeCallback(sName, vParam1, vParam2)
	End Sub

	Public Sub DSCommEvent(ByVal eCode As IDSComm.eEventCodes, ByVal vData As Object, ByVal sText As String)
		If Not ClientCallback Is Nothing Then ClientCallback.DSCommEvent(eCode, vData, sText)
	End Sub

	' Ends the session once: queued work is dropped, the panel is told goodbye while the line is
	' up, the line is closed, the comm class ends (its sockets, ports and log close) and the host
	' hears EventDisconnected with the reason (iOffset).
	Public Sub Disconnect(ByVal iBase As Short, ByVal iOffset As Short, ByVal iComponent As Short)
		On Error Resume Next
		If gCommControl Is Nothing Or FQueue Is Nothing Then Exit Sub
		If FQueue.Disconnecting Then Exit Sub
		FQueue.Disconnecting = True
		FQueue.HeartbeatEnabled(False)
		FQueue.DiagRefreshEnabled(False)
		FQueue.AbortQueuedMsgOwnedBy(Nothing)
		If gCommControl.Connected Then SMEndSession(0, 0, FQueue, 0, False)
		gCommControl.ControlDisconnect(Nothing, True)
		gCommControl.Connected = False
		gCommControl.CallFinalizeMethod()
		DSCommEvent(IDSComm.eEventCodes.EventDisconnected, iOffset, CStr(iBase))
	End Sub

	Public Sub set_top_most(ByVal frm As System.Windows.Forms.Form, ByVal bTopMost As Object)
		frm.TopMost = CBool(bTopMost)
	End Sub

	Public Function HandleMessaging(ByVal sCaption As String, ByVal eStyle As MsgBoxStyle, ByVal sText As String) As Object
		Dim frm As New frmGeneralMessageBox
		frm.Text = sCaption
		frm.Label1.Text = sText
		frm.ShowDialog()
		HandleMessaging = vUserResponse
	End Function

	' One ICMP echo; returns 0 when the host answered, with the outcome in sMsg.
	Public Function SendEcho(ByVal sIP As String, ByVal iSize As Integer, ByVal iTimeOut As Integer, ByRef sMsg As String) As Integer
		Dim oReply As System.Net.NetworkInformation.PingReply
		On Error GoTo PROC_ERR
		oReply = New System.Net.NetworkInformation.Ping().Send(sIP, iTimeOut * 1000, New Byte(iSize - 1) {})
		sMsg = sIP & ": " & oReply.Status.ToString() & " " & oReply.RoundtripTime & " ms"
		SendEcho = IIf(oReply.Status = System.Net.NetworkInformation.IPStatus.Success, 0, 1)
		Exit Function
PROC_ERR:
		sMsg = sIP & ": " & Err.Description
		SendEcho = Err.Number
	End Function

	' A new message queue for a new session.
	Public Sub InitQueue()
		If Not FQueue Is Nothing Then FQueue.Dispose()
		FQueue = New MsgQ.frmMsgQueue
	End Sub

	' Clears what the last panel that called in left behind.
	Public Sub InitImmediate()
		Transfercontrol = 0
		UPanelIP = "" : UPortIP = "" : UAcctNoNet = "" : UPhone = "" : UIP = "" : UIPCRC = "" : UPort = ""
	End Sub

	' The panel has events waiting: show (or, unattended, log) those since the last arm.
	Public Sub DisplayPanelEventForm()
		Dim frm As New frmHistory
		frm.optCurrent.Checked = True
		frm.Display()
	End Sub

End Module
