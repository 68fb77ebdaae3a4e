' Drives an AT-command modem through an MSComm ActiveX control to dial, answer, hang up and
' exchange single bytes, behind the _IControlType interface. Most operations go through
' ModemTextCmd, which writes a command, polls the port's input buffer and maps the reply to 0
' (success text), 1 (failure text), 2 (no answer in time) or 3 (BUSY). Connect, Answer,
' ControlInitialize and ControlDisconnect turn those codes into raised errors. ModemTextCmd only
' sends while the port is open, so PortPrep must run before ControlInitialize, Connect or Answer.
' The command methods catch their own errors, log them through gErrObj and return the error number
' instead of throwing; m_bAbortPending is checked inside the waiting loops so an abort cuts them
' short.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.ControlChars

Imports NET_MultiString.MultiString

Friend Class clsModem
    Implements _IControlType

    ' -------------------------------------------------
    '   Custom Modem Interface
    ' -------------------------------------------------

    Private Const mcMODULE_NAME As String = "clsModem"

    ''' <summary>
    ''' The MSComm control every method reads and writes; the constructor points it at either the
    ''' form's control or the shared unattended control, so its port state is shared with other code
    ''' that holds that control.
    ''' </summary>
    Public CommControl As AxMSCommLib.AxMSComm

    ''' <summary>
    ''' The line settings below are copied from gSettings in the constructor; PortPrep configures
    ''' the port from the registry string rather than from these fields.
    ''' </summary>
    Public BaudRate As Integer
    Public DataBits As Short
    Public Parity As String
    Public PreDialInit As String
    Public PostDialString As String
    Public ResetCmd As String
    Public StopBits As Short
    Public DataPhone As String
    Public CommPort As Short
    Private m_iGoodbyeOption As Short
    Private m_lTimeoutSeconds As Integer

    ' Public Properties
    Private m_sName As String
    Private m_bRemote As Boolean
    Private m_bCallbackSet As Boolean
    Private m_bConnected As Boolean
    ''' <summary>
    ''' Polled by the wait loops in ModemTextCmd and ControlInitialize and at the exit of Connect;
    ''' once set, those methods stop waiting and Connect reports ABORT_CONNECTION.
    ''' </summary>
    Private m_bAbortPending As Boolean
    Private m_bAbortWorkInProgress As Boolean

    ' ------------------------------------------------------------
    '   Control Disconnect - DTR Toggle and Attention sequence
    ' ------------------------------------------------------------
    Private Function ControlDisconnect(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlDisconnect
        On Error GoTo ControlError
        ControlDisconnect = 0
        ' Cleared first, so the object reports not connected even if the hang-up steps below fail.
        m_bConnected = False
        If CommControl.PortOpen Then
            ' Only a remote link gets the escape-and-hang-up sequence; otherwise the port is
            ' simply closed.
            If m_bRemote Then
                System.Windows.Forms.Application.DoEvents()
                ' The roughly one-second quiet periods before and after "+++" are needed for the
                ' modem to treat it as an escape to command mode rather than as data, after which
                ' ATH hangs up.
                System.Threading.Thread.Sleep(1100)
                ModemTextCmd("+++", "OK", "ERROR", 1)
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(1000)
                ModemTextCmd("ATH", "OK", "ERROR", 1)
            End If

            ' Closing the port also drops DTR, which ends the call even when the escape sequence
            ' got no OK.
            CommControl.PortOpen = False
            ' Clears the shared ringing flag so a later answer cycle does not act on a stale ring.
            gbRinging = False
        Else
            DebugPrint("Port is closed...")
        End If

        On Error Resume Next
        Exit Function
ControlError:
        ControlDisconnect = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, _
                -1, mcMODULE_NAME, "ControlDisconnect()", "", _
                0, "", "", gWarningLevel)
            .AddlText = ""
            .LogError()
        End With
        ' Resume Next logs the error and continues with the next statement. The remaining steps
        ' therefore still run, and the function returns the error number.
        Resume Next
    End Function

    ' ------------------------------------------------------------
    '   Control Ringing
    ' ------------------------------------------------------------
    Private Function ControlRinging(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlRinging
        Dim sMessage As String
        On Error GoTo ControlError
        'After going to modem wait for RING
        Dim lRetValue As Integer = ModemTextCmd("", "RING", "ERROR", gCallBackTime)
        If lRetValue Then
            sMessage = GetMultiString(157)
            sMessage = ReplaceVariable(sMessage, "APP_NAME", "RPS")
            MsgBox(GetMultiString(309) & vbNewLine & GetMultiString(310), MsgBoxStyle.OkOnly, sMessage)
            ' The raised error is caught below, logged, and its number becomes the return value
            ' after the user has seen the message box.
            Err.Raise(ERR_INCOMINGRINGINGNG)
        Else
            If Not frm Is Nothing Then
                frm.AddStatus(GetMultiString(311))
            End If
        End If

        ControlRinging = 0
Exit_Function:

        On Error Resume Next
        Exit Function
ControlError:
        ControlRinging = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, , , 0, Today, TimeOfDay, -1, _
                                mcMODULE_NAME, "ControlRinging()", , 0, , , gWarningLevel)
            .AddlText = ""
            .LogError()
        End With
        Resume Exit_Function
    End Function

    ' ------------------------------------------------------------
    '   Connect
    ' ------------------------------------------------------------
    Private Function Connect(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.Connect
        Dim sCommand As String
        Dim lRetValue As Integer
        Dim iPause As Short ' Seconds to pause after dialing
        Dim iPauseVoice As Short


        On Error GoTo ControlError
        ' The status line uses the phone number kept in DataPhone.
        If bDisplay And Not frm Is Nothing Then
            sCommand = GetMultiString(312)
            sCommand = ReplaceVariable(sCommand, "PHONE", DataPhone)
            frm.AddStatus(sCommand)
        End If

        ' The dial sequence is chosen by comparing the combo box text against localized strings,
        ' so the branch depends on the current language table returning the same text the combo
        ' box shows.
        Select Case frm.cmbConnect.Text
            Case GetMultiString(1828)    'DIAL MODEM
                sCommand = "ATDT" & DataPhone
                lRetValue = ModemTextCmd(sCommand, "CONNECT", "NO CARRIER", 120)
            Case GetMultiString(1830)    'MODEM CALLBACK
                ' With bModemdial set, this branch dials the fixed tone sequence and then waits
                ' for PANEL READY; the flag is cleared first so the next callback attempt uses the
                ' voice-dial path below.
                If bModemdial Then
                    bModemdial = False
                    sCommand = "ATDT#*#*#*"
                    lRetValue = ModemTextCmd(sCommand, "CONNECT", "NO CARRIER", 120)
                    If lRetValue = 0 Then
                        lRetValue = ModemTextCmd("", "PANEL READY", "ERROR", gCallBackTime)
                    End If
                Else
                    sCommand = "ATDT" & DataPhone & ";"
                    ' Voice dial: the command ends with ";" so the modem returns to command mode
                    ' after dialing, and no reply is read, only a fixed wait.
                    lRetValue = ModemTextCmdVoice(sCommand)
                    frm.Refresh()
                End If
            Case GetMultiString(1827)    'DIAL PANEL VOICE
                ' Commas make the modem pause between the repeated tone groups that follow the
                ' phone number; after CONNECT, a second wait with an empty command looks for PANEL
                ' READY for up to gCallBackTime seconds.
                sCommand = "ATDT" & DataPhone & ",#*#,#*#,#*#,#*#,#*#,#*#"
                lRetValue = ModemTextCmd(sCommand, "CONNECT", "NO CARRIER", 120)
                If lRetValue = 0 Then
                    lRetValue = ModemTextCmd("", "PANEL READY", "ERROR", gCallBackTime)
                End If
            Case GetMultiString(1829)    ' DIAL-PANEL
                sCommand = "ATDT#*#*#*"
                lRetValue = ModemTextCmd(sCommand, "CONNECT", "NO CARRIER", 120)
                If lRetValue = 0 Then
                    lRetValue = ModemTextCmd("", "PANEL READY", "ERROR", gCallBackTime)
                End If
            Case GetMultiString(1831)    'MODEM CALLBACK-PANEL DIAL
                sCommand = "ATDT#*#*#*"
                If lRetValue = 0 Then
                    lRetValue = ModemTextCmd(sCommand, "CONNECT", "NO CARRIER", 120)
                End If
                If lRetValue = 0 Then
                    lRetValue = ModemTextCmd("", "PANEL READY", "ERROR", gCallBackTime)
                End If
            Case GetMultiString(1832)    ' DIAL MODEM-PANEL VOICE
                sCommand = "ATDT" & DataPhone
                ' Voice call first, then after the configured pause the modem is escaped and hung
                ' up, another configured pause passes, and the number is redialled as a data call
                ' with the tone groups appended.
                lRetValue = ModemTextCmdVoice(sCommand)

                '20021007
                lRetValue = gPIF.GetParam(55, 0, 3, iPauseVoice)
                ' iPauseVoice is in seconds, so a value of 3 gives a 3000 ms sleep; the GetParam
                ' result overwrites lRetValue but is replaced by the data dial result further
                ' down.
                System.Threading.Thread.Sleep(iPauseVoice * 1000) 'milliseconds

                ModemTextCmd("+++", "OK", "ERROR", 1)
                System.Windows.Forms.Application.DoEvents()

                ModemTextCmd("ATH", "OK", "ERROR", 1)

                sCommand = "ATDT" & DataPhone & ",#*#,#*#,#*#,#*#,#*#,#*#"
                lRetValue = gPIF.GetParam(55, 0, 4, iPause)
                System.Threading.Thread.Sleep(iPause * 1000) 'milliseconds

                lRetValue = ModemTextCmd(sCommand, "CONNECT", "NO CARRIER", 120)
                If lRetValue = 0 Then
                    lRetValue = ModemTextCmd("", "PANEL READY", "ERROR", gCallBackTime)
                End If

        End Select

        ' Result codes from ModemTextCmd become errors: 2 means nothing matched before the
        ' timeout, 1 the failure text, 3 BUSY; any other nonzero value is already an error number
        ' and is raised as is.
        If lRetValue Then
            If lRetValue = 2 Then ' NO REPLY
                Err.Raise(ERR_MODEM_COMMUNICATE)
            ElseIf lRetValue = 1 Then ' NO CONNECT
                Err.Raise(ERR_NOCARRIER)
            ElseIf lRetValue = 3 Then ' CONNECT BUSY
                Err.Raise(ERR_MODEM_BUSY)
            Else
                Err.Raise(lRetValue)
            End If
        End If
        ' Reached only when lRetValue is 0, since every nonzero value raises above.
        m_bConnected = True


        Connect = lRetValue

Exit_Function:

        On Error Resume Next
        ' Runs on both the success and the error path, so an abort requested during dialing
        ' overrides any other result with ABORT_CONNECTION and leaves the object disconnected.
        If m_bAbortPending Then
            m_bConnected = False
            Connect = ABORT_CONNECTION
            Exit Function
        End If
        If lRetValue = ABORT_CONNECTION Then
            Exit Function
        End If
        ' The final status line is skipped in callback mode unless bModemdial is still set at this
        ' point; on success it pauses half a second before returning.
        If frm.cmbConnect.Text <> _
           GetMultiString(1830) Or _
            (frm.cmbConnect.Text = GetMultiString(1830) And _
             bModemdial) Then
            If lRetValue Then
                If Not frm Is Nothing Then frm.AddStatus(GetMultiString(313))
            Else
                If Not frm Is Nothing Then frm.AddStatus(GetMultiString(314))
                System.Threading.Thread.Sleep(500)
            End If
        End If
        Exit Function

ControlError:
        Connect = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, , , 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "Connect()", , 0, , , gWarningLevel)
            .AddlText = ""
            ' Unlike the other handlers, a Connect failure is also shown to the user before it is
            ' logged.
            .MsgBox_Renamed()
            .LogError()
        End With
        Resume Exit_Function
    End Function

    ' ------------------------------------------------------------
    '   Prepare Communications Port
    '       1. If communications port is open, close it
    '       2. Read unattended mode baud settings from
    '           HKEY_CURRENT_USER\SOFTWARE\<company>\<product>
    '           and set communications port to these values
    '       3. Open communications port
    ' ------------------------------------------------------------
    Private Function PortPrep(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.PortPrep
        Dim sSettings As String

        On Error GoTo ErrControl
        If Not frm Is Nothing Then frm.AddStatus(GetMultiString(315))
        ' The port must be closed before CommPort can be changed; if it is still open afterwards
        ' the method fails with ERR_PORTPREP.
        If CommControl.PortOpen Then CommControl.PortOpen = False
        CommControl.CommPort = CShort(gSettings.CommPort)
        If CommControl.PortOpen Then Err.Raise(ERR_PORTPREP)
        System.Threading.Thread.Sleep(500)

        ' The value is an MSComm settings string of baud, parity, data bits and stop bits; the
        ' default is used when the registry entry is missing.
        sSettings = ReadFromRegistry("RPS", "UOM", _
            "UnattendedBaudRate", "2400,n,8,1")
        CommControl.Settings = sSettings
        ' InputLen 0 makes each read of Input return everything in the receive buffer, which
        ' ModemTextCmd relies on.
        CommControl.InputLen = 0
        CommControl.PortOpen = True

        PortPrep = 0
' Despite its name this label is also the normal exit; the success path falls through to it.
ControlError:

        On Error Resume Next
        ' Whatever happened earlier, a port that is still closed here replaces the result with
        ' ERR_PORTPREP, so a caller gets that code instead of the original error number.
        If Not CommControl.PortOpen Then
            If Not frm Is Nothing Then frm.AddStatus(GetMultiString(316))
            PortPrep = ERR_PORTPREP
        End If
        Exit Function

ErrControl:
        PortPrep = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, , , 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "PortPrep()", , 0, , , gWarningLevel)
            .AddlText = ""
            .LogError()
        End With
        Resume ControlError
    End Function

    ' ------------------------------------------------------------
    '   Control Initialize
    ' ------------------------------------------------------------
    Private Function ControlInitialize(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlInitialize
        Dim iCount As Short
        Dim lRetValue As Integer

        ' The reset command is tried at most four times, each waiting up to 100 s plus the
        ' fixed 2.1 s, so about 408 s in the worst case.
        Const MAX_RESET_RETRIES As Short = 3
        On Error GoTo ErrControl

        Do
            ' Checked before each reset attempt so an abort requested during the previous wait
            ' ends the loop at once.
            If m_bAbortPending Then Err.Raise(ABORT_CONNECTION)

            lRetValue = ModemTextCmd(ResetCmd, "OK", "ERROR", 100)
            ' A failed reset is retried while fewer than MAX_RESET_RETRIES retries have been made;
            ' iCount starts at 0, so attempts run with iCount 0, 1, 2 and 3 before the error is
            ' raised.
            If (lRetValue And Not m_bAbortPending) And (iCount < MAX_RESET_RETRIES) Then
                iCount = iCount + 1
            Else
                ' An abort during a failed reset leaves the loop without raising ERR_MODEMRESET;
                ' the check after the loop then raises ABORT_CONNECTION instead.
                If lRetValue And Not m_bAbortPending Then
                    If Not frm Is Nothing Then frm.AddStatus(GetMultiString(317))
                    Err.Raise(ERR_MODEMRESET)
                End If
                Exit Do
            End If
        Loop

        If m_bAbortPending Then Err.Raise(ABORT_CONNECTION)

        ' The init string from gSettings runs only after a successful reset; a failure shows two
        ' status lines and returns ERR_MODEM_INIT.
        lRetValue = ModemTextCmd(PreDialInit, "OK", "ERROR", 100)
        If lRetValue And Not m_bAbortPending Then
            If Not frm Is Nothing Then frm.AddStatus(GetMultiString(318))
            If Not frm Is Nothing Then frm.AddStatus(GetMultiString(319))
            Err.Raise(ERR_MODEM_INIT)
        End If

        ControlInitialize = 0
ControlError:

        On Error Resume Next
        Exit Function

ErrControl:
        ControlInitialize = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, , , 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "ControlInitialize()", , 0, , , gWarningLevel)
            .AddlText = ""
            .LogError()
        End With
        Resume ControlError
    End Function

    ' ----------------------------------------------------------
    '   Send Modem Text Command and Wait for Response
    ' ----------------------------------------------------------
    Public Function ModemTextCmd(ByRef szATCmd As String, ByRef szSuccessResponse As String, _
        ByRef szFailResponse As String, ByRef lTimeOut As Integer) As Integer

        ' Returns 0 for success
        Dim sResponses As Object
        Dim sIndex As Object

        On Error GoTo ControlError
        ' Parallel tables: slot i holds the word reply and its numeric form, so a modem in numeric
        ' result mode ("1" + CR) is matched against the same success or failure text as one
        ' sending "CONNECT".
        sResponses = New Object() {"OK", "CONNECT", "RING", "NO CARRIER", "ERROR"}
        sIndex = New Object() {"0", "1", "2", "3", "4"}

        Dim sResp As String

        Dim i As Short

        Dim lExpiration As Integer
        Dim abByteArray() As Byte


        'set the modem back to the string mode
        CommControl.InputMode = MSCommLib.InputModeConstants.comInputModeText
        CommControl.InBufferCount = 0
        CommControl.InputLen = 0
        CommControl.RThreshold = 0
        sResp = ""

        ' Send Command
        If CommControl.PortOpen Then
            ' The escape sequence must go out without a trailing carriage return; every other
            ' command is ended with CR, including an empty one.
            If szATCmd = "+++" Then
                CommControl.Output = szATCmd
            Else
                CommControl.Output = szATCmd & vbCr
            End If
            ' Anything already waiting in the buffer is kept as the start of the reply.
            sResp = CommControl.Input
            If Len(szATCmd) > 0 Then
                abByteArray = System.Text.Encoding.Unicode.GetBytes(szATCmd)
                Call AddLogEntry(GetMultiString(320), abByteArray)
            End If
        Else
            GoTo Exit_Sub
        End If

        ' Default result is 2 (no reply); it only changes if a reply is recognised before the
        ' deadline.
        ModemTextCmd = 2
        ' The deadline is seconds since midnight, rounded to a whole number on assignment to
        ' Integer; with lTimeOut 120 the loop ends about 120 s after the send, the first 2.1 s
        ' spent in the sleep below.
        lExpiration = System.DateTime.Now.TimeOfDay.TotalSeconds + lTimeOut
        System.Threading.Thread.Sleep(2100)

        Do Until ((System.DateTime.Now.TimeOfDay.TotalSeconds) > lExpiration Or m_bAbortPending)
            ' DoEvents lets queued UI messages run while waiting, so an abort flag set through
            ' AbortPending in the meantime is seen on the next pass.
            System.Windows.Forms.Application.DoEvents()
            If Not CommControl.PortOpen Then
                ' A port closed while waiting, as ControlDisconnect does, ends the wait through
                ' the error handler with ABORT_CONNECTION as the result.
                Err.Raise(ABORT_CONNECTION)
            End If
            sResp = sResp & CommControl.Input
            If Len(szATCmd) > 0 Then
                ' When the modem echoes the command, the first Len(szATCmd) characters are
                ' dropped; this removes the echo when it begins the buffer, so the command text
                ' itself cannot match a response.
                If InStr(sResp, szATCmd) > 0 Then
                    sResp = Mid(sResp, Len(szATCmd) + 1)
                    DebugPrint("Echo [" & szATCmd & "] REMOVED")
                End If
            End If

            ' The success text is checked first, so it wins when a failure text is also in the
            ' buffer; the failure and busy texts come before the numeric result codes.
            If InStr(sResp, szSuccessResponse) <> 0 Then
                ModemTextCmd = 0
                Exit Do
            ElseIf InStr(sResp, szFailResponse & vbCrLf) Then
                'did not like comparison string by itself because it
                'yielded false equals when strSend_NO_CARRIER not
                'here
                ModemTextCmd = 1
                Exit Do
            ElseIf InStr(sResp, "BUSY") Then
                ModemTextCmd = 3
                Exit Do
            ElseIf Len(sResp) > 0 Then
                ' Numeric codes are tried in table order and the first code that matches either
                ' text wins; a code matching neither leaves the loop running. Example: success
                ' text "CONNECT" and buffer "1" + CR gives slot 1 and a result of 0.
                For i = 0 To UBound(sResponses)
                    If InStr(sResp, CStr(i) & vbCr) Then
                        If (sResponses(i) = szSuccessResponse) Or _
                           (sIndex(i) = szSuccessResponse) Then
                            ModemTextCmd = 0
                            GoTo Exit_Function
                        ElseIf sResponses(i) = szFailResponse Or _
                               sIndex(i) = szFailResponse Then
                            ModemTextCmd = 1
                            GoTo Exit_Function
                        End If
                    End If
                Next i
            End If
        Loop
Exit_Function:

        ' Every way out of the wait loop lands here, so each outcome, timeouts included, is
        ' written to the session log with the text received.
        Select Case ModemTextCmd
            Case 0
                Call AddLogEntry(GetMultiString(321), sResp)
            Case 1
                Call AddLogEntry(GetMultiString(322), sResp)
            Case 3
                Call AddLogEntry(GetMultiString(323), sResp)
            Case 2
                Call AddLogEntry(GetMultiString(324), sResp)
            Case Else
                Call AddLogEntry(GetMultiString(325), Nothing)
        End Select

Exit_Sub:

        On Error Resume Next
        Exit Function

ControlError:
        ModemTextCmd = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, , , 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "ModemTextCmd()", , 0, , , gWarningLevel)
            .AddlText = ""
            .LogError()
        End With
        Resume Exit_Sub
    End Function

    ''' <summary>
    ''' Sends a dial command without reading any reply and simply waits ten seconds, since a voice
    ''' call produces no CONNECT to wait for.
    ''' </summary>
    Private Function ModemTextCmdVoice(ByRef szATCmd As String) As Integer

        ' Returns 0 for success

        'set the modem back to the string mode
        On Error GoTo ControlError

        CommControl.InputMode = MSCommLib.InputModeConstants.comInputModeText
        CommControl.InBufferCount = 0
        CommControl.InputLen = 0
        CommControl.RThreshold = 0

        ' Send Command
        If CommControl.PortOpen Then
            If szATCmd = "+++" Then
                CommControl.Output = szATCmd
            Else
                CommControl.Output = szATCmd & vbCr
            End If
            System.Threading.Thread.Sleep(10000)
            ModemTextCmdVoice = 0
        End If
Exit_Sub:

        On Error Resume Next
        Exit Function

ControlError:
        ModemTextCmdVoice = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, , , 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "ModemTextCmd()", , 0, , , gWarningLevel)
            .AddlText = ""
            .LogError()
        End With
        Resume Exit_Sub
    End Function

    ' ----------------------------------------------------------
    '   Answer - Modems answer call or change baud rate on 7400
    ' ----------------------------------------------------------
    Private Function Answer(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.Answer
        Dim lRetValue As Integer
        Dim b7400Panel As Boolean
        On Error GoTo ErrControl
        ' The gbIs7400Panel case answers by listening at 300 baud for the panel's marker bytes
        ' instead of sending ATA, then switches the port to the line settings that match the
        ' marker seen.
        If gbIs7400Panel Then
            gbIs7400PanelBaud = False
            ' Settings can be changed while the port is open; the 2.5 s pause gives the line time
            ' to settle before bytes are read.
            CommControl.Settings = "300,N,8,1"
            System.Threading.Thread.Sleep(2500)
            ' CheckPanelBaud returns 0 or an error number and sets b7400Panel True only when the
            ' marker byte was &H77.
            lRetValue = CheckPanelBaud(b7400Panel)
            If lRetValue Then Err.Raise(lRetValue)
            If b7400Panel Then
                CommControl.Settings = "300,O,8,2"
                gbIs7400PanelBaud = True
            Else
                CommControl.Settings = "110,O,8,2"
                gbIs7400PanelBaud = False
            End If
        Else
            If Not frm Is Nothing Then frm.AddStatus(GetMultiString(326))
            System.Threading.Thread.Sleep(1200)
            ' Normal answer: ATA after a 1.2 s pause, waiting up to 120 s for CONNECT; a BUSY
            ' result (3) reaches the Else branch and is raised as error 3.
            lRetValue = ModemTextCmd("ATA", "CONNECT", "NO CARRIER", 120)
            If lRetValue Then
                If lRetValue = 2 Then ' NO REPLY
                    Err.Raise(ERR_MODEM_COMMUNICATE)
                ElseIf lRetValue = 1 Then ' NO CONNECT
                    Err.Raise(ERR_NOCARRIER)
                Else
                    Err.Raise(lRetValue)
                End If
            End If
            m_bConnected = True
        End If

        Answer = 0

ControlError:

        On Error Resume Next
        Exit Function
ErrControl:
        Answer = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, _
                -1, mcMODULE_NAME, "Answer()", "", _
                0, "", "", gWarningLevel)
            .AddlText = ""
            .LogError()
        End With
        Resume ControlError
    End Function

    ' ----------------------------------------------------------
    '   Get Character from Communication Port
    ' ----------------------------------------------------------
    Public Function GetCharacter(ByRef cNewChar As Byte, ByVal lTimeoutSeconds As Integer) As Integer
        Dim aNewChar As Object
        Dim fExitTime As Single
        Dim bGotChar As Boolean

        On Error GoTo GetCharacterError

        ' Deadline in seconds since midnight held as Single; the loop below polls the buffer
        ' without sleeping until a byte arrives or this passes.
        fExitTime = DateTime.Now.TimeOfDay.TotalSeconds + lTimeoutSeconds

        ' Binary mode with InputLen 1 makes Input return a one-element byte array, hence the index
        ' 0 read below.
        CommControl.InputLen = 1
        CommControl.InputMode = MSCommLib.InputModeConstants.comInputModeBinary
        bGotChar = False
        Do
            If CommControl.InBufferCount > 0 Then
                aNewChar = CommControl.Input
                bGotChar = True
            End If
        Loop Until (System.DateTime.Now.TimeOfDay.TotalSeconds > fExitTime) Or _
                   bGotChar

        If bGotChar Then
            cNewChar = aNewChar(0)
        Else
            ' A timeout is reported as ERR_WAITFORCHAR; CheckPanelBaud tests for exactly this
            ' value to tell a timeout apart from other read failures.
            Err.Raise(ERR_WAITFORCHAR)
        End If

        GetCharacter = 0

exit_function:

        ' 20010621 Duplicate errors suppressed when communications errors cause multiple
        ' simultaneous iterations of GetCharacter()
        On Error Resume Next
        Exit Function
GetCharacterError:
        GetCharacter = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, , , 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "GetCharacter()", , 0, , , gWarningLevel)
            .AddlText = ""
            .LogError()
        End With
        Resume exit_function
    End Function

    ' ---------------------------------------
    '   Send Data
    ' ---------------------------------------
    Private Function SendData(ByRef msg As clsMessage) As Integer Implements _IControlType.SendData
        ' Forwards to SendCmd and returns its result unchanged.
        SendData = SendCmd(msg)
    End Function

    ' ---------------------------------------
    '   Receive Data
    ' ---------------------------------------
    Private Function DataReceived(ByRef msg As clsMessage) As Integer Implements _IControlType.DataReceived

    End Function

    Private Property _IControlType_Remote() As Boolean Implements _IControlType.Remote
        Get
            _IControlType_Remote = m_bRemote
        End Get
        Set(ByVal Value As Boolean)
            m_bRemote = Value
        End Set
    End Property

    Private Property _IControlType_Connected() As Boolean Implements _IControlType.Connected
        Get
            _IControlType_Connected = m_bConnected
        End Get
        Set(ByVal Value As Boolean)
            m_bConnected = Value
        End Set
    End Property

    Private Property _IControlType_CallbackSet() As Boolean Implements _IControlType.CallbackSet
        Get
            _IControlType_CallbackSet = m_bCallbackSet
        End Get
        Set(ByVal Value As Boolean)
            m_bCallbackSet = Value
        End Set
    End Property

    Private Property _IControlType_AbortPending() As Boolean Implements _IControlType.AbortPending
        Get
            _IControlType_AbortPending = m_bAbortPending
        End Get
        Set(ByVal Value As Boolean)
            m_bAbortPending = Value
        End Set
    End Property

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
            ' An empty name reads back as "Modem", so callers always get a non-empty name.
            If m_sName = "" Then
                _IControlType_Name = "Modem"
            Else
                _IControlType_Name = m_sName
            End If
        End Get
        Set(ByVal Value As String)
            m_sName = Value
        End Set
    End Property

    Private Sub Class_Initialize_Renamed()

        On Error GoTo ErrorHandler

        ' One session log file per panel is opened, named from gPanelGUID; an existing gLog is
        ' reused, not reopened.
        If Not gPanelGUID Is Nothing Then
            If gLog Is Nothing Then
                gLog = New clsSessionLog
                gLog.OpenLog(gPanelGUID & ".log")
            End If
        End If

        ' Int(255 * Rnd() + 1) yields a whole number from 1 to 255 for the starting sequence
        ' number.
        gSeqNum = Int(255 * Rnd() + 1)
        gSessionId = Rand(1, 255)
        gTransactionID = 0
        'Set up default values
        If Not gUnattendedMode Then
            ' Outside unattended mode the form's MSComm1 control is used.
            CommControl = FQueue.MSComm1
        Else
            CommControl = gUnattendedControl
        End If
        m_lTimeoutSeconds = 60
        ' In unattended mode the object starts out marked connected, without any dial or answer
        ' step.
        m_bConnected = gUnattendedMode
        m_bAbortPending = False
        m_bRemote = True
        ' RThreshold 1 makes the control raise a receive event for each incoming character;
        ' ModemTextCmd sets it to 0 while it polls and does not restore it.
        CommControl.RThreshold = 1
        CommControl.RTSEnable = True
        CommPort = gSettings.CommPort
        BaudRate = gSettings.BaudRate
        DataBits = gSettings.DataBits
        Parity = gSettings.Parity
        ' Stop bits are fixed at 1 rather than taken from gSettings.
        StopBits = 1
        PreDialInit = gSettings.InitString
        PostDialString = gSettings.sPostDialString
        ResetCmd = gSettings.ResetString

        On Error Resume Next

        Exit Sub

ErrorHandler:
        With gErrObj
            .Add(Err.Number.ToString, , , 0, Today, TimeOfDay, _
                -1, mcMODULE_NAME, "Class_Initialize()", , 0, , , gWarningLevel)
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        ' Resume Next skips just the failing statement, so the remaining defaults are still
        ' applied after an error is logged.
        Resume Next
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        On Error GoTo ErrorHandler

        ' gLog is a shared global, so ending any instance closes and clears the log for every user
        ' of it.
        If Not gLog Is Nothing Then gLog.CloseLog()

        On Error Resume Next
        gLog = Nothing
        Exit Sub

ErrorHandler:
        With gErrObj
            .Add(Err.Number.ToString, , , 0, Today, TimeOfDay, _
                -1, mcMODULE_NAME, "Class_Terminate()", , 0, , , gWarningLevel)
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume Next
    End Sub

    ' ----------------------------------------------------------
    '   Set Character on Communication Port
    ' ----------------------------------------------------------
    Public Function SetCharacter(ByVal lTimeoutSeconds As Integer) As Integer
        Dim fExitTime As Single
        Dim bSetChar As Boolean
        Dim abNewChar As Object

        On Error GoTo SetCharacterError

        fExitTime = DateTime.Now.TimeOfDay.TotalSeconds + lTimeoutSeconds
        ' The tone sequence is written once, as soon as the output buffer is empty, or not at all
        ' if it stays busy until the deadline; the result is nonzero only when an error is raised.
        abNewChar = "#*#*#*"
        bSetChar = False

        Do
            If CommControl.OutBufferCount = 0 Then
                CommControl.Output = abNewChar
                bSetChar = True
            End If
        Loop Until (System.DateTime.Now.TimeOfDay.TotalSeconds > fExitTime) Or _
                   bSetChar

exit_function:

        ' 20010621 Duplicate errors suppressed when communications errors cause multiple
        ' simultaneous iterations of SetCharacter()
        On Error Resume Next
        Exit Function
SetCharacterError:
        SetCharacter = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, , , 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "GetCharacter()", , 0, , , gWarningLevel)
            .AddlText = ""
            .LogError()
        End With
        Resume exit_function

    End Function

    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
    ''' <summary>
    ''' Runs the terminate logic now and then suppresses finalization so the garbage collector does
    ''' not run it a second time.
    ''' </summary>
    Public Function CallFinalizeMethod() As Object Implements _IControlType.CallFinalizeMethod
        Me.Finalize()
        GC.SuppressFinalize(Me)
    End Function

    '20021016
    Private Function CheckPanelBaud(ByRef result As Boolean) As Object
        Dim lRetValue As Long
        Dim lLoop1, i As Integer
        Dim b As Byte
        Dim bFound As Boolean
        Dim byReceiveBuffer(6) As Byte

        On Error GoTo ControlError

        ' lLoop1 indexes the receive buffer from slot 1, since slot 0 holds the first marker byte
        ' found by the first loop.
        lLoop1 = 1
        i = 1

        ' First phase: up to 255 reads of up to 5 s each, plus 100 ms after each timeout, until
        ' one of the two accepted marker bytes (&HFC or &H77) arrives; any other byte is skipped.
        Do While i <= 255
            '20021015
            If gCommControl.AbortPending Then Err.Raise(ABORT_CONNECTION)

            lRetValue = GetCharacter(b, 5)
            If lRetValue = 0 Then
                If b = &HFCs Or b = &H77s Then 'low 7400 or Hi 7400
                    byReceiveBuffer(0) = b
                    bFound = True
                    Exit Do
                End If
            ElseIf lRetValue = ERR_WAITFORCHAR Then ' TIMEOUT
                ' Sleep here some time
                System.Threading.Thread.Sleep(100)
            Else
                '20021015  2.1
                Err.Raise(ERR_CHAR_TIMEOUT) 'unable to read from comm port
            End If
            i = i + 1
        Loop

        If Not bFound Then
            Err.Raise(ERR_PANELNOTRESPONDING) 'PANEL NOT FOUND
        End If

        Dim lReadTimeOut As Long
        Dim lExpiration As Single

        lReadTimeOut = 10

        ' Second phase fills slots 1 to 4. When a byte differs from the marker in slots 1 to 3,
        ' reading continues for up to 10 s until the marker comes back; the byte for slot 4 is
        ' stored as read.
        Do While lLoop1 < 5 ' check 4 bytes

            lRetValue = GetCharacter(b, 5)
            If (lRetValue = 0) And _
                (b <> byReceiveBuffer(0)) _
                And _
                (lLoop1 < 4) Then ' consider low,and hi 7400 !!!!!, but do not wait after last byte


                lExpiration = DateTime.Now.TimeOfDay.TotalSeconds + lReadTimeOut

                bFound = False
                Do
                    lRetValue = GetCharacter(b, 5)
                    If lRetValue = ERR_WAITFORCHAR Then
                    ElseIf lRetValue = 0 Then
                        'if not timeout
                        If b = byReceiveBuffer(0) Then
                            bFound = True
                        End If
                    End If

                Loop Until (System.DateTime.Now.TimeOfDay.TotalSeconds > lExpiration) Or _
                    bFound

                If Not bFound Then
                    Err.Raise(ERR_CHAR_TIMEOUT)
                End If
            End If
            ' When a read times out, b keeps the value of the last byte that did arrive, and that
            ' value is what gets stored.
            byReceiveBuffer(lLoop1) = b
            lLoop1 = lLoop1 + 1
        Loop

        ' The nested passes compare neighbouring slots, which requires slots 0 to 3 to hold the
        ' same byte. Example: FC FC FC FC passes with result False, while FC FC 77 FC raises
        ' ERR_PANELNOTRESPONDING.
        For lLoop1 = 3 To 0 Step -1
            For i = lLoop1 To 1 Step -1
                If byReceiveBuffer(i) <> byReceiveBuffer(i - 1) Then
                    Err.Raise(ERR_PANELNOTRESPONDING) 'raise error
                End If
            Next i
        Next lLoop1

        If byReceiveBuffer(0) = &H77 Then '0x77 hi 7400
            result = True
        Else
            result = False 'lo 7400
        End If


        ' All seven buffer bytes are logged, so slots 5 and 6 always appear as zero.
        If Not gLog Is Nothing Then gLog.LogEntry("Received", byReceiveBuffer)

        CheckPanelBaud = 0S
exit_function:

        ' 20010621 Duplicate errors suppressed when communications errors cause multiple
        ' simultaneous iterations of CheckPanelBaud()
        On Error Resume Next
        Exit Function
ControlError:
        CheckPanelBaud = Err.Number
        With gErrObj
            .AddlText = ""
            .LogError()
        End With
        Resume exit_function

    End Function

End Class
