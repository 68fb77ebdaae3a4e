Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmCommInterface
    Inherits System.Windows.Forms.Form

    '************************************************************************************
    '   MODULE/FILE NAME:   frmCommInterface.frm
    '
    '   DESCRIPTION:        Dialer
    '************************************************************************************

    Private d As String

    Private Sub frmCommInterface_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim Resize As New RPSFont.clsFont
        Call Resize.SetFont(Me.Controls)
        Call VBLM_SetProperties()

        ' Centre the form on the primary screen. Only X and Y are applied, so the zero width and
        ' height are ignored. A 1920-pixel screen and a 400-pixel form give X = 760.
        Call Me.SetBounds(
            CInt(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - VB6.PixelsToTwipsX(Me.Width)) / 2)),
            CInt(VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - VB6.PixelsToTwipsY(Me.Height)) / 2)),
            0,
            0,
            System.Windows.Forms.BoundsSpecified.X Or System.Windows.Forms.BoundsSpecified.Y
        )
        Me.Icon = New System.Drawing.Icon(App_Icon)

    End Sub

    Private Sub frmCommInterface_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed

        On Error GoTo L0

        ' m_iStatus is 2 when there is no comm control, an abort is pending or the line is down.
        ' It is 1 only for a live connection, after the queued messages this form owns have been
        ' aborted.
        If gCommControl IsNot Nothing Then
            If gCommControl.AbortPending Or (gCommControl.Connected = False) Then
                m_iStatus = 2
            Else
                Call FQueue.AbortQueuedMsgOwnedBy(Me.Name)
                m_iStatus = 1
            End If
        Else
            m_iStatus = 2
        End If

        ' The GUID entry is removed on every path. A logged error resumes at the next statement,
        ' so this call still runs.
        Call RemoveGUIDObject(szGUID)

        On Error Resume Next

        Exit Sub
L0:
        Call gErrObj.Add(Err.Number.ToString, "", "", 0, _
                       Today, TimeOfDay, -1, _
                       mcMODULE_NAME, "Form_Unload", _
                       "", 0, "", "", gWarningLevel, "")

        gErrObj.AddlText = ""
        Call gErrObj.LogError()
        Call gErrObj.Clear()

        Resume Next
        Resume

    End Sub


    Private Sub CanIConnect()
        On Error GoTo L1

        ' Answering needs only a port and an init string. Manual and direct connections need no
        ' phone number. A control type not listed here leaves both buttons as they were.
        Select Case m_CurrControl

            Case eControlType.ctAutomatic
                cmdConnect.Enabled = CBool((txtComPort.Text <> "") And (txtInitString.Text <> "") And (txtDataPhone.Text <> "") And (txtPassCode.Text <> ""))

                cmdAnswer.Enabled = CBool((txtComPort.Text <> "") And (txtInitString.Text <> ""))

            Case eControlType.ctCallerID
                cmdConnect.Enabled = CBool((txtComPort.Text <> "") And (txtInitString.Text <> "") And (txtDataPhone.Text <> "") And (txtPassCode.Text <> ""))

                cmdAnswer.Enabled = CBool((txtComPort.Text <> "") And (txtInitString.Text <> ""))


            Case eControlType.ctManualDial
                cmdConnect.Enabled = CBool((txtComPort.Text <> "") And (txtInitString.Text <> "") And (txtPassCode.Text <> ""))


            Case eControlType.ctModemDial

                cmdConnect.Enabled = CBool((txtComPort.Text <> "") And (txtInitString.Text <> "") And (txtDataPhone.Text <> "") And (txtPassCode.Text <> ""))

                cmdAnswer.Enabled = CBool((txtComPort.Text <> "") And (txtInitString.Text <> ""))

            Case eControlType.ctDirect
                cmdConnect.Enabled = CBool((txtComPort.Text <> "") And (txtInitString.Text <> "") And (txtPassCode.Text <> ""))

            Case eControlType.ctVoicemail

                cmdConnect.Enabled = CBool((txtComPort.Text <> "") And (txtInitString.Text <> "") And (txtDataPhone.Text <> "") And (txtPassCode.Text <> ""))


            Case eControlType.ctNetwork

                ' Network connections ignore the modem fields. The host handler checks the host
                ' and then the port.
                Call txtRemoteHost_TextChanged(txtRemoteHost, New System.EventArgs())

        End Select

