Option Strict Off
Option Explicit On

Imports NET_RpsTLB.IDSComm

Partial Friend Class frmCommInterface
    Inherits System.Windows.Forms.Form

	''' <summary>
	''' Actions is a bit mask. Within each group (sync, history, arm) only the first matching flag
	''' in the tested order runs. With both RecvPanel and SendPanel set, only the receive runs.
	''' </summary>
	Public Function DoUnattended(ByRef Actions As eUnattendedActions) As Integer
		
		On Error GoTo ErrHandler
		
        Dim lSMReturn As Integer
        
        ' These parameters are loaded before any action runs. The auto-sync branch below
        ' overwrites gAutoSync whatever was read here.
        lSMReturn = gPIF.GetParam(55, 0, 2, gAutoSync)
        lSMReturn = gPIF.GetParam(55, 0, 3, gAck1)
        lSMReturn = gPIF.GetParam(55, 0, 4, gAck2)
        
        ' Zero still reports no activity and then carries on. The forms are created and the
        ' session is ended as usual.
        If Actions = 0 Then
            MakeCallback("UOM_NO_ACTIVITY", Nothing, Nothing)
        End If
		
		'Initialize forms    Get a new Panel Sync instance
		Fsync = New frmPanelSyncro
		'Get a new History instance
		FHistory = New frmHistory
		'Get a new Uom Arm instance
		FUOMArm = New frmUOMArm
		
		'Get a new Date/Time instance
		FDateTime = New frmDateTime
		FDateTime.Display()
		
		'--  Now evaluate bitmapped argument, Actions
		If (Actions And eUnattendedActions.eActionRecvPanel) = eUnattendedActions.eActionRecvPanel Then
			Fsync.optRecvPanel.Checked = True
			CheckPanelSyncronization(Fsync)
		ElseIf (Actions And eUnattendedActions.eActionSendPanel) = eUnattendedActions.eActionSendPanel Then 
			Fsync.optSendPanel.Checked = True
			CheckPanelSyncronization(Fsync)
		ElseIf (Actions And eUnattendedActions.eActionSyncAutoMode) = eUnattendedActions.eActionSyncAutoMode Then 
			gAutoSync = True
			CheckPanelSyncronization(Fsync)
		Else
		End If
		
		If (Actions And eUnattendedActions.eActionHistAll) = eUnattendedActions.eActionHistAll Then
			FHistory.optAll.Checked = True
			FHistory.Display()
		ElseIf (Actions And eUnattendedActions.eActionHistCurrent) = eUnattendedActions.eActionHistCurrent Then 
			FHistory.optCurrent.Checked = True
			FHistory.Display()
		End If
		
		If (Actions And eUnattendedActions.eActionArmAway) = eUnattendedActions.eActionArmAway Then
			FUOMArm.bArmState = 1
			' The state given to the form and to the startup call must match: 1 away, 2 stay
			' instant, 3 off.
			UnattendedArmStartup(FUOMArm, 1, 10)
		ElseIf (Actions And eUnattendedActions.eArmStayInstant) = eUnattendedActions.eArmStayInstant Then 
			FUOMArm.bArmState = 2
			UnattendedArmStartup(FUOMArm, 2, 10)
		ElseIf (Actions And eUnattendedActions.eActionArmOff) = eUnattendedActions.eActionArmOff Then 
			FUOMArm.bArmState = 3
			UnattendedArmStartup(FUOMArm, 3, 10)
		End If
		
		' This is reached only without an error. An error jumps straight to the cleanup, which
		' runs on both paths.
		SMEndSession(0, 0, FQueue, 0, False)
		
ErrHandlerExit: 
		'Unload other forms.
		On Error Resume Next
		Fsync = Nothing
		FHistory = Nothing
		FUOMArm = Nothing
		FDateTime = Nothing
		
		Exit Function
		
