Option Strict Off
Option Explicit On

Imports NET_RpsTLB.modPublicDeclares
Imports NET_RpsTLB.modComDeclares
Imports NET_RpsTLB.modConnIfDeclares
Imports NET_RpsTLB.modPollerDeclares
Imports NET_RpsTLB.SDIHeaders
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports BoschPanel

Partial Friend Class clsNetwork
	Implements _IControlType
	
	Private Const mcMODULE_NAME As String = "clsNetwork"
	Private Const MAX_BUFFER_SIZE As Integer = 65535
    ''' <summary>
    ''' Socket used when gSettings.iUnattended is not 1. It is taken from FQueue.Socket at
    ''' construction, and its OnReceive events go to CommControl_Receive.
    ''' </summary>
    Public WithEvents CommControl As BoschPanel.Network
    ''' <summary>
    ''' Socket used when gSettings.iUnattended is 1. It is created and opened on
    ''' gSettings.sRemotePort at construction, and its OnReceive events go to
    ''' PI_CommControl_ReceiveEvent.
    ''' </summary>
    Public WithEvents PI_CommControl As BoschPanel.Network
    ''' <summary>
    ''' SendData writes this before each send. CommControl_Receive drops any datagram whose sender
    ''' address differs from it, so nothing is forwarded until the first send has set it.
    ''' </summary>
    Public RemoteHost As String
	Public RemotePort As String
	
	'-----------------------------------------------------------------------------------
	' Variables used for Tx->Rx protocol encapsulation
	'-----------------------------------------------------------------------------------
	Public SeqNum As Short
	Public SeqNumIn As Short
	Public SeqNumOut As Short
	Public NetResponded As Boolean
	''' <summary>
	''' Set together with NetCallBackTime by the NetCallBack setter, which also resets
	''' m_lTimeoutSeconds to 15.
	''' </summary>
	Public NetCallBackIgnore As Boolean
	Public NetCallBackTime As Date
	''' <summary>
	''' Connect sets this True and Answer sets it False.
	''' </summary>
	Public Connecting As Boolean
	
	''' <summary>
	''' Raw bytes of the current received packet. The InBuffer setter fills it from DataReceived,
	''' ReceiveResponse parses it, and ReceiveResponse erases it on exit, so each packet is parsed
	''' once.
	''' </summary>
	Private NetBuffer() As Byte
	Private m_iGoodbyeOption As Short
	Private m_lTimeoutSeconds As Integer
	''' <summary>
	''' Copied from gSettings.sEncryptionKey at construction. It is the key passed to EncryptData in
	''' SendData and to DecryptData on receive.
	''' </summary>
	Private m_sEncryptionKey As String
	
	Private m_sName As String
	Private m_bRemote As Boolean
	Private m_bCallbackSet As Boolean
	Private m_bConnected As Boolean
	Private m_bAbortPending As Boolean
	Private m_bAbortWorkInProgress As Boolean
	Private iMsgTimeOut As Short
	
	''' <summary>
	''' Number of resends for the current command. ProcessReceive adds one per failed reply and
	''' zeroes it, together with m_iNoOfNacks, after a good reply.
	''' </summary>
	Private m_iRetryCount As Short
	
	''' <summary>
	''' Counts NAK replies for the current command. SendData compares it with the panel's RetryMax
	''' and DataReceived compares it with MAX_NACK to choose the Disconnect code on error.
	''' </summary>
	Private m_iNoOfNacks As Short
	Private Const MAX_NACK As Short = 5
    ''' <summary>
    ''' Set after the local-connection probe is sent for panel types 74 to 76. The next datagram
    ''' matching PIComm_IP and PIComm_Port is then handled as the probe's reply instead of as panel
    ''' data.
    ''' </summary>
    Dim IsLocalconnRequest As Boolean
    Dim PIComm_IP As String
    Dim PIComm_Port As Integer
    ''' <summary>
    ''' Closes only the socket that matches the current gSettings.iUnattended mode. Unlike the other
    ''' interface methods, a failure here is logged without a message box.
    ''' </summary>
    Private Function _IControlType_ControlDisconnect(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlDisconnect

        On Error GoTo PROC_ERR

        ' The flag is cleared before Close, so it is already False even if Close raises and the
        ' handler takes over.
        m_bConnected = False
        If gSettings.iUnattended = 1 Then
            PI_CommControl.Close()
        Else
            CommControl.Close()
        End If

PROC_EXIT:
        On Error Resume Next
        Exit Function

PROC_ERR:
        _IControlType_ControlDisconnect = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ControlDisconnect()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume PROC_EXIT
        Resume
    End Function
	
	
	''' <summary>
	''' Waits for the panel through SMWaitCommand. Any non-zero result is turned into an error so
	''' the shared handler logs it, shows it when not unattended, and returns its number.
	''' </summary>
	Private Function _IControlType_ControlRinging(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlRinging
		On Error GoTo PROC_ERR
		
		m_bConnected = False
		
		Dim iRet As Integer
        iRet = SMWaitCommand(frm, 10, False)
		If iRet Then
			Err.Raise(vbObjectError + 5001, , , , )
		End If
		
		_IControlType_ControlRinging = 0
PROC_EXIT: 
		On Error Resume Next
		Exit Function
		
PROC_ERR: 
		_IControlType_ControlRinging = Err.Number
		With gErrObj
			.Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ControlRinging()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            If gUnattendedMode = False Then .MsgBox_Renamed()
			.LogError()
		End With
		Resume PROC_EXIT
	End Function
	
    Public Function Ping(ByRef numTimes As Short, ByRef frm As frmCommInterface) As Integer
        On Error GoTo PROC_ERR

        Dim iRet As Integer
        Dim sStatus As String
        sStatus = GetMultiString(1457)
        sStatus = ReplaceVariable(sStatus, "DATA", CStr(PingStr))
        frm.AddStatus(sStatus)

        ' Runs the same challenge exchange as Connect after posting status text 1457, with its
        ' DATA placeholder replaced by PingStr.
        iRet = SMGetChallenge(frm, 10, False)
        If iRet Then
            Err.Raise(vbObjectError + 5001, , , , )
        End If

        Ping = 0
PROC_EXIT:
        On Error Resume Next
        Exit Function

PROC_ERR:
        Ping = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Ping()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            If gUnattendedMode = False Then .MsgBox_Renamed()
            .LogError()
        End With
        Resume PROC_EXIT
    End Function
    ''' <summary>
    ''' Starts a session by requesting a challenge through SMGetChallenge. Status text 1458 is shown
    ''' only when bDisplay is True and a form was passed.
    ''' </summary>
    Private Function _IControlType_Connect(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.Connect
        On Error GoTo PROC_ERR

        ' Left True even if the challenge fails; only Answer clears it in this class.
        Connecting = True
        Dim iRet As Integer

        If bDisplay And Not (frm Is Nothing) Then
            frm.AddStatus(GetMultiString(1458))
        End If

        iRet = SMGetChallenge(frm, 10, False)
        If iRet Then
            Err.Raise(vbObjectError + 5001, , , , )
        End If

        _IControlType_Connect = 0
PROC_EXIT:
        On Error Resume Next
        Exit Function

PROC_ERR:
        _IControlType_Connect = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Connect()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            If gUnattendedMode = False Then .MsgBox_Renamed()
            .LogError()
        End With
        Resume PROC_EXIT
    End Function
	
	'Port Initialization --------------------------------------------------------------
	Private Function _IControlType_PortPrep(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.PortPrep
		' Returns success without touching either socket.
		Return 0
	End Function
	
	Private Function _IControlType_ControlInitialize(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlInitialize
		' Returns success without any setup work.
		Return 0
	End Function
	
	''' <summary>
	''' Clears both Connecting and m_bConnected, then passes a three-character command, converted to
	''' bytes, to SMNullCommand. A non-zero result is logged but no message box is shown.
	''' </summary>
	Private Function _IControlType_Answer(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.Answer
		On Error GoTo PROC_ERR
		
		Connecting = False
		m_bConnected = False
		
		Dim Buffer As Byte()
		StringToByte("ATA", Buffer)
		
		Dim iRet As Integer
        iRet = SMNullCommand(Buffer, frm, 10, False)
		If iRet Then
			Err.Raise(vbObjectError + 5001, , , , )
		End If
		
		_IControlType_Answer = 0
PROC_EXIT: 
		On Error Resume Next
		Exit Function
		
PROC_ERR: 
		_IControlType_Answer = Err.Number
		With gErrObj
			.Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Answer()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
		End With
		
		Resume PROC_EXIT
	End Function
	
	''' <summary>
	''' Logs, optionally encrypts, and sends one message to the panel. Then it either arms the queue
	''' timeout to wait for a reply, or completes the message at once when the panel has no timeout
	''' or an abort is pending.
	''' </summary>
	Private Function _IControlType_SendData(ByRef msg As clsMessage) As Integer Implements _IControlType.SendData
		On Error GoTo PROC_ERR
		
		Dim objPanelFromGUID As clsPanelMsg
		' The panel object found by the message's ClientGUID supplies MsgType, TimeOut and
		' RetryMax for the rest of this method.
		objPanelFromGUID = GetGUIDObject(msg.ClientGUID)
		
        Dim objOwner As Object
        Dim sName As String
        Dim baData() As Byte
        Dim baMsgData() As Byte
		Dim bError As Boolean
		bError = False
		
		sName = msg.Name
		baMsgData = msg.Data
		
		DebugPrint("Sending: " & DebugConvert(baMsgData, -1, -1, False))
		
		' SDI messages are logged under label 328 and all other message types under label 329.
		If objPanelFromGUID.MsgType = eMsgType.mtSDI Then
            AddLogEntry(GetMultiString(328), baMsgData)
        Else
            AddLogEntry(GetMultiString(329), baMsgData)
		End If
		
		'Create a copy of msg.data called baData
		'   because Encrypt modifies the output buffer
		ReDim baData(UBound(baMsgData))
		Dim X As Short
        For X = 0 To UBound(baData)
            baData(X) = baMsgData(X)
        Next X

        Dim baEncryptedData As Object
        ' With gTwoFish on, the copy goes through EncryptData; otherwise an unencrypted copy of
        ' the same bytes is sent.
        If gTwoFish Then
            DebugPrint("Low Encryption: " & DebugConvert(baData, -1, -1, False))
            baEncryptedData = EncryptData(baData, m_sEncryptionKey)
            DebugPrint("High Encryption: " & DebugConvert(baEncryptedData, -1, -1, False))
        Else
			baEncryptedData = CopyArray(baData)
		End If

        Application.DoEvents()
        ' In unattended mode the target is UPanelIP and UPortIP, which PI_CommControl_ReceiveEvent
        ' records from the panel's last 0xCC packet. Otherwise the target comes from gSettings.
        If gSettings.iUnattended = 1 Then
            Me.RemoteHost = UPanelIP
            Me.RemotePort = UPortIP
            ' CStr(CInt(...)) normalises the port text, so " 3000" becomes "3000". A non-numeric
            ' port raises an error, and the error path then disconnects.
            PI_CommControl.Send(baEncryptedData, Me.RemoteHost, CStr(CInt(RemotePort)), 0, True)
        Else
            Me.RemoteHost = gSettings.sRemoteHost
            Me.RemotePort = gSettings.sRemotePort
            CommControl.Send(baEncryptedData, Me.RemoteHost, CStr(CInt(RemotePort)), 0, True)
        End If
        DebugPrint("Send: " & DebugConvert(baEncryptedData, -1, -1, False))

        ' A non-zero panel TimeOut means a reply is expected, so the queue timeout is armed and
        ' ProcessReceive disarms it. Otherwise the owner is handed the sent message as its
        ' response and the queue is told the receive is complete.
        If Not (FQueue Is Nothing) Then
            If objPanelFromGUID.TimeOut <> 0 And Not (m_bAbortPending) Then
                FQueue.TimeoutEnabled(True)
            Else
                FQueue.TimeoutEnabled(False)
                objOwner = GetGUIDObject(msg.OwnerGUID)
                If Not (objOwner Is Nothing) Then
                    objOwner.ResponseReceived(msg)
                End If
                ' FQueue is checked again because ResponseReceived may have run code that released
                ' it.
                If Not (FQueue Is Nothing) Then
                    FQueue.ReceiveComplete()
                End If
            End If
        End If

        _IControlType_SendData = 0

PROC_EXIT:
        On Error Resume Next

        ' Only the error path sets bError. The second Disconnect argument is 49 once NAKs exceed
        ' the panel's RetryMax, and 50 otherwise.
        If bError = True Then
            If m_iNoOfNacks > objPanelFromGUID.RetryMax Then
                Disconnect(0, 49, 5)
            Else
                Disconnect(0, 50, 5)
            End If
        End If
        objPanelFromGUID = Nothing
        objOwner = Nothing
        Exit Function

PROC_ERR:

        lErrNumber = Err.Number
        bError = True
        _IControlType_SendData = (Err.Number)
        Dim lLineNo As Short : lLineNo = (Erl())
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "SendData()", "", 0, "", "", gWarningLevel, "")
            .AddlText = "Line = " & lLineNo & "; Panel GUID = " & gPanelGUID & "; Msg Name = " & sName
            .LogError()
            .Clear()
        End With
        Resume PROC_EXIT
        Resume
    End Function

    ''' <summary>
    ''' Handles a reply placed in NetBuffer. ReceiveResponse validates and decodes it into msg.Data.
    ''' A failed reply is resent, rebuilt from the panel's OutputData with a new transaction ID,
    ''' hash bytes, XOR key and CRC. NAKs that outlast RetryMax become specific errors.
    ''' </summary>
    Private Function ProcessReceive(ByRef msg As clsMessage) As Integer
        On Error GoTo PROC_ERR

        If Not (FQueue Is Nothing) Then
            ' A reply has arrived, so the timeout armed by SendData is switched off before
            ' anything else.
            FQueue.TimeoutEnabled(False)
        End If

        Dim iRet As Integer
        Dim objPanel As clsPanelMsg
        objPanel = GetGUIDObject(msg.ClientGUID)

        ' Without a panel object iRet stays 0, so the reply counts as good and both counters are
        ' reset.
        If Not (objPanel Is Nothing) Then
            iRet = ReceiveResponse(msg)
        End If
        Dim objDataTemp As Object
        objDataTemp = msg.Data

        Dim ctr As Short
        Dim sTemp As String
        Dim crc As Integer
        Dim bytedata() As Byte

        ' msg.Data now holds the decoded bytes from ReceiveResponse. They are copied into a byte
        ' array for logging under label 330.
        If Not IsNothing(objDataTemp) Then
            ReDim bytedata(UBound(objDataTemp))
            For ctr = 0 To UBound(objDataTemp)
                bytedata(ctr) = objDataTemp(ctr)
            Next
            msg.Data = CopyArray(bytedata)
            DebugPrint("Received: " & DebugConvert(bytedata, -1, -1, False))
            AddLogEntry(GetMultiString(330), bytedata)
        End If

        If iRet Then
            'Retry the command
            Dim newmsg1 As clsMessage
            Dim newbytedata() As Byte

            Dim length1 As Byte

            Dim bytedatawithoutcrc() As Byte
            Dim panelpasscode As Short
            Dim xorkey As Byte
            Dim crclolead As Byte
            Dim crchilead As Byte

            newmsg1 = msg
            ' Every failed reply counts as a retry, whether it was a NAK or some other failure.
            m_iRetryCount = m_iRetryCount + 1

            If iRet = HANGUP_CALLBACK Then
                'case no response is detected.
                objPanel.CallBackFlag = True

            ElseIf iRet = ERR_NAK_RESPONSE Then
                'case a NACK is detected.

                m_iNoOfNacks = m_iNoOfNacks + 1
                ' panel has refused because add to Queue has failed
                If (objDataTemp(16) = &H2F) Then
                    ' Byte 16 of the decoded reply equal to 0x2F ends the command at once, without
                    ' using any remaining retries.
                    Err.Raise(ERR_ACCESS_DENIED)
                End If

                ' resend if there is more retries
                If m_iRetryCount <= objPanel.RetryMax And m_iNoOfNacks <= objPanel.RetryMax Then

                    ' Before a resend the code pauses for the number of seconds read from
                    ' parameter 55, except when byte 16 is 0x2D, which is resent without delay.
                    If objDataTemp(16) <> &H2D Then
                        DebugPrint("Retry " & m_iRetryCount)
                        gPIF.GetParam(55, 0, 5, iMsgTimeOut)
                        System.Threading.Thread.Sleep(iMsgTimeOut * 1000)
                    End If

                    ' The resend starts from the panel's stored OutputData rather than from the
                    ' reply. The copy is then edited in place.
                    newmsg1.Data = CopyArray(objPanel.OutputData)
                    ReDim newbytedata(UBound(newmsg1.Data))
                    newbytedata = newmsg1.Data

                    ' A fresh transaction ID goes into byte 13. ReceiveResponse on the panel side
                    ' of the exchange derives its XOR key from this same byte.
                    gTransactionID = gTransactionID + 1
                    newbytedata(13) = gTransactionID

                    ' The reply's bytes 18 and 19 are kept in key1 and key2 before the new values
                    ' are written.
                    key1 = Val(bytedata(18))
                    key2 = Val(bytedata(19))
                    ' Bytes 18 and 19 are recomputed from OutputData byte 2 and the new
                    ' transaction ID, with the last argument choosing which of the two values
                    ' HashAlgo returns.
                    newbytedata(18) = HashAlgo(objPanel.OutputData(2), gTransactionID, 1)
                    newbytedata(19) = HashAlgo(objPanel.OutputData(2), gTransactionID, 2)

                    ' Example: a pass code ending in "1A" gives 26. With transaction ID 13 the key
                    ' is (13 + 26) And &HFF = 39, and the And keeps sums above 255 within one
                    ' byte.
                    panelpasscode = Val("&H" & Right(gPassCode, 2))
                    xorkey = (gTransactionID + panelpasscode) And &HFF

                    ' length1 is a Byte, so the message length on this path must fit in 0 to 255.
                    length1 = UBound(newmsg1.Data) + 1

                    ' Bytes 14 through length-3 are XOR-encoded; the header and the two CRC bytes
                    ' are left as they are. This is the same range ReceiveResponse decodes.
                    ReDim bytedatawithoutcrc(length1 - 3)
                    For ctr = 14 To UBound(bytedatawithoutcrc)
                        newbytedata(ctr) = newbytedata(ctr) Xor xorkey
                    Next
                    newmsg1.Data = newbytedata

                    ' The CRC covers every byte except the last two, taken after XOR encoding, so
                    ' it matches what ReceiveResponse checks on the raw packet.
                    For ctr = 0 To UBound(bytedatawithoutcrc)
                        bytedatawithoutcrc(ctr) = newmsg1.Data(ctr)
                    Next

                    'calculate the CRC
                    crc = Calc_crc16(bytedatawithoutcrc)

                    'put the CRC in the message
                    crchilead = HiByte(crc)
                    ' The high byte goes second to last and the low byte goes last.
                    ' ReceiveResponse reads them in that order with MakeLong.
                    crclolead = LoByte(crc)
                    newbytedata(length1 - 2) = crchilead
                    newbytedata(length1 - 1) = crclolead

                    newmsg1.Data = newbytedata
                    ' The rebuilt message goes out through the global gCommControl. msg.Data is
                    ' updated so the caller sees the bytes that were actually sent.
                    gCommControl.SendData(newmsg1)
                    msg.Data = newmsg1.Data

                Else

                    ' Retries or NAKs have gone past RetryMax. Message 280 is logged with the
                    ' limit filled in, and byte 16 of the reply decides which error to raise.
                    sTemp = GetMultiString(280)
                    sTemp = ReplaceVariable(sTemp, "MAX", CStr(objPanel.RetryMax))
                    AddLogEntry(sTemp, Nothing)

                    ' Each status code from 0x20 to 0x2F maps to its own error. Any other code
                    ' raises ERR_NAKSEXCEEDED.
                    Select Case objDataTemp(16)
                        Case &H20
                            Err.Raise(ERR_INVALID_MSG_LEN)
                        Case &H21
                            Err.Raise(ERR_INVALID_CMD)
                        Case &H22
                            Err.Raise(ERR_INVALID_CMD_MOD)
                        Case &H23
                            Err.Raise(vbObjectError + 25041)
                        Case &H24
                            Err.Raise(ERR_INVALID_PASSCODE)
                        Case &H25
                            Err.Raise(ERR_POINT_NOT_BYPASSABLE)
                        Case &H26
                            Err.Raise(ERR_INVALID_CRC16_CHK)
                        Case &H27
                            Err.Raise(ERR_INVALID_MSG_HEADER)
                        Case &H28
                            Err.Raise(ERR_INVALID_SESSION_ID)
                        Case &H29
                            Err.Raise(ERR_INVALID_DATA)
                        Case &H2A
                            Err.Raise(ERR_SETTING_CHIME)
                        Case &H2B
                            Err.Raise(ERR_POINT_UNBYPASSED)
                        Case &H2C
                            Err.Raise(ERR_INVALID_CHALLENGE)
                        Case &H2D
                            Err.Raise(ERR_INVALID_HVKEY)
                        Case &H2E
                            Err.Raise(ERR_INVALID_APPLICATION_ID)
                        Case &H2F
                            Err.Raise(ERR_ACCESS_DENIED)
                        Case Else
                            Err.Raise(ERR_NAKSEXCEEDED, , , , )
                    End Select

                End If

            ElseIf Not (m_bAbortPending) Then
                ' A failure that is neither a hangup nor a NAK is resent by the same steps as the
                ' NAK branch, unless an abort is pending. This branch does not add to
                ' m_iNoOfNacks.
                DebugPrint("Retry " & m_iRetryCount)
                gPIF.GetParam(55, 0, 5, iMsgTimeOut)
                System.Threading.Thread.Sleep(iMsgTimeOut * 1000)

                ' The rebuild here uses the same transaction ID, hash, XOR and CRC steps as the
                ' NAK branch above, so changes to the packet layout must be made in both places.
                newmsg1.Data = CopyArray(objPanel.OutputData)
                ReDim newbytedata(UBound(newmsg1.Data))
                newbytedata = newmsg1.Data

                gTransactionID = gTransactionID + 1
                newbytedata(13) = gTransactionID

                key1 = Val(bytedata(18))
                key2 = Val(bytedata(19))

                newbytedata(18) = HashAlgo(objPanel.OutputData(2), gTransactionID, 1)
                newbytedata(19) = HashAlgo(objPanel.OutputData(2), gTransactionID, 2)

                panelpasscode = Val("&H" & Right(gPassCode, 2))
                xorkey = (gTransactionID + panelpasscode) And &HFF

                length1 = UBound(newmsg1.Data) + 1
                ReDim bytedatawithoutcrc(length1 - 3)

                For ctr = 14 To UBound(bytedatawithoutcrc)
                    newbytedata(ctr) = newbytedata(ctr) Xor xorkey
                Next
                newmsg1.Data = newbytedata


                For ctr = 0 To UBound(bytedatawithoutcrc)
                    bytedatawithoutcrc(ctr) = newmsg1.Data(ctr)
                Next

                'calculate the CRC
                crc = Calc_crc16(bytedatawithoutcrc)

                'put the CRC in the message
                crchilead = HiByte(crc)
                crclolead = LoByte(crc)
                newbytedata(length1 - 2) = crchilead
                newbytedata(length1 - 1) = crclolead

                newmsg1.Data = newbytedata
                gCommControl.SendData(newmsg1)
                msg.Data = newmsg1.Data
            End If
        Else
            ' A good reply ends the current command, so both counters start at zero for the next
            ' one.
            m_iRetryCount = 0
            m_iNoOfNacks = 0
        End If

        ProcessReceive = 0

PROC_EXIT:
        On Error Resume Next
        objPanel = Nothing
        Exit Function

PROC_ERR:

        ProcessReceive = (Err.Number)
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ProcessReceive()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
        End With
        Resume PROC_EXIT
        Resume
    End Function

    ''' <summary>
    ''' Validates NetBuffer and decodes it into msg.Data. It checks the start byte 68, a length that
    ''' fits MAX_BUFFER_SIZE, the CRC over the raw bytes, and an ACK command byte. Any failure is
    ''' returned as an error number, and 0 means success.
    ''' </summary>
    Private Function ReceiveResponse(ByRef msg As clsMessage) As Integer
        On Error GoTo PROC_ERR

        Dim Start As Byte
        Dim buffer() As Byte
        Dim buffer1() As Byte
        Dim lBufferCRC As Integer
        Dim lPacketCRC As Integer

        Dim objData As Object
        Dim i As Integer

        Dim panelpasscode As Short
        Dim newdata As Byte

        Start = NetBuffer(0)
        If Start <> 68 Then Err.Raise(ERR_BAD_TRANSACTION, , , , )
        Dim lNumBytes As Short
        ' Bytes 1 and 2 give the total packet length, including the header and the two trailing
        ' CRC bytes.
        lNumBytes = MakeLong(NetBuffer(1), NetBuffer(2))
        If lNumBytes > MAX_BUFFER_SIZE Then Err.Raise(ERR_BUFFERSIZE_OVERFLOW, , , , )

        ' buffer1 holds the whole packet and buffer holds everything except the CRC. For a 30-byte
        ' packet, buffer1 has indexes 0 to 29 and buffer has 0 to 27.
        ReDim buffer1(lNumBytes - 1)
        ReDim buffer(lNumBytes - 3)

        For i = 0 To lNumBytes - 1
            buffer1(i) = NetBuffer(i)
        Next

        For i = 0 To lNumBytes - 3
            buffer(i) = buffer1(i)
        Next

        objData = CopyArray(buffer1)

        ' The XOR key is byte 13 plus the value of the last two hex digits of gPassCode, masked to
        ' one byte, as in ProcessReceive's resend path.
        panelpasscode = Val("&H" & Right(gPassCode, 2))
        newdata = (objData(13) + panelpasscode) And &HFF

        ' Only bytes 14 through UBound-2 are decoded, so the header and the CRC stay as they were
        ' received.
        For i = 14 To UBound(objData) - 2
            objData(i) = objData(i) Xor newdata
        Next
        msg.Data = objData

        ' The CRC is computed on the raw, still-encoded bytes, not on the decoded copy in objData.
        lBufferCRC = Calc_crc16(buffer)

        lPacketCRC = MakeLong(buffer1(lNumBytes - 2), buffer1(lNumBytes - 1))

        If lBufferCRC <> lPacketCRC Then
            Err.Raise(ERR_INVALIDCHECKSUM, , , , )
        End If

        ' Byte 14 of the decoded data must be the ACK command. Anything else is a NAK, which
        ' ProcessReceive retries.
        If objData(14) <> ECommands.cmdAck Then
            ReceiveResponse = 1
            Err.Raise(ERR_NAK_RESPONSE, , , , )
        End If

        ' A challenge reply shorter than 28 bytes is treated as a NAK so that it is retried.
        If msg.Name = "Get Challenge" Then
            If lNumBytes < 28 Then
                Err.Raise(ERR_NAK_RESPONSE, , , , )
            End If
        End If

        ReceiveResponse = 0

PROC_EXIT:
        On Error Resume Next

        If Not (ReceiveResponse = ABORT_CONNECTION) And Not (ReceiveResponse = ERR_TIMEOUT) Then
            objData = CopyArray(NetBuffer)
        End If

        ' Runs on both success and error. The flag and the buffer are cleared so that a stale
        ' packet is never parsed twice.
        NetResponded = False
        Erase NetBuffer
        Exit Function

PROC_ERR:

        ReceiveResponse = (Err.Number)
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ReceiveResponse()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
        End With
        Resume PROC_EXIT
        Resume
    End Function

    ''' <summary>
    ''' Entry point for received bytes. The data is decrypted when gTwoFish is on and stored into
    ''' NetBuffer through InBuffer, then ProcessReceive validates it and handles retries. On error
    ''' the link is disconnected.
    ''' </summary>
    Private Function _IControlType_DataReceived(ByRef msg As clsMessage) As Integer Implements _IControlType.DataReceived
        On Error GoTo PROC_ERR

        Dim buffer() As Byte

        buffer = msg.Data
        If gSettings.EncryptionType = 0 Then
            ' With EncryptionType 0, gTwoFish stays on only while UBound-17 is a multiple of 16; a
            ' 34-byte packet gives UBound 33 and 16 Mod 16 = 0. Because of the And, once cleared
            ' it never turns back on here.
            gTwoFish = CBool(((UBound(buffer) - 17) Mod 16 = 0) And gTwoFish)
        End If

        Dim baDecryptedData() As Byte
        Dim X As Short
        Dim bError As Boolean

        Dim iRet As Integer

        Dim bytedata() As Byte

        If gTwoFish Then
            ' An encrypted packet of the wrong length jumps to PROC_EXIT with the result still 0
            ' and bError False, so it is dropped without logging or disconnecting.
            If (((UBound(buffer) - 17) Mod 16) <> 0) Then GoTo PROC_EXIT
            DebugPrint("Decrypting: " & DebugConvert(buffer, -1, -1, False))
            baDecryptedData = DecryptData(buffer, m_sEncryptionKey)
        Else
            baDecryptedData = CopyArray(buffer)
        End If

        DebugPrint("Decoding: " & DebugConvert(baDecryptedData, -1, -1, False))

        ReDim bytedata(UBound(baDecryptedData))
        For X = 0 To UBound(baDecryptedData)
            bytedata(X) = baDecryptedData(X)
        Next X

        ' The InBuffer setter copies these bytes into NetBuffer, which ReceiveResponse reads, so
        ' it must run before ProcessReceive.
        InBuffer = CopyArray(bytedata)
        iRet = ProcessReceive(msg)
        If iRet Then
            Err.Raise(iRet, , , , )
        End If

        _IControlType_DataReceived = 0

PROC_EXIT:

        On Error Resume Next

        ' Any error chooses the Disconnect code: 49 once NAKs exceed MAX_NACK (5), and 50
        ' otherwise.
        If bError = True Then
            If m_iNoOfNacks > MAX_NACK Then
                Disconnect(0, 49, 5)
            Else
                Disconnect(0, 50, 5)
            End If
        End If
        Exit Function

PROC_ERR:

        lErrNumber = Err.Number
        bError = True
        _IControlType_DataReceived = (Err.Number)
        Dim lLineNo As Short : lLineNo = (Erl())
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "IControlType_DataReceived()", "", 0, "", "", gWarningLevel, "")
            .AddlText = "Line No=" & lLineNo
            .LogError()
            .Clear()
        End With
        Resume PROC_EXIT
        Resume
    End Function

    Public ReadOnly Property InitStr() As Object
        Get
            ' Fixed value on every call; boxed as Object to match callers that take late-bound
            ' values.
            InitStr = "LANRAM"
        End Get
    End Property
	''' <summary>
	''' The same text that PI_CommControl_ReceiveEvent sends as its local-connection probe. Ping
	''' also places it in its status line.
	''' </summary>
	Public ReadOnly Property PingStr() As Object
		Get
			PingStr = "LOCAL_CONN"
		End Get
	End Property
	
	Public Property InBuffer() As Object
		Get
			On Error GoTo PROC_ERR
			
			' Get decodes NetBuffer as UTF-16 text, two bytes per character, so a 4-byte buffer
			' reads as a 2-character string.
			InBuffer = System.Text.Encoding.Unicode.GetString(NetBuffer)
			
PROC_EXIT: 
			On Error Resume Next
			Exit Property
			
PROC_ERR: 
			With gErrObj
				.Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "InBuffer[Get]", "", 0, "", "", gWarningLevel, "")
                .AddlText = ""
				.LogError()
			End With
			
			Resume PROC_EXIT
			Resume
			
		End Get
		Set(ByVal Value As Object)
			On Error GoTo PROC_ERR
			
			' Set copies the value byte by byte into a newly sized NetBuffer, so later changes to
			' the source array do not reach it.
			ReDim NetBuffer(UBound(Value))
			Dim i As Short
            For i = 0 To UBound(NetBuffer)
                NetBuffer(i) = Value(i)
            Next i
			
PROC_EXIT: 
			On Error Resume Next
			Exit Property
			
PROC_ERR: 
			With gErrObj
				.Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "InBuffer[Let]", "", 0, "", "", gWarningLevel, "")
                .AddlText = ""
				.LogError()
			End With
			
			Resume PROC_EXIT
			Resume
		End Set
	End Property
	
	''' <summary>
	''' Turns the incoming-call state on or off. It toggles the queue heartbeat and diagnostic
	''' refresh, resets the 15-second timeout, stamps the time, and updates the ring label, answer
	''' timer and answer button, unless gIgnoreCallBack is set.
	''' </summary>
	Public WriteOnly Property NetCallBack() As Boolean
		Set(ByVal Value As Boolean)
			On Error GoTo PROC_ERR
			
			Dim frm As frmCommInterface
			
			If Not (FQueue Is Nothing) Then
				FQueue.HeartbeatEnabled(Value)
				FQueue.DiagRefreshEnabled(Value)
			End If
			
			m_lTimeoutSeconds = 15
			NetCallBackTime = Now
			NetCallBackIgnore = Value
			
			If Not (FComm Is Nothing) And (Not (gIgnoreCallBack)) Then
				frm = FComm
				frm.lblNetRing.Visible = Value
				frm.tmrNetAnswer.Enabled = Value
				If Value Then
					' The button shows text 1353 while a call is pending and text 136 otherwise,
					' and it is enabled only while pending.
					frm.cmdAnswer.Text = GetMultiString(1353)
				Else
					frm.cmdAnswer.Text = GetMultiString(136)
				End If
				frm.cmdAnswer.Enabled = Value
				frm = Nothing
			End If
			
PROC_EXIT: 
			On Error Resume Next
			Exit Property
			
PROC_ERR: 
			With gErrObj
				.Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "NetCallBack[Let]", "", 0, "", "", gWarningLevel, "")
                .AddlText = ""
				.LogError()
			End With
			
			Resume PROC_EXIT
			Resume
		End Set
	End Property
	
	''' <summary>
	''' Starts True from Class_Initialize_Renamed. Nothing in this class reads it.
	''' </summary>
	Private Property _IControlType_Remote() As Boolean Implements _IControlType.Remote
		Get
			_IControlType_Remote = m_bRemote
		End Get
		Set(ByVal Value As Boolean)
			m_bRemote = Value
		End Set
	End Property
	
	''' <summary>
	''' Only stores the flag; setting it opens or closes nothing on CommControl.
	''' </summary>
	Private Property _IControlType_Connected() As Boolean Implements _IControlType.Connected
		Get
			_IControlType_Connected = m_bConnected
		End Get
		Set(ByVal Value As Boolean)
			m_bConnected = Value
		End Set
	End Property
	
	''' <summary>
	''' Plain stored flag with no side effects.
	''' </summary>
	Private Property _IControlType_CallbackSet() As Boolean Implements _IControlType.CallbackSet
		Get
			_IControlType_CallbackSet = m_bCallbackSet
		End Get
		Set(ByVal Value As Boolean)
			m_bCallbackSet = Value
		End Set
	End Property
	
	''' <summary>
	''' Plain flag with no checks; callers set and clear it themselves to request an abort.
	''' </summary>
	Private Property _IControlType_AbortPending() As Boolean Implements _IControlType.AbortPending
		Get
			_IControlType_AbortPending = m_bAbortPending
		End Get
		Set(ByVal Value As Boolean)
			m_bAbortPending = Value
		End Set
	End Property
	
	''' <summary>
	''' Plain stored flag with no side effects.
	''' </summary>
	Private Property _IControlType_AbortWorkInProgress() As Boolean Implements _IControlType.AbortWorkInProgress
		Get
			_IControlType_AbortWorkInProgress = m_bAbortWorkInProgress
		End Get
		Set(ByVal Value As Boolean)
			m_bAbortWorkInProgress = Value
		End Set
	End Property
	
	Private Property _IControlType_Name() As String Implements _IControlType.Name
		Get
			' An empty stored name is never returned; string 1356 from GetMultiString is shown
			' instead.
			If m_sName = "" Then _IControlType_Name = GetMultiString(1356) Else _IControlType_Name = m_sName
		End Get
		Set(ByVal Value As String)
			m_sName = Value
		End Set
	End Property
	
	''' <summary>
	''' XORs every byte in place with Num. Running it twice with the same Num restores the input;
	''' for example, 0x41 Xor 0x20 gives 0x61, and 0x61 Xor 0x20 gives 0x41.
	''' </summary>
	Public Sub Encrypt(ByRef Buffer() As Byte, ByVal Num As Byte)
		On Error GoTo PROC_ERR
		
		Dim i As Short
		
		For i = LBound(Buffer) To UBound(Buffer)
			Buffer(i) = Buffer(i) Xor Num
		Next i
		
PROC_EXIT: 
		On Error Resume Next
		Exit Sub
		
PROC_ERR: 
		With gErrObj
			.Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Encrypt()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
			.LogError()
		End With
		Resume PROC_EXIT
		Resume
	End Sub
	''' <summary>
	''' Parses the registration packet used for panel type 59. It XOR-decodes the packet with its
	''' own byte 15, then writes the account number from bytes 23 to 25 into UAcctNoNet and a number
	''' from bytes 26 to 41 into both UPhone and UIP.
	''' </summary>
	Private Sub GetDetailsEzy(ByVal Data As Object)
		On Error GoTo PROC_ERR
		
		Dim byXorKey As Byte
		Dim baNumberPart(2) As Object
		Dim baTempPart As String
		Dim i As Integer
		Dim j As Integer
		Dim k As Integer
		Dim F As Integer
		Dim baNumber(4) As Object
		
		
		' The key is the packet's byte 15 itself, so after the loop byte 15 becomes 0.
		byXorKey = Data(15)
		For k = 14 To UBound(Data) - 2
			Data(k) = Data(k) Xor byXorKey
		Next 
		
		' Each byte becomes two hex digits. A byte below 0x10 is padded, so 0x05 becomes "05".
		For k = 23 To 25
			If Data(k) < &H10 Then
				baNumberPart(i) = "0" & Hex(Data(k))
			Else
				baNumberPart(i) = Hex(Data(k))
			End If
			i = i + 1
		Next 
		
		' When byte 22 is 4, only the last two bytes are used; for example, 12 34 56 gives "3456"
		' instead of "123456".
		If Val(Data(22)) = &H4 Then
			UAcctNoNet = baNumberPart(1) & baNumberPart(2)
		Else
			UAcctNoNet = baNumberPart(0) & baNumberPart(1) & baNumberPart(2)
		End If
		UPhone = ""
		
		' Counts the bytes in 26 to 41 whose hex text contains an F. The count decides which
		' layout is parsed below.
		For k = 26 To 41
			baTempPart = Hex(Data(k))
			If baTempPart.Contains("F") Then
				F = F + 1
			End If
		Next 
		
		' With more than one such byte, the number is just bytes 26 to 29 as eight hex digits.
		If F > 1 Then
			For k = 26 To 29
				If Data(k) < &H10 Then
					baNumber(j) = "0" & Hex(Data(k))
				Else
					baNumber(j) = Hex(Data(k))
				End If
				j = j + 1
			Next 
			UPhone = baNumber(0) & baNumber(1) & baNumber(2) & baNumber(3)
		Else
			Dim baPart1 As String
			
			' Otherwise hex pairs are appended until the first byte containing F, and only the
			' digits before that F are kept. For example, 12 3F gives "123", and a lone 0x0F adds
			' "0".
			For k = 26 To 41
				baTempPart = Hex(Data(k))
				
				If baTempPart.Contains("F") Then
					baPart1 = Mid(baTempPart, 1, baTempPart.IndexOf("F"))
					UPhone = UPhone & baPart1
					If Len(baTempPart) = 1 Then UPhone = UPhone & "0"
					Exit For
				Else
					If Data(k) < &H10 Then
						UPhone = UPhone & "0" & baTempPart
					Else
						UPhone = UPhone & baTempPart
					End If
				End If
			Next k
		End If
		' UIP receives the same text as UPhone.
		UIP = UPhone
PROC_EXIT: 
		On Error Resume Next
		
		Exit Sub
		
PROC_ERR: 
		With gErrObj
			.Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "GetDetailsEzy()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
			.LogError()
		End With
		Resume PROC_EXIT
		Resume
	End Sub
	
	''' <summary>
	''' Parses a registration packet. It writes the account from bytes 23 to 27, the phone digits
	''' from bytes 28 to 39, the IP from bytes 43 to 46 as hex, and the port from bytes 47 to 48 as
	''' hex into the shared U* globals.
	''' </summary>
	Private Sub GetDetailsGV3(ByVal Data As Object)
		On Error GoTo PROC_ERR
		
		Dim i As Integer
		Dim iPhone As Integer
		Dim iIP As Integer
		Dim iPort As Integer
		Dim k As Integer
		Dim baByte As String
		Dim sHex As String
		Dim baNumberPart(4) As Object
		Dim baPhone(11) As Object
		Dim baIP(3) As Object
		Dim baPort(1) As Object
		
		'----  Get account number ----------------------------------------------
		For k = 23 To 27
			If Data(k) < &H10 Then
				baNumberPart(i) = "0" & Hex(Data(k))
			Else
				baNumberPart(i) = Hex(Data(k))
			End If
			
			i = i + 1
		Next 
		UAcctNoNet = baNumberPart(0) & baNumberPart(1) & baNumberPart(2) & baNumberPart(3) & baNumberPart(4)
		baByte = Mid(UAcctNoNet, 1, 6)
		' Ten hex digits with six leading zeros are cut to the last four; for example, 00 00 00 12
		' 34 gives "1234".
		If baByte = "000000" Then
			UAcctNoNet = Mid(UAcctNoNet, 7, 10)
		End If
		'----------------------------------------------------------------------
		UPhone = ""
		
		' Each byte gives up to two digits. A byte with F in its low position, such as 5F, gives
		' only its high digit "5". A byte whose hex starts with F gives "0", except FF, which
		' gives nothing.
		For k = 28 To 39
			sHex = Hex(Data(k))
			If sHex.Contains("F") Then
				If sHex.IndexOf("F") > 0 Then
					sHex = Hex(ShiftIR(Data(k) And &HF0, 4))
					baPhone(iPhone) = sHex
				Else
				    If sHex <> "FF" Then baPhone(iPhone) = "0"
                End If
			Else
				If Data(k) < &H10 Then
					baPhone(iPhone) = "0" & Hex(Data(k))
				Else
					baPhone(iPhone) = Hex(Data(k))
				End If
			End If
			UPhone = UPhone & baPhone(iPhone)
			iPhone = iPhone + 1
		Next 
		' Hex digits A and B in the phone text are shown as # and *, so 0x1A becomes "1#".
		UPhone = Replace(UPhone, "A", "#")
		UPhone = Replace(UPhone, "B", "*")
		
		'######Get IP no.#####################
		UIP = ""
		' The four IP bytes form eight hex digits; C0 A8 01 02 gives "C0A80102".
		For k = 43 To 46
			If Data(k) < &H10 Then
				baIP(iIP) = "0" & Hex(Data(k))
			Else
				baIP(iIP) = Hex(Data(k))
			End If
			UIP = UIP & baIP(iIP)
			iIP = iIP + 1
		Next 
		'####################################
		
		'#####Get Port no.####################
		UPort = ""
		For k = 47 To 48
			If Data(k) < &H10 Then
				baPort(iPort) = "0" & Hex(Data(k))
			Else
				baPort(iPort) = Hex(Data(k))
			End If
			
			UPort = UPort & baPort(iPort)
			iPort = iPort + 1
		Next 
		'###################################
PROC_EXIT: 
		On Error Resume Next
		
		Exit Sub
		
PROC_ERR: 
		With gErrObj
			.Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "GetDetailsGV3()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
			.LogError()
		End With
		
		Resume PROC_EXIT
		Resume
	End Sub
	
	''' <summary>
	''' Parses the longer registration packet in the same way as GetDetailsGV3 for the account and
	''' phone fields. It then reads an IP check value from bytes 40 to 41, an IP from bytes 43 to
	''' 50, and the port from bytes 51 to 52.
	''' </summary>
	Private Sub GetDetailsGV4US1B(ByVal Data As Object)
		On Error GoTo PROC_ERR
		
		Dim i As Integer
		Dim iPhone As Integer
		Dim iIP As Integer
		Dim iPort As Integer
		Dim iIPCRC As Integer
		Dim k As Integer
		Dim sHex As String
		
		Dim baNumberPart(4) As Object
		Dim baPort(1) As Object
		Dim baIPCRC(2) As Object
		Dim baPhone(11) As Object
		Dim baByte As String
		Dim baIPNET(8) As Object
		
		
		For k = 23 To 27
			If Data(k) < &H10 Then
				baNumberPart(i) = "0" & Hex(Data(k))
			Else
				baNumberPart(i) = Hex(Data(k))
			End If
			
			i = i + 1
		Next 
		UAcctNoNet = baNumberPart(0) & baNumberPart(1) & baNumberPart(2) & baNumberPart(3) & baNumberPart(4)
		baByte = Mid(UAcctNoNet, 1, 6)
		If baByte = "000000" Then
			UAcctNoNet = Mid(UAcctNoNet, 7, 10)
		End If
		'----------------------------------------------------------------------
		UPhone = ""
		
		For k = 28 To 39
			sHex = Hex(Data(k))
			If sHex.Contains("F") Then
				If sHex.IndexOf("F") > 0 Then
					sHex = Hex(ShiftIR(Data(k) And &HF0, 4))
					baPhone(iPhone) = sHex
				Else
					If sHex <> "FF" Then baPhone(iPhone) = "0"
				End If
			Else
				If Data(k) < &H10 Then
					baPhone(iPhone) = "0" & Hex(Data(k))
				Else
					baPhone(iPhone) = Hex(Data(k))
				End If
			End If
			UPhone = UPhone & baPhone(iPhone)
			iPhone = iPhone + 1
		Next 
		UPhone = Replace(UPhone, "A", "#")
		UPhone = Replace(UPhone, "B", "*")
		
		'######Get IP CRC#####################
		UIPCRC = ""
		' The two check bytes are stored as four hex digits in UIPCRC.
		For k = 40 To 41
			If Data(k) < &H10 Then
				baIPCRC(iIPCRC) = "0" & Hex(Data(k))
			Else
				baIPCRC(iIPCRC) = Hex(Data(k))
			End If
			UIPCRC = UIPCRC & baIPCRC(iIPCRC)
			iIPCRC = iIPCRC + 1
		Next 
		'####################################
		
		'######Get IP #####################
		UIP = ""
		' These eight bytes are joined as plain decimal numbers without padding, not as hex, so
		' bytes 1 and 92 add "192".
		For k = 43 To 50
			baIPNET(iIP) = Data(k)
			UIP = UIP & baIPNET(iIP)
			iIP = iIP + 1
		Next 
		'####################################
		
		
		'#####Get Port no.####################
		UPort = ""
		' The port is two bytes as four hex digits; 0B B8 gives "0BB8".
		For k = 51 To 52
			If Data(k) < &H10 Then
				baPort(iPort) = "0" & Hex(Data(k))
			Else
				baPort(iPort) = Hex(Data(k))
			End If
			
			UPort = UPort & baPort(iPort)
			iPort = iPort + 1
		Next 
		'###################################
PROC_EXIT: 
		On Error Resume Next
		
		Exit Sub
		
PROC_ERR: 
		With gErrObj
			.Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "GetDetailsGV3()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
			.LogError()
		End With
		
		Resume PROC_EXIT
		Resume
	End Sub
	
	''' <summary>
	''' Prepares a new instance. It opens the session log when a panel GUID is set, seeds the
	''' sequence and session numbers, clears the flags, and opens the socket for the current mode.
	''' This must happen before any interface member is used.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		On Error GoTo PROC_ERR
		
		If Not gPanelGUID Is Nothing Then
			If gLog Is Nothing Then
				gLog = New clsSessionLog
				gLog.OpenLog(gPanelGUID & ".log")
			End If
		End If
		
		Randomize()
		m_bConnected = False
		m_bAbortPending = False
		m_bRemote = True
		' Rnd is in [0,1), so this gives a whole number from 1 to 255.
		SeqNum = Int(255 * Rnd() + 1)
		
		
		gSessionId = Rand(0, 255)
		gTransactionID = 0
		SeqNumOut = -2
		' Runs the setter, which also resets the queue heartbeat and the form's answer controls.
		NetCallBack = False
		NetResponded = False
		m_sEncryptionKey = gSettings.sEncryptionKey
		FQueue.RPSComm = Nothing
		' Unattended mode gets its own socket listening on the configured remote port. Otherwise
		' the queue's socket is reused, opened with an empty port string.
		If gSettings.iUnattended = 1 Then
			If Not PI_CommControl Is Nothing Then PI_CommControl.Close()
			PI_CommControl = New BoschPanel.Network
			PI_CommControl.Open(gSettings.sRemotePort, 3000)
		Else
            CommControl = FQueue.Socket
            CommControl.Open("", 3000)
		End If
		
PROC_EXIT: 
		On Error Resume Next
		Exit Sub
		
PROC_ERR: 
		' When the unattended port cannot be opened, the failure is also reported to the client
		' activity log before it is logged locally.
		If gSettings.iUnattended = 1 Then
			If Not ClientCallback Is Nothing Then
                ClientCallback.DSWriteToActivity(-4, "Network Port : " & gSettings.sRemotePort & " could not be opened by PI UON")
			End If
			
		End If
		
		With gErrObj
			.Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Class_Initialize()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
			.LogError()
			.Clear()
		End With
		
		Resume PROC_EXIT
		Resume
	End Sub
	
	Public Sub New()
		' All field setup happens in Class_Initialize_Renamed, so every instance is initialized
		' before any interface member is used.
		Call Class_Initialize_Renamed()
	End Sub
	
	''' <summary>
	''' Closes the shared session log and the socket references. gLog is global, so this also ends
	''' logging for any other user of it.
	''' </summary>
	Private Sub Class_Terminate_Renamed()
		On Error GoTo PROC_ERR
		If Not (gLog Is Nothing) Then
			gLog.CloseLog()
		End If
        PI_CommControl.Close()
        ' From here on errors are ignored, so the later references are released even if a step
        ' fails.
        On Error Resume Next
		gLog = Nothing
		If gSettings.iUnattended = 1 Then
			PI_CommControl = Nothing
		Else
			CommControl = Nothing
		End If
		Exit Sub
		
PROC_ERR: 
		With gErrObj
			.Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Class_Terminate()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
			.LogError()
			.Clear()
		End With
		' Resume Next carries on with the statement after the one that failed, so a failed log
		' close still lets the socket cleanup run.
		Resume Next
		Resume
	End Sub
    ''' <summary>
    ''' Runs the same cleanup as Class_Terminate_Renamed. CallFinalizeMethod calls this directly.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
    Public Function CallFinalizeMethod() As Object Implements _IControlType.CallFinalizeMethod
        ' Finalize runs cleanup now, so the finalizer is suppressed afterward to keep the GC from
        ' running it a second time.
        Me.Finalize()
        System.GC.SuppressFinalize(Me)
        Return Nothing
    End Function
    ''' <summary>
    ''' Reads one datagram into a 301-byte buffer and passes it to the queue only when it came from
    ''' RemoteHost. Errors are discarded without logging.
    ''' </summary>
    Private Sub CommControl_Receive() Handles CommControl.OnReceive
        Dim Buffer(300) As Byte
        Dim strIp As New Object
        On Error GoTo PROC_ERR

        strIp = ""

        CommControl.Receive(Buffer, strIp)

        If RemoteHost = CStr(strIp) Then FQueue.DataArrival(Buffer)

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:

        Resume PROC_EXIT
        Resume
    End Sub
    ''' <summary>
    ''' Handles every datagram in unattended mode. It covers the reply to a pending local-connection
    ''' probe, 0xCC registration packets, and ordinary panel traffic. Registration packets set the
    ''' panel type, fill the U* globals, and start the session through ClientCallback.
    ''' </summary>
    Private Sub PI_CommControl_ReceiveEvent() Handles PI_CommControl.OnReceive
        Dim byCommand As Byte
        Dim Buffer(300) As Byte
        Dim IPBuffer() As Byte
        Dim strIP As New Object
        Dim strPort1 As New Object
        Dim a As Byte
        On Error GoTo PROC_ERR

        Dim iRet As Integer
        Dim X As Integer
        Dim sTmp As String
        Dim baTempData() As Byte
        Dim lNumBytes1 As Short
        Dim EncodedData As Object

        strIP = ""
        strPort1 = PI_CommControl.LocalPort
        PI_CommControl.Receive(Buffer, strIP)
        ' strPort1 is overwritten after Receive, so the remote port, not the local one, is what
        ' the session is started with.
        strPort1 = PI_CommControl.RemotePort
       
        ' A reply counts as the probe's answer only while a probe is pending and it matches the
        ' local IP and remote port saved when the probe was sent.
        If IsLocalconnRequest = True And PIComm_IP = PI_CommControl.LocalIP And PIComm_Port = PI_CommControl.RemotePort Then
            If gSettings.lPanelType = 74 Or gSettings.lPanelType = 75 Or gSettings.lPanelType = 76 Or gSettings.lPanelType = 82 Then
                If UBound(Buffer) >= 10 Then
                    ReDim IPBuffer(2)
                    System.Buffer.BlockCopy(Buffer, 0, IPBuffer, 0, 2)
                    ' A reply starting 0x4F 0x4B with byte 7 of at least 5 moves types 74, 75 and
                    ' 76 to 79, 80 and 81. Type 82 keeps its value.
                    If Buffer(0) = &H4F And Buffer(1) = &H4B Then
                        If Buffer(7) >= 5 Then

                            Select Case gSettings.lPanelType
                                Case 74
                                    gSettings.lPanelType = 79
                                    Exit Select
                                Case 75
                                    gSettings.lPanelType = 80
                                    Exit Select
                                Case 76
                                    gSettings.lPanelType = 81
                                    Exit Select
                            End Select
                        End If
                        ' The session starts only after ForACK returns 0. A non-zero result is
                        ' raised and logged as a receive error.
                        Dim objFComm As New frmCommInterface
                        iRet = objFComm.ForACK()

                        If iRet = 0 Then
                            ClientCallback.StartPIUONGV3(PI_CommControl, CStr(strIP), CStr(strPort1))
                        Else
                            Err.Raise(iRet)
                        End If
                    End If
                End If
                ' Any datagram from the probe's address ends the pending probe here, even one that
                ' did not start with 0x4F 0x4B.
                IsLocalconnRequest = False
                Exit Sub
            End If
        End If

        ' The command byte is byte 14 XORed with byte 15.
        If UBound(Buffer) > 15 Then
            byCommand = Buffer(14) Xor Buffer(15)
        End If
        Dim iTmp As Integer
        iTmp = 0
        If byCommand = &HCC Then
            If UBound(Buffer) > 42 Then

                a = Buffer(15)

                ' The sender of a 0xCC packet becomes the address SendData uses in unattended
                ' mode.
                UPanelIP = Convert.ToString(strIP)
                UPortIP = Convert.ToString(strPort1)

                ' Byte 42 is XORed with byte 15 only to test for 0x2F, which sets iTmp to 47.
                ' Otherwise iTmp keeps the raw byte 42.
                If (Buffer(42) Xor a) = &H2F Then 'Dispatch failed to Send
                    iTmp = 47
                Else
                    iTmp = Buffer(42)
                End If
            End If
        End If
        ' Accepts either a first 0x2F registration while Transfercontrol is 0, or a 55-byte packet
        ' whose byte 42 is one of the listed type codes. Any other 0xCC packet is ignored by the
        ' empty branch below.
        If (byCommand = &HCC And Transfercontrol = 0 And iTmp = 47) Or (byCommand = &HCC And UBound(Buffer) = 54 And (iTmp = &HA2 Or iTmp = &H77 Or iTmp = &H82 Or iTmp = &HA3 Or iTmp = &H78 Or iTmp = &H83 Or iTmp = &H84 Or iTmp = &H79 Or iTmp = &HA0 Or iTmp = &HA4 Or iTmp = &HA8 Or iTmp = &HA7 Or iTmp = &HA6 Or iTmp = &HA9)) Then
            Transfercontrol = Transfercontrol + 1
            Dim byStart As Byte
            Dim lEnd As Integer
            
            byStart = Buffer(0)
            ' Registration packets must start with 68, the same start byte ReceiveResponse
            ' requires.
            If byStart <> 68 Then
                Err.Raise(ERR_BAD_TRANSACTION, , , , )
            End If

            lNumBytes1 = MakeLong(Buffer(1), Buffer(2))

            ReDim baTempData(lNumBytes1 - 1)

            For X = 0 To lNumBytes1 - 1
                baTempData(X) = Buffer(X)
            Next
            EncodedData = CopyArray(baTempData)

            a = EncodedData(15)

            ' Each registration replaces the session log with a new one opened with an empty name.
            If Not gLog Is Nothing Then
                gLog.CloseLog()
                gLog = Nothing
            End If
            gLog = New clsSessionLog
            gLog.OpenLog("")
            lEnd = EncodedData(42)

            ' Each listed byte-42 code selects one fixed panel type number. Transfercontrol goes
            ' back to 0 so that a later registration is accepted.
            If lEnd = &H82 Or lEnd = &H77 Or lEnd = &HA2 Or lEnd = &H83 Or lEnd = &H78 Or lEnd = &HA3 Or lEnd = &H84 Or lEnd = &H79 Or lEnd = &HA4 Or lEnd = &HA0 Or lEnd = &HA8 Or lEnd = &HA7 Or lEnd = &HA6 Or lEnd = &HA9 Then
                Select Case lEnd
                    Case &H82
                        gSettings.lPanelType = 66
                        Exit Select
                    Case &H77
                        gSettings.lPanelType = 67
                        Exit Select
                    Case &HA2
                        gSettings.lPanelType = 68
                        Exit Select
                    Case &H83
                        gSettings.lPanelType = 69
                        Exit Select
                    Case &H78
                        gSettings.lPanelType = 70
                        Exit Select
                    Case &HA3
                        gSettings.lPanelType = 71
                        Exit Select
                    Case &H84
                        gSettings.lPanelType = 72
                        Exit Select
                    Case &H79
                        gSettings.lPanelType = 73
                        Exit Select
                    Case &HA0
                        gSettings.lPanelType = 75
                        Exit Select
                    Case &HA4
                        gSettings.lPanelType = 74
                        Exit Select
                    Case &HA8
                        gSettings.lPanelType = 76
                        Exit Select
                    Case &HA7
                        gSettings.lPanelType = 77
                        Exit Select
                    Case &HA6
                        gSettings.lPanelType = 78
                        Exit Select
                    Case &HA9
                        gSettings.lPanelType = 82
                        Exit Select
                    Case &HA1
                        Exit Select
                    Case &HA5
                        Exit Select
                End Select

                Transfercontrol = 0
                ' These codes use the longer layout read by GetDetailsGV4US1B; the rest use
                ' GetDetailsGV3.
                If lEnd = &HA0 Or lEnd = &HA4 Or lEnd = &HA7 Or lEnd = &HA6 Or lEnd = &HA8 Or lEnd = &HA9 Or lEnd = &H84 Or lEnd = &H79 Then
                    GetDetailsGV4US1B(EncodedData)
                Else
                    GetDetailsGV3(EncodedData)
                End If


                ' Types 74 to 76 do not start the session yet. A local-connection probe is sent
                ' and the flags are set, so the reply handled at the top of this method finishes
                ' the start.
                If gSettings.lPanelType = 74 Or gSettings.lPanelType = 75 Or gSettings.lPanelType = 76 Then
                    Dim str As String = "LOCAL_CONN"
                    Dim baLocalConn As Byte() = System.Text.Encoding.Default.GetBytes(str)
                    Dim data As Object
                    data = CopyArray(baLocalConn)

                    IsLocalconnRequest = True
                    PIComm_IP = PI_CommControl.LocalIP
                    PIComm_Port = PI_CommControl.RemotePort
                    PI_CommControl.Send(data, PI_CommControl.LocalIP, CStr(PI_CommControl.RemotePort), 0, True)
                    Exit Sub
                Else
                    Dim objFComm As New frmCommInterface
                    iRet = objFComm.ForACK()
                    If iRet = 0 Then
                        ClientCallback.StartPIUONGV3(PI_CommControl, CStr(strIP), CStr(strPort1))
                    Else
                        Err.Raise(iRet)
                    End If
                End If

            Else
                ' The 0x2F case sets panel type 59 and parses with GetDetailsEzy. Transfercontrol
                ' stays at 1 after a successful ForACK, which blocks further 0x2F registrations,
                ' and a failed ForACK resets it.
                If (lEnd Xor a) = &H2F Then
                    gSettings.lPanelType = 59
                    GetDetailsEzy(EncodedData)
                    Dim objFComm As New frmCommInterface
                    iRet = objFComm.ForACK()
                    If iRet <> 0 Then Transfercontrol = 0
                End If
            End If

        ElseIf byCommand = &HCC Then

        ElseIf gSettings.lPanelType <> 59 Then
            ' For any panel type other than 59, non-registration data goes straight to the client
            ' callback.
            ClientCallback.ReceiveData(Buffer)

        Else
            ' For type 59, the packet is queued only when its declared length matches its actual
            ' size.
            If CheckEncryptedLength(Buffer) = 0 Then FQueue.DataArrival(Buffer)
        End If

PROC_EXIT:
        On Error Resume Next
        Exit Sub
PROC_ERR:
        sTmp = "Error in Receive"
        Call AddLogEntry(sTmp, Nothing)
        Resume PROC_EXIT
        Resume
    End Sub

    ''' <summary>
    ''' Returns 0 when the declared length in bytes 1 and 2 equals the actual size, after decrypting
    ''' first if gTwoFish is on. It returns -1 on a mismatch or a bad encrypted length, or the error
    ''' number on failure.
    ''' </summary>
    Private Function CheckEncryptedLength(ByVal baData() As Byte) As Integer

        ' checks the length of received data  
        ' returns 0 if length is correct

        On Error GoTo PROC_ERR

        Dim baDecryptedData() As Byte
        Dim baTempData() As Byte
        Dim iLength, X As Short

        ' The same length test as DataReceived. With EncryptionType 0, a packet whose UBound-17 is
        ' not a multiple of 16 turns gTwoFish off for later packets too.
        If gSettings.EncryptionType = 0 Then
            gTwoFish = CBool(((UBound(baData) - 17) Mod 16 = 0) And gTwoFish)
        End If
        If gTwoFish Then
            If (((UBound(baData) - 17) Mod 16) <> 0) Then CheckEncryptedLength = -1 : GoTo Proc_Exit
            DebugPrint("Decrypting: " & DebugConvert(baData, -1, -1, False))
            baDecryptedData = DecryptData(baData, m_sEncryptionKey)
        Else
            baDecryptedData = baData
        End If

        ReDim baTempData(UBound(baDecryptedData))

        ' Only the first three bytes are copied, because only the length field is needed. For a
        ' 20-byte array the field must read 20, giving iLength-1 = 19 = UBound.
        For X = 0 To 2
            baTempData(X) = baDecryptedData(X)
        Next X
        iLength = MakeLong(baTempData(1), baTempData(2))

        If iLength - 1 <> UBound(baTempData) Then CheckEncryptedLength = -1 Else CheckEncryptedLength = 0

Proc_Exit:
        On Error Resume Next
        Exit Function

PROC_ERR:

        lErrNumber = Err.Number
        CheckEncryptedLength = (Err.Number)
        Dim lLineNo As Short : lLineNo = (Erl())
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "CheckEncryptedLength()", "", 0, "", "", gWarningLevel, "")
            .AddlText = "Line No=" & lLineNo
            .LogError()
            .Clear()
        End With
        Resume Proc_Exit
        Resume

    End Function

End Class