L0:
        On Error Resume Next

        Exit Sub
L1:
        Call gErrObj.Add(Err.Number.ToString, "", "", 0, _
                       Today, TimeOfDay, -1, _
                       mcMODULE_NAME, "CanIConnect", _
                       "", 0, "", "", gWarningLevel, "")

        gErrObj.AddlText = ""
        Call gErrObj.LogError()

        Resume L0
        Resume

    End Sub


    Private Sub txtComPort_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComPort.TextChanged
        Dim wstrString As String

        wstrString = txtComPort.Text
        ' Any non-digit, or a value above 16, drops the last character. Typing "17" leaves "1".
        ' Setting Text raises this event again, so the shortened text is checked again.
        If ValidateField(wstrString, STR_PORT_CHARS) = False Then
            Beep()
            txtComPort.Text = VB.Left(txtComPort.Text, Len(txtComPort.Text) - 1)
        Else
            If IsNumeric(txtComPort.Text) Then
                If CDbl(txtComPort.Text) > 16 Then
                    Beep()
                    txtComPort.Text = VB.Left(txtComPort.Text, Len(txtComPort.Text) - 1)
                End If
            End If
        End If
        ' Keep the caret at the end after a trim so typing continues in order.
        txtComPort.SelectionStart = Len(txtComPort.Text)
        CanIConnect()
    End Sub

    Private Sub txtInitString_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInitString.TextChanged
        If DefInstance.IsInitializing Then Exit Sub
        CanIConnect()
    End Sub

    Private Sub txtDataPhone_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDataPhone.TextChanged
        CanIConnect()
    End Sub

    Private Sub txtVoicePhone_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtVoicePhone.TextChanged
        If DefInstance.IsInitializing Then Exit Sub
        CanIConnect()
    End Sub

    Private Sub txtPassCode_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassCode.TextChanged
        If DefInstance.IsInitializing Then Exit Sub

        ' Each keystroke pushes the passcode to the global and to the message queue, so they never
        ' lag behind the box.
        gPassCode = txtPassCode.Text
        MsgQ.frmMsgQueue.Passcode = gPassCode

        CanIConnect()
    End Sub

    Private Sub txtPassCode_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassCode.Enter
        ' Select all on entry so typing replaces the old passcode.
        txtPassCode.SelectionStart = 0
        txtPassCode.SelectionLength = Len(txtPassCode.Text)
    End Sub

    Private Sub txtPassCode_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtPassCode.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        txtPassCode.PasswordChar = "*"
        ' A null character is swallowed rather than inserted.
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub txtPassCode_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassCode.Leave
        txtPassCode.PasswordChar = "*"
    End Sub


    Private Sub txtRemoteHost_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRemoteHost.TextChanged

        Dim astrAddress(4) As String

        Dim bytTemp As Byte
        Dim intAddress As Integer

        Dim intPos As Short
        Dim strTemp As String

        If DefInstance.IsInitializing Then Exit Sub

        On Error GoTo ErrorHandler

        strTemp = txtRemoteHost.Text
        For bytTemp = 1 To 4
            intPos = InStr(strTemp, ".")
            If intPos Then
                ' A dot directly after a dot, as in "10..1", rejects the whole entry.
                astrAddress(bytTemp) = Mid(strTemp, intPos + 1, 1)
                If astrAddress(bytTemp) = "." Then
                    GoTo BadAddress
                End If
                astrAddress(bytTemp) = Mid(strTemp, 1, intPos - 1)
                strTemp = Mid(strTemp, intPos + 1, Len(strTemp))
            Else
                astrAddress(bytTemp) = strTemp
                strTemp = ""
            End If

            If (intAddress < 0) Or (intAddress > 255) Then
                GoTo BadAddress
            Else
                GoTo GoodAddress
            End If