ErrHandler: 
		Call gErrObj.Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, "clsCommunication", "DoUnattended()", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		Call gErrObj.LogError() : gErrObj.Clear()
		Resume ErrHandlerExit
	End Function

	Private Sub VBLM_SetProperties()

		' A missing string does not stop the remaining captions from being set.
		On Error Resume Next

		'Set the controls to the language definition
		cmdTestPanel.Text = GetMultiString(134)
		cmdTestNetwork.Text = GetMultiString(135)
		' The answer button is hidden whatever the language.
		cmdAnswer.Visible = False
		cmdCancel.Text = GetMultiString(125)
		cmdModemdial.Text = GetMultiString(1854)
		cmdConnect.Text = GetMultiString(137)
		lblRemotePort.Text = GetMultiString(138)
		lblComPort.Text = GetMultiString(139)
		lblBaudRate.Text = GetMultiString(140)
		lblConnect.Text = GetMultiString(141)
		lblNetRing.Text = GetMultiString(142)
		lblInitString.Text = GetMultiString(143)
		lblRemoteHost.Text = GetMultiString(144)
		lblStatus.Text = GetMultiString(145)
		lblPanelPhone.Text = GetMultiString(146)
		lblVoicePhone.Text = GetMultiString(147)

		On Error GoTo 0

	End Sub

	''' <summary>
	''' CompareMethod.Text makes the check case-insensitive, so "ab" passes against "AB". An empty
	''' string returns True.
	''' </summary>
	Private Function ValidateField(ByRef strValidateField As String, ByRef strAllowedChars As String) As Boolean
		'==============================================================
		' Purpose:      Validate the characters in a string
		' Inputs:       strValidateField (string to validate)
		'               strAllowedChars (allowed characters string)
		' Output:       TRUE if no character violations
		'==============================================================
		
		' Declare vars
		Dim intStrLen As Short
		Dim intPos As Short
		
		' Get length of string to validate
		intStrLen = Len(strValidateField)
		
		' Set default return value
		ValidateField = True
		
		' Check for presence of disallowed characters
		For intPos = 1 To intStrLen
			' If current character in string to validate is not present
			' in 'allowed characters' string, return value = false
			If InStr(1, strAllowedChars, Mid(strValidateField, intPos, 1), CompareMethod.Text) = 0 Then
				ValidateField = False
				Exit For
			End If
		Next 
		
	End Function

    Private Sub tmrNetAnswer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrNetAnswer.Tick
        On Error GoTo ERR_tmrNetAnswer

        Dim oCommControl As Object
        oCommControl = gCommControl
        ' This is late-bound through Object, so NetCallBack is resolved at run time. A missing
        ' member is logged by the handler below.
        oCommControl.NetCallBack = False
        Call cmbConnect_SelectedIndexChanged(cmbConnect, New System.EventArgs())
	
EXIT_tmrNetAnswer: 
		On Error Resume Next
		oCommControl = Nothing
	
		Exit Sub
	
ERR_tmrNetAnswer: 
		Call gErrObj.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "tmrNetAnswer_Timer", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		Call gErrObj.LogError() : gErrObj.Clear()
		Resume EXIT_tmrNetAnswer
	End Sub

    Function UInitilize_Network()
        On Error GoTo ERR_Initilize
        ' Any existing comm control is replaced by a network one before the controls are set up.
        gCommControl = Nothing
        gCommControl = New clsNetwork()
        gCommControl.Remote = True
        Me.NetworkControl = True
        MsgQ.frmMsgQueue.bIsNetwork = True


        Call InitilizeControls()
        Dim iCnst As Integer
        ' The connection is opened here only when not running unattended.
        If gSettings.iUnattended = False Then
            iCnst = CommConnection(False, False, False, True)
        End If
EXIT_Initilize:
        On Error Resume Next

        Exit Function

ERR_Initilize:
        Call gErrObj.Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "UInitilize", "", 0, "", "", gWarningLevel, "")
        gErrObj.AddlText = ""
        Call gErrObj.LogError()
        ' Resume Next logs a failing step and still runs the following statements.
        Resume Next

    End Function

	Private Function ProcessTheRing() As Long
		'==============================================================
		' Purpose:      Routing handles ringing modem talk or Network Disconnect
		'               TCP login
		' Inputs:       None
		' Output:       long ZERO if successful
		'               Non-zero if failure
		'==============================================================
		
		' Declare vars
		Dim iReturn As Integer 'Long
		
        On Error GoTo ERR_ProcessTheRing

        Dim vErrorStrings(2) As Object
        Dim vSubstParams(4) As Object

        Exit Function

EXIT_ProcessTheRing: 
		' Kick out
		On Error Resume Next
	
		Exit Function
	
