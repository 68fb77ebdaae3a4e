Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class frmCommInterface
#Region "Declarations"
	Inherits System.Windows.Forms.Form

	'Standard response status variables

	Private m_sData As String
	Private m_bAckReceived As Boolean
	Private g_bAckReceived As Boolean
#End Region

	Public Sub ResponseReceived(ByRef msg As clsMessage)
'**********************************************************************
'Description:
'   Handles the responses from the CommAPI dll
'Parameters:
'   msg {clsMessage}
'Returns:
'   None
'**********************************************************************
		Dim bError As Boolean
		Dim oConn As Object
		Dim iConverted As Integer
		Dim I As Short
		Dim obj As Object
		Dim Response As String
		Dim pnl As clsPanelMsg
		Dim sMsg As String
		Dim tmpNet As clsNetwork
		Dim sRevBuff(3) As String
		Dim sTmp As String
		Dim sVendorVer As String
		Dim nErrNum As Integer
		Dim sTempRevString As String
		Dim nTmp As Short

		I = -1
		On Error GoTo ErrHandler

		Dim vNext As Object

		' Replies meant for other forms are ignored.
		If msg.OwnerName <> Me.Name Then
			'not my message to act on
		Else
			DebugPrint("Callback to " & Me.Name)

			obj = msg.Data
			' A reply with no payload is treated as a failure.
			If IsNothing(obj) Then
				Err.Raise(-2147216503)
			End If
			Response = msg.Name
			pnl = GetGUIDObject(msg.ClientGUID)
			Select Case msg.Name
				Case "Test Comm Path Integrity"
					'UPGRADE_WARNING: Couldn't resolve default property of object obj. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					sMsg = ToString_Renamed(obj, -1, -1)
					' A message that starts with the ping text is not checked as an echo; only a
					' TIMEOUT acts here.
					If InStr(sMsg, m_sPingResponse, CompareMethod.Binary) = 1 Then
						'The panel is responding
						If gCommControl.AbortPending = False Then
							If sMsg = "TIMEOUT" Then
								'If using the VR3, try switching between the two algos to connect.
								If m_CurrControl = eControlType.ctNetwork And gSettings.EncryptionType = NET_RpsTLB.ICommSettings.eEncryptionTypes.EncryptionNone And Not g_bAckReceived Then gTwoFish = Not gTwoFish
								AddStatus(GetMultiString(1361))
							End If
						End If
					Else
						'We have a response.  Could it be from another panel?
						'Let's search for a few other values to see if it matches our
						'request.
						g_bAckReceived = True
						Dim bMatch As Boolean

						bMatch = True

						' The echo payload must hold the bytes 0 to 213 in order starting at
						' offset 22 (obj(22)=0 … obj(235)=213). Any difference means the reply
						' belongs to another request.
						For I = 0 To 213
							If Not (obj(I + 22) = I) Then bMatch = False
						Next I

						If bMatch Then
							AddStatus(m_sPingResponse)
							' This pauses one second between echo rounds.
							System.Threading.Thread.Sleep(1000)
							m_iRetryCount = m_iRetryCount + 1

							'We have pinged the panel 5 times
							If m_iRetryCount > 4 Then
								cmdModemdial.Visible = False
								cmdModemdial.Enabled = False
								ControlButtons(False, False)

								txtPad.Text = ""
								ControlButtons(True, False)
								m_bPinging = False
								cmdCancel.Text = GetMultiString(125)
								cmbConnect_SelectedIndexChanged(cmbConnect, New System.EventArgs())

								'Reset the queue
								FQueue = Nothing
								InitQueue()
								count = 0
							Else
								'Try again
								nErrNum = SMTestComm((Me), 5, False)
								If nErrNum <> gEC_NO_ERROR Then Err.Raise(-2147216503)
							End If


						Else
							'This isn't for us.  Ignore it.
							AddStatus(GetMultiString(1361))
						End If

					End If
				Case "Get Challenge"
					Select Case m_CurrControl
						Case eControlType.ctNetwork
							' oConn is set only for network control.
							tmpNet = gCommControl
							oConn = tmpNet
						Case Else
					End Select
					'UPGRADE_WARNING: Couldn't resolve default property of object obj. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					sMsg = ToString_Renamed(obj, -1, -1)
					If gCommControl.AbortPending = False Then
						If sMsg.Length > 14 Then
							'UPGRADE_WARNING: Couldn't resolve default property of object obj(14). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
							If obj(14) = ECommands.cmdAck Then
								g_bAckReceived = True
								'We received a challenge from the panel.  Let's respond.
								'UPGRADE_WARNING: Couldn't resolve default property of object obj(25). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								'UPGRADE_WARNING: Couldn't resolve default property of object obj(24). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								'UPGRADE_WARNING: Couldn't resolve default property of object obj(23). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								'UPGRADE_WARNING: Couldn't resolve default property of object obj(22). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								sTmp = obj(22) & obj(23) & obj(24) & obj(25)

								'UPGRADE_WARNING: Couldn't resolve default property of object obj(22). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								sTmp = ChallengeDescAlgo(obj(22), obj(23), obj(24), obj(25))
								'UPGRADE_WARNING: Couldn't resolve default property of object vNext. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								vNext = sTmp
								nErrNum = SMEstablishConnection(vNext, (Me), 9, False)
								'UPGRADE_WARNING: Couldn't resolve default property of object sTmp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								sTmp = vNext

							Else
								'No acknowledgment received from the panel.  Timeout.
								GoTo ChallengeTimeout
							End If

						ElseIf sMsg = "TIMEOUT" Then