BadAddress:
            Beep()
            txtRemoteHost.Text = d
            txtRemoteHost.SelectionStart = 0
            txtRemoteHost.SelectionLength = Len(txtRemoteHost.Text)
            Exit For
GoodAddress:
        Next bytTemp

        d = txtRemoteHost.Text
        If (txtRemoteHost.Text = "") Or (txtRemoteHost.Text = "0.0.0.0") Then
            cmdConnect.Enabled = False
            cmdTestNetwork.Enabled = False
            cmdTestPanel.Enabled = False
        Else
            cmdTestNetwork.Enabled = True
            Call txtRemotePort_TextChanged(txtRemotePort, New System.EventArgs())
        End If
MyExit:
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Call gErrObj.Add(Err.Number.ToString, "", "", 0, _
                       Today, TimeOfDay, -1, _
                       mcMODULE_NAME, "txtRemoteHost_Change", _
                       "", 0, "", "", gWarningLevel, "")

        gErrObj.AddlText = ""
        Call gErrObj.LogError()
        Call gErrObj.Clear()

        Resume MyExit
        Resume

    End Sub

    Private Sub txtRemotePort_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRemotePort.TextChanged

        If DefInstance.IsInitializing Then
            Exit Sub
        End If

        On Error GoTo ErrorHandler

        ' Connect and Test Panel come on only when both host and port are filled. A port with no
        ' host leaves them unchanged.
        If txtRemotePort.Text = "" Then
            cmdConnect.Enabled = False
            cmdTestPanel.Enabled = False
        Else
            If (txtRemoteHost.Text <> "") Then
                cmdConnect.Enabled = True
                cmdTestPanel.Enabled = True
            End If
        End If

MyExit:
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Call gErrObj.Add(Err.Number.ToString, "", "", 0, _
                       Today, TimeOfDay, -1, _
                       mcMODULE_NAME, "txtRemotePort_Change", _
                       "", 0, "", "", gWarningLevel, "")

        gErrObj.AddlText = ""
        Call gErrObj.LogError()
        Call gErrObj.Clear()

        Resume MyExit
        Resume

    End Sub

    ''' <summary>
    ''' Runs up to three stages in a fixed order: port, then control init, then dial or answer. Each
    ''' optional flag skips one stage. Returns 0 on success or the raised error number. Each stage
    ''' checks AbortPending first and raises -2147216501 if an abort was asked for. DoEvents lets a
    ''' pending abort click be seen before the check.
    ''' </summary>
    Private Function CommConnection( _
            Optional ByRef bAnswer As Boolean = False, _
            Optional ByRef bSetPort As Boolean = True, _
            Optional ByRef bInitControl As Boolean = True, _
            Optional ByRef bConnect As Boolean = True) As Integer

        On Error GoTo ErrorHandler

        Dim rtn As Integer, szMsg As String

        Call ControlButtons(False, True)

        If bSetPort Then
            Call System.Windows.Forms.Application.DoEvents()
            If (gCommControl.AbortPending = False) Then
                rtn = gCommControl.PortPrep(Me, True)

                If (rtn) Then
                    If ClientCallback IsNot Nothing Then
                        szMsg = GetMultiString(1954)

                        szMsg = ReplaceVariable(szMsg, "COMPORT", gSettings.CommPort)
                        Call ClientCallback.DSWriteToActivity(-1, szMsg)
                    End If
                    ' A port that fails to open is written to the activity log with the configured
                    ' port and clears the ringing flag before failing.
                    gbRinging = False
                    Err.Raise(-2147216494)
                End If
            Else
                Err.Raise(-2147216501)
            End If
        End If

        If bInitControl Then
            Call System.Windows.Forms.Application.DoEvents()
            If (gCommControl.AbortPending = False) Then
                If bAnswer Then
                    Call AddStatus(GetMultiString(153))
                Else
                    Call AddStatus(GetMultiString(154))
                End If

                rtn = gCommControl.ControlInitialize(Me, True)

                ' ControlInitialize returning -2147216490 is let through as success. Any other
                ' non-zero value fails.
                If ((rtn <> 0) And (rtn <> -2147216490)) Then
                    If ClientCallback IsNot Nothing Then
                        ClientCallback.DSWriteToActivity(-2, GetMultiString(1955))
                    End If
                    Err.Raise(-2147216493)
                End If
            Else
                Err.Raise(-2147216501)
            End If
        End If

        If bConnect Then
            If (gCommControl.AbortPending = False) Then
                If (bAnswer) Then
                    rtn = gCommControl.Answer(Me, 1)
                Else
                    rtn = gCommControl.Connect(Me, 1)
                End If

                If rtn Then
                    Err.Raise(-2147216484)
                End If
            Else
                Err.Raise(-2147216501)
            End If
        End If

        ' Only the connection types named by strings 1830 and 1356 keep the buttons as they are.
        ' Under 1830, rtn holds the result of the last stage that ran, and the modem dial button
        ' is shown only if that was 0.
        If (cmbConnect.Text <> GetMultiString(1830)) And (cmbConnect.Text <> GetMultiString(1356)) Then
            Call ControlButtons(False, False)
        Else
            If (cmbConnect.Text = GetMultiString(1830)) Then
                If (rtn = 0) Then
                    cmdModemdial.Visible = True
                    Call cmdModemdial.SetBounds(266, 72, 87, 25)
                    cmdModemdial.Enabled = True
                End If
                Call Me.Refresh()
            End If
        End If

        gCommControl.Connected = False
        CommConnection = 0