ERR_ProcessTheRing: 
		' Default return value (one way or the other)
		ProcessTheRing = Err.Number

        ' After an error, the ringing flag is cleared. The code then waits one second, drops the
        ' link and reopens the port with the same two-step call as Reinitilize.
        gbRinging = False

        System.Threading.Thread.Sleep(1000)

        gCommControl.ControlDisconnect(Nothing, True)

        iReturn = CommConnection(False, True, False, False)

        If iReturn = 0 Then
            iReturn = CommConnection(False, False, True, False)
        End If

		Call gErrObj.Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ProcessTheRing", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		Call gErrObj.LogError()
		Resume Next
	End Function

	Private Sub GetDetailsEzy(ByVal Response As Object)
		' Parameters:   Response
		'   Response   string representing msg returned by Notify command
		' Usage:        Used to parse the message returned with the Notify
		'                    command to get the Address, Send Buffer size, and Receive
		'                    Buffer size.
		' Remarks:
		
		' Declare vars
		
		' Vars for holding msg chars
		' This is set so that the Account is 3 bytes and the phone is 8 characters
		Dim aPanel(2) As Object
		Dim lPhone1, lPhone2 As Integer
		Dim sTemp As String
        Dim sBuf(4) As Object

        Dim i As Integer
		
		Dim sTempEzy As String
		Dim iPhoneCnt1 As Integer
		
		' Local error handler
		On Error GoTo ErrHandler
        ' get Account in Panel RPS format I.E. 000000-123456
        For i = 23 To 25
            ' A leading zero below 16 keeps each byte at two hex digits. For example, 5 gives "05"
            ' and &H12 gives "12", so bytes 23 to 25 give six characters.
            If Response(i) < 16 Then
                aPanel(lPhone1) = "0" & Hex(Response(i))
            Else
                aPanel(lPhone1) = Hex(Response(i))
            End If
            lPhone1 = lPhone1 + 1
        Next

        ' When byte 22 is 4, only the last two account bytes are used, giving four characters
        ' instead of six.
        If Val(Response(22)) = 4 Then
            UAcctNoNet = aPanel(1) & aPanel(2)
        Else
            UAcctNoNet = aPanel(0) & aPanel(1) & aPanel(2)
        End If

        UPhone = ""
        ' This counts the bytes among 26 to 41 whose hex form contains an F filler nibble. That
        ' count chooses how the phone is read below.
        For i = 26 To 41
            sTempEzy = Hex(Response(i))
            If sTempEzy.Contains("F") Then
                iPhoneCnt1 = iPhoneCnt1 + 1
            End If
        Next i
        ' With more than one filler byte, the phone is the first four bytes as eight hex
        ' characters, F digits included.
        If iPhoneCnt1 > 1 Then
            For i = 26 To 29
                If Response(i) < 16 Then
                    sBuf(lPhone2) = "0" & Hex(Response(i))
                Else
                    sBuf(lPhone2) = Hex(Response(i))
                End If
                lPhone2 = lPhone2 + 1
            Next
            UPhone = sBuf(0) & sBuf(1) & sBuf(2) & sBuf(3)
        Else
            For i = 26 To 41
                sTemp = Hex(Response(i))
                If sTemp.Contains("F") Then
                    ' Digits before the first F are kept and reading stops there. &H3F adds "3",
                    ' &HF3 adds nothing, and byte 15, shown as "F", adds "0".
                    UPhone &= Mid(sTemp, 1, sTemp.IndexOf("F"))
                    If Len(sTemp) = 1 Then
                        UPhone &= "0"
                    End If
                    Exit For
                ElseIf Response(i) < 16 Then
                    UPhone &= "0" & sTemp
                Else
                    UPhone &= sTemp
                End If
            Next
        End If

EXIT_GetDetailsEzy: 
		On Error Resume Next
		
		Exit Sub
	