' A challenge reply without an ack jumps here, so it uses up a retry exactly like a timeout.
ChallengeTimeout:
							m_iRetryCount = m_iRetryCount + 1

							' Once pnl.RetryMax is exceeded, the code logs and raises, so
							' CleanExit disconnects.
							If m_iRetryCount > pnl.RetryMax Then
								sMsg = GetMultiString(280)
								sMsg = ReplaceVariable(sMsg, "MAX", CStr(pnl.RetryMax))
								'UPGRADE_WARNING: Couldn't resolve default property of object vbNull. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								AddLogEntry(sMsg, Nothing)
								AddStatus(GetMultiString(1359))
								Err.Raise(-2147216473)
							Else
								If m_CurrControl = eControlType.ctNetwork And gSettings.EncryptionType = NET_RpsTLB.ICommSettings.eEncryptionTypes.EncryptionNone And Not g_bAckReceived Then gTwoFish = Not gTwoFish
								DebugPrint("Retry " & CStr(m_iRetryCount))
								'Try to submit the panels challenge message.
								If oConn.Connecting Then
									nErrNum = gCommControl.Connect((Me), False)
								Else
									nErrNum = gCommControl.Answer((Me), False)
								End If
								If nErrNum <> gEC_NO_ERROR Then Err.Raise(nErrNum)
							End If
						End If
					End If
				Case "Establish Connection"			'Recieved response from panel. Now notify the panel about security level.
					'UPGRADE_WARNING: Couldn't resolve default property of object obj(14). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					If obj(14) = ECommands.cmdAck Then
						' While a path test is running, an ack goes back into the echo test
						' instead of the passcode.
						If m_bPinging = True Then
							nErrNum = SMTestComm((Me), 5, False)
							If nErrNum <> gEC_NO_ERROR Then Err.Raise(-2147216503)
						Else
							' The status lines show only once, but the passcode is sent on every
							' ack.
							If Not m_bAckReceived Then
								m_bAckReceived = True

								AddStatus(GetMultiString(314))
								AddStatus(GetMultiString(361))

								If cmbConnect.Text = GetMultiString(1830) Then
									ControlButtons(False, False)
								End If
							End If

							'send signal to next state where we actually connect

							'send the passcode
							Dim tNewPasscode As String
							' The passcode is padded or cut to six characters; for example "123"
							' becomes "123000".
							tNewPasscode = New String("0"c, 6)
							VB.Mid(tNewPasscode, 1, Len(txtPassCode.Text)) = VB.Mid(txtPassCode.Text, 1, 6)
							nErrNum = SMPasscode(tNewPasscode, (Me), 5, False)
							If nErrNum <> gEC_NO_ERROR Then Err.Raise(-2147216503)
						End If
					End If
				Case "Passcode Verification"
					If gSettings.iUnattended = 2 Then
						If ForACK() <> 0 Then
							Err.Raise(gEC_NO_ERROR)
						End If
					End If

					gCommControl.Connected = True

					'UPGRADE_WARNING: Couldn't resolve default property of object obj(14). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					If obj(14) = ECommands.cmdAck Then
						AddStatus(GetMultiString(159))
						AddStatus(GetMultiString(160))
						nErrNum = SMGetVerInfo((Me), 5, False)

					Else
						If ClientCallback Is Nothing = False Then
							ClientCallback.DSWriteToActivity(-3, GetMultiString(1956))
						End If
						'UPGRADE_WARNING: Couldn't resolve default property of object obj(15). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
						If obj(15) = 36S Then
							Err.Raise(-2147216504)
						End If
					End If
				Case "Get Version Information"

					gPnlRevision = ""
					' The revision is built from bytes 22 and 23 plus the joined digits of bytes
					' 24 and 25; for example 5, 3, 1 and 2 give "5.3.12".
					For I = 22 To 23
						iConverted = obj(I)
						If gPnlRevision = "" Then
							gPnlRevision = CStr(iConverted)
						Else
							gPnlRevision = gPnlRevision & "." & CStr(iConverted)
						End If
					Next I
					'UPGRADE_WARNING: Couldn't resolve default property of object obj(24). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					iConverted = obj(24) & obj(25)
					gPnlRevision = gPnlRevision & "." & CStr(iConverted)

					' The product byte's hex digits are read as a decimal number; for example 0x21
					' gives "21", which is 21. A byte whose hex form has a letter makes CDbl
					' raise, which ends in ErrHandler.
					If CDbl(Hex(obj(44))) <> gSettings.ProductID Then
						Err.Raise(-2147216486)
					End If

					sTempRevString = GetMultiString(161)
					sTempRevString = ReplaceVariable(sTempRevString, "ROM_REV", gPnlRevision)

					AddStatus(sTempRevString)

					'Let other components know the panel revision
					MakeCallback("GET_REV", gPnlRevision, Nothing)

					'set PIF settings for rev 5 SD, 2 =BC, 3=BA, 4=BD & BE, 5=integrator, 7=VR3, 8=300 series
					'VW=5,30,31,32
					For I = 22 To 25
						' Each revision byte is padded to two digits (7 gives "07"), so param 4 is
						' four digits, such as "0102".
						If Len(obj(I)) < 2 Then
							sRevBuff(I - 22) = "0" & obj(I)
						Else
							sRevBuff(I - 22) = CStr(obj(I))
						End If
					Next I
					gPIF.SetParam(0, 0, 2, sRevBuff(0))
					gPIF.SetParam(0, 0, 3, sRevBuff(1))
					gPIF.SetParam(0, 0, 4, sRevBuff(2) & sRevBuff(3))

					For I = 26 To 38 Step 4
						sVendorVer = ""
						For nTmp = 0 To 3
							If Len(obj(I + nTmp)) < 2 Then
								sVendorVer = sVendorVer & "0" & obj(I + nTmp)
							Else
								sVendorVer = sVendorVer & obj(I + nTmp)
							End If

						Next nTmp
						gPIF.SetParam(0, 0, (I - 2) / 4, sVendorVer)
					Next I
					' The file is saved and then reloaded, so later reads see the values just
					' written.
					gPIF.SavePIF(gPIF.Datfile)
					gPIF.LoadPIF(gPIF.Datfile)

					nErrNum = SMAuthenticated((Me), 5, False)
					If nErrNum <> gEC_NO_ERROR Then Err.Raise(-2147216503)

				Case "RPS Authenticated"
					'UPGRADE_WARNING: Couldn't resolve default property of object obj(14). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					If obj(14) <> ECommands.cmdAck Then Err.Raise(-2147216503)
					nErrNum = GetDSTStatus((Me), 5, False)
				Case "DST Status"
					FQueue.HeartbeatEnabled(True)
					FQueue.DiagRefreshEnabled(True)
					FQueue.Disconnecting = False
					'UPGRADE_WARNING: Couldn't resolve default property of object obj(14). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					If obj(14) = ECommands.cmdAck Then
						'UPGRADE_WARNING: Couldn't resolve default property of object obj(22). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
						If obj(22) = 255 Then
							panel_DST = 1
						Else
							panel_DST = 0
						End If
					Else
						Err.Raise(-2147216503)
					End If
					nErrNum = SMGetPanelMinUTC((Me), 5, False)
					If nErrNum <> gEC_NO_ERROR Then Err.Raise(-2147216503)
				Case "GetPanelMinUTC"
					'UPGRADE_WARNING: Couldn't resolve default property of object obj(14). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					If obj(14) = ECommands.cmdAck Then
						'UPGRADE_WARNING: Couldn't resolve default property of object obj(23). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
						'UPGRADE_WARNING: Couldn't resolve default property of object obj(22). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
						If Val("&H" & Hex(obj(22)) & Hex(obj(23))) = 30583 Then
							'First connection to panel
							bFirstSession = True
							bFirstSessionHistory = True
						Else
							'Second connection to panel (TEMP)
							bFirstSession = False
							'UPGRADE_WARNING: Couldn't resolve default property of object obj(23). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
							'UPGRADE_WARNING: Couldn't resolve default property of object pMFU. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
							pMFU = Val("&H" & Hex(obj(22)) & Hex(obj(23)))

							Dim nPTFVal As Object
							Dim nPTFSign As Object
							nPTFSign = 0
							nPTFVal = 0
							If Not (gPIF Is Nothing) Then
								gPIF.GetParam(58, 0, 1, nPTFSign)
								gPIF.GetParam(57, 0, 1, nPTFVal)
							End If
							' Param 58 is a sign flag applied to the magnitude in param 57. When
							' the two values differ, the PIF value replaces pMFU.
							If nPTFSign <> 0 Then
								nPTFVal = -nPTFVal
							End If

							If pMFU <> nPTFVal Then
								'UPGRADE_WARNING: Couldn't resolve default property of object nPTFVal. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								'UPGRADE_WARNING: Couldn't resolve default property of object pMFU. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								pMFU = nPTFVal
							End If
						End If
					Else
						Err.Raise(-2147216503)
					End If
					' This point is reached only after the panel's time reply is acked. The
					' unattended mode then picks how work starts.
					m_iStatus = 1
					DSCommEvent(NET_RpsTLB.IDSComm.eEventCodes.EventConnected, 0, "-1")
					Select Case gSettings.iUnattended
						Case 0
							DoUnattended(LORRATRAActions)
						Case 1
							ClientCallback.DSStartUONActivity()

						Case 2
							ClientCallback.DSStartUOMActivity()

					End Select

			End Select
		End If

' Errors are suppressed here so that a failing Disconnect cannot re-enter the handler. Disconnect
' runs only after an error.
CleanExit:
		On Error Resume Next
		If bError Then
			Disconnect(0, 48, 5)
		End If
		Exit Sub

ErrHandler:
		' The code is kept in lErrNumber because Clear wipes the Err details logged below.
		lErrNumber = Err.Number
		bError = True
		'UPGRADE_ASSIGN: Err return data can't be passed to an Object parameter. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="4B80C9C0-D5E7-41D2-AC4E-3746D20FB6A8"'
		With gErrObj
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ResponseReceived()", "", 0, "", "", gWarningLevel, "")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		Resume CleanExit
		Resume

	End Sub
End Class