MyExit:

        On Error Resume Next

        Exit Function
ErrorHandler:
        ' The caller gets the error number as the return value. Callers test for non-zero.
        CommConnection = Err.Number

        Call gErrObj.Add(Err.Number.ToString, "", "", 0, _
                       Today, TimeOfDay, -1, _
                       mcMODULE_NAME, "CommConnection()", _
                       "", 0, "", "", gWarningLevel, "")

        gErrObj.AddlText = ""
        Call gErrObj.LogError()

        Resume MyExit

    End Function


    ''' <summary>
    ''' Sends the passcode to the panel. Returns 0 or the raised error number.
    ''' </summary>
    Private Function ConnectToPanel( _
            Optional ByRef bCallBack As Boolean = False) As Integer

        On Error GoTo ErrorHandler

        Dim rtn As Integer, szMsg As String

        ' A callback only answers the line. It skips port setup and control init, so the port must
        ' already be prepared.
        If bCallBack Then
            rtn = CommConnection(True, False, False, True)
            If (rtn) Then
                Err.Raise(rtn)
            End If
        End If

        Call System.Windows.Forms.Application.DoEvents()

        If (gCommControl.AbortPending = False) Then

            ' The status line is skipped when the control's name matches string 1356.
            If (gCommControl.Name <> GetMultiString(1356)) Then
                Call AddStatus(GetMultiString(361))
            End If

            szMsg = "123456"
            rtn = SMPasscode(szMsg, Me, 5, False)

            ' Any non-zero passcode result is reported as -2147216503, and the original code is
            ' lost.
            If (rtn) Then
                Err.Raise(-2147216503)
            End If
        Else
            Err.Raise(-2147216501)
        End If

        ConnectToPanel = 0
MyExit:

        On Error Resume Next

        Exit Function
ErrorHandler:

        ConnectToPanel = Err.Number

        Call gErrObj.Add(Err.Number.ToString, "", "", 0, _
                       Today, TimeOfDay, -1, _
                       mcMODULE_NAME, "ConnectToPanel()", _
                       "", 0, "", "", gWarningLevel, "")

        gErrObj.AddlText = ""
        Call gErrObj.LogError()


        Resume MyExit

    End Function


End Class