ErrHandler: 
		Call gErrObj.Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "GetDetailsEzy", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		Call gErrObj.LogError()
		' Resume Next carries on after the failing statement, so a short Response still leaves the
		' fields partly filled.
		Resume Next

	End Sub

	Private Sub GetDetailsGV3(ByVal Data As Object)
		' Parameters:   Data
		'   Data   string representing msg returned by Notify command
		' Usage:        Used to parse the Notify message to get the Address,
		'                    Send Buffer size, or Receive Buffer Size.
		' Remarks:
		
		' Declare vars

        ' Vars for holding msg chars
        Dim i As Integer
        Dim iCntr1 As Integer
        Dim iCntr2 As Integer
        Dim iCntr3 As Integer
        Dim iCntr4 As Integer
        Dim vArcData(4) As Object
        Dim aPanel(11) As Object
        Dim aPhone(1) As Object
        Dim aIP(3) As Object

		

		' Local error handler
		On Error GoTo ErrHandler

        ' Bytes 23 to 27 give a ten-character account, with a leading zero added below 16 so every
        ' byte yields two digits.
        For i = 23 To 27
            If Data(i) < 16 Then
                vArcData(iCntr1) = "0" & Hex(Data(i))
            Else
                vArcData(iCntr1) = Hex(Data(i))
            End If
            iCntr1 += 1
        Next

        UAcctNoNet = vArcData(0) & vArcData(1) & vArcData(2) & vArcData(3) & vArcData(4)
        Dim sAcctNo As String
        sAcctNo = Mid(UAcctNoNet, 1, 6)
        ' A ten-character account starting "000000" is cut to its last four characters, so
        ' "0000001234" becomes "1234".
        If sAcctNo = "000000" Then
            UAcctNoNet = Mid(UAcctNoNet, 7, 10)
        End If
        UPhone = ""
        For i = 28 To 39
            Dim sTemp As String
            sTemp = Hex(Data(i))
            ' An F nibble marks padding. All twelve bytes 28 to 39 are still read, so the filler
            ' is handled digit by digit.
            If sTemp.Contains("F") Then
                ' An F in the low nibble, as in &H5F, keeps only the high digit "5". A leading F,
                ' as in &HF5 or byte 15, gives "0". &HFF adds nothing, because its slot stays
                ' empty.
                If sTemp.IndexOf("F") > 0 Then
                    sTemp = Hex(ShiftIR((Data(i) And &HF0), 4))
                    aPanel(iCntr2) = Hex(sTemp)
                Else
                    If sTemp <> "FF" Then
                        aPanel(iCntr2) = "0"
                    End If
                End If
            ElseIf Data(i) < 16 Then
                aPanel(iCntr2) = "0" & Hex(Data(i))
            Else
                aPanel(iCntr2) = Hex(Data(i))
            End If

            UPhone &= aPanel(iCntr2)
            iCntr2 = iCntr2 + 1
        Next
        ' Hex digits A and B stand for the keypad keys, so "12A" becomes "12#".
        UPhone = Replace(UPhone, "A", "#")
        UPhone = Replace(UPhone, "B", "*")

        UIP = ""
        For i = 43 To 46
            If Data(i) < 16 Then
                aIP(iCntr3) = "0" & Hex(Data(i))
            Else
                aIP(iCntr3) = Hex(Data(i))
            End If
            UIP &= aIP(iCntr3)
            iCntr3 = iCntr3 + 1
        Next
        UPort = ""
        For i = 47 To 48
            If Data(i) < 16 Then
                aPhone(iCntr4) = "0" & Hex(Data(i))
            Else
                aPhone(iCntr4) = Hex(Data(i))
            End If
            UPort &= aPhone(iCntr4)
            iCntr4 = iCntr4 + 1
        Next

EXIT_GetDetailsGV3: 
		On Error Resume Next
		
		Exit Sub
	
ErrHandler: 
		Call gErrObj.Add(CStr(Err.Number.ToString()), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "GetDetailsGV3()", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		Call gErrObj.LogError()
		Resume EXIT_GetDetailsGV3
	End Sub

	Public Function Reinitilize() As Object
		
		On Error GoTo ErrHandler
		
        Dim iCnst As Integer
		
        ' The second call is made only when the first returns zero. Any nonzero result from either
        ' call counts as failure.
        iCnst = CommConnection(False, True, False, False)
		If iCnst = 0 Then
            iCnst = CommConnection(False, False, True, False)
        End If
		
		' Success stops the retry timer. On failure the timer keeps firing, and each tick calls
		' this again.
		If iCnst = 0 Then
			gPortInitlized = True
			UOMCOMTimer.Enabled = False
		Else
			gPortInitlized = False
		End If
		
ErrHandlerExit:
		On Error Resume Next
		
		Exit Function
		
ErrHandler: 
		Call gErrObj.Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Reinitilize", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		Call gErrObj.LogError()
		Resume Next
	End Function

	Private Sub UOMCOMTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UOMCOMTimer.Tick
		Call Reinitilize()
	End Sub

	Public Function DetectRing() As Integer
		
		On Error GoTo ErrHandler
		
		Exit Function
		
ErrHandler: 
		Call gErrObj.Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Reinitilize", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		Call gErrObj.LogError()
		Resume Next
	End Function
End Class
