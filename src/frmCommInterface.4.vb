Option Strict Off
Option Explicit On

Partial Class frmCommInterface
	Inherits System.Windows.Forms.Form

    '************************************************************************************
    'PerformConnection subroutine handles performing the connection routine based on
    ' the information provided.
    '
    'If the system has an existing connection and the new connection is not a network
    'answer, then the existing connection is disconnected
    '
    'Parameters:
    '   CommControl - class that will be used for this connection
    '   BtnClick -    type of button clicked for this action
    '   bRemote -     indicates if we are connecting locally or remotely.
    '
    '************************************************************************************
    Private Sub PerformConnection(ByRef CommControl As frmCommInterface.eControlType, ByRef BtnClick As frmCommInterface.eButtonType, ByRef bRemote As Boolean)
        Dim pControl As Object = Nothing
        Dim lRetVal As Integer
        On Error GoTo ErrHandler

        ' VB's And does not short-circuit, so all three tests always run. The old link is dropped
        ' and finalized only for a real button (nonzero) that is not a network answer, which keeps
        ' the listening network link alive.
        If Not gCommControl Is Nothing And CBool(BtnClick) And BtnClick <> eButtonType.btNetAnswer Then
            gCommControl.ControlDisconnect(Nothing, True)
            gCommControl.CallFinalizeMethod()
        End If

        ' A network answer skips building a new control and reuses gCommControl as it already
        ' stands.
        If CBool(BtnClick) And BtnClick <> eButtonType.btNetAnswer Then
            gSettings.Remote = bRemote

            ' cmdConnect_Click dispatches on this value, so the next Connect repeats the last
            ' connection type chosen here.
            m_CurrControl = CommControl
            'if the system allows the site to choose a communication
            'type, then decide which class we will be using for this
            'connection, otherwise we just need to call Connect()
            Select Case CommControl
                Case eControlType.ctAutomatic, eControlType.ctCallerID
                    pControl = New clsModem

                    With pControl
                        .BaudRate = cmbBaudRate.Text
                        .CommPort = txtComPort.Text
                        .PreDialInit = txtInitString.Text
                        .DataPhone = txtDataPhone.Text
                    End With
                Case eControlType.ctManualDial
                    pControl = New clsModem
                    With pControl
                        .BaudRate = cmbBaudRate.Text
                        .CommPort = txtComPort.Text
                        .PreDialInit = txtInitString.Text
                        ' Manual dial is the only modem mode that clears DataPhone.
                        .DataPhone = ""
                    End With
                Case eControlType.ctModemDial, eControlType.ctVoicemail

                    pControl = New clsModem

                    With pControl
                        .BaudRate = cmbBaudRate.Text
                        .CommPort = txtComPort.Text
                        .PreDialInit = txtInitString.Text
                        .DataPhone = txtDataPhone.Text
                    End With
                Case eControlType.ctDirect

                    pControl = New clsModem

                    With pControl
                        .BaudRate = cmbBaudRate.Text
                        .CommPort = txtComPort.Text
                        ' Direct cable appends "X1" to whatever init string was typed, e.g. "abc"
                        ' becomes "abcX1", and sets no DataPhone.
                        .PreDialInit = CStr(txtInitString.Text & "X1")
                    End With
                Case eControlType.ctNetwork
                    pControl = New clsNetwork

                    With pControl
                        ' This uses gValidIp, not the text box, so CheckIP must succeed before a
                        ' network connect.
                        .RemoteHost = gValidIp
                        .RemotePort = txtRemotePort.Text
                    End With
            End Select
            ' gCommControl now owns the control; clearing pControl at ErrExit only drops the local
            ' reference.
            gCommControl = pControl
            ''new stuff for handling remote logins
            gCommControl.Remote = bRemote
        End If

        Select Case BtnClick
            Case eButtonType.btDataAnswer, eButtonType.btNetAnswer

                ' In unattended mode 2 the answer only opens the line and skips ConnectToPanel.
                If gSettings.iUnattended <> 2 Then

                    lRetVal = CommConnection(True, True, True, False)
                    If lRetVal <> 0 Then
                        Err.Raise(lRetVal)
                    End If
                    lRetVal = ConnectToPanel(True)
                    If lRetVal <> 0 Then
                        Err.Raise(lRetVal)
                    End If
                Else
                    lRetVal = CommConnection(True, False, False, True)
                    If lRetVal <> 0 Then
                        Err.Raise(lRetVal)
                    End If
                End If
            Case eButtonType.btDataConnect, eButtonType.btNetConnect, eButtonType.btEnhancedDirect
                lRetVal = CommConnection(False, True, True, True)
                If lRetVal <> 0 Then
                    Err.Raise(lRetVal)
                End If
                ' When the control's name matches multi-string 1356, the panel handshake is
                ' skipped.
                If gCommControl.Name <> GetMultiString(1356) Then
                    lRetVal = ConnectToPanel(False)
                    If lRetVal <> 0 Then
                        Err.Raise(lRetVal)
                    End If
                End If

            ' Modem-dial connect opens the line but never calls ConnectToPanel.
            Case eButtonType.btModemDialConnect
                lRetVal = CommConnection(False, True, True, True)
                If lRetVal <> 0 Then
                    Err.Raise(lRetVal)
                End If
            Case eButtonType.btDirect
                lRetVal = CommConnection(False, True, False, False)
                If lRetVal <> 0 Then
                    Err.Raise(lRetVal)
                End If
                lRetVal = ConnectToPanel(False)
                If lRetVal <> 0 Then
                    Err.Raise(lRetVal)
                End If
        End Select
' Both success and failure pass through here. lRetVal is nonzero only when CommConnection or
' ConnectToPanel returned an error, so any other raised error logs without disconnecting.
ErrExit:
        ' Resume Next keeps a Nothing gCommControl from raising again during cleanup.
        On Error Resume Next
        pControl = Nothing

        If lRetVal <> 0 Then
            gCommControl.Connected = False
        End If
        If lRetVal <> 0 Then
            Disconnect(0, 48, 5)
            ' The form stays visible when an abort is pending.
            If Not gCommControl.AbortPending Then
                Me.Hide()
            End If
        End If
        Exit Sub

ErrHandler:
        ' The error number is kept globally only while the link still reports connected.
        If gCommControl.Connected Then
            lErrNumber = Err.Number
        End If
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "PerformConnection()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume ErrExit
    End Sub

    Private Sub cmdAnswer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAnswer.Click
        On Error GoTo ErrHandler

        ' Each button press starts the retry count from zero.
        m_iRetryCount = 0

        If cmdAnswer.Text = GetMultiString(136) Then
        Else
            ' Any caption other than multi-string 136 stops the network answer timer.
            tmrNetAnswer.Enabled = False

        End If

ErrExit:
        On Error Resume Next
        Exit Sub

ErrHandler:
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "cmdAnswer_Click", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume ErrExit
        Resume
    End Sub

    Private Sub cmdConnect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConnect.Click
        On Error GoTo ErrHandler

        m_iRetryCount = 0

        Select Case m_CurrControl
            Case eControlType.ctAutomatic
                PerformConnection(eControlType.ctAutomatic, eButtonType.btDataConnect, True)
            Case eControlType.ctCallerID
                PerformConnection(eControlType.ctCallerID, eButtonType.btDataConnect, True)
            Case eControlType.ctManualDial
                PerformConnection(eControlType.ctManualDial, eButtonType.btDataConnect, True)
            Case eControlType.ctModemDial
                PerformConnection(eControlType.ctModemDial, eButtonType.btModemDialConnect, True)
            Case eControlType.ctDirect
                PerformConnection(eControlType.ctDirect, eButtonType.btDataConnect, True)
            Case eControlType.ctVoicemail
                PerformConnection(eControlType.ctVoicemail, eButtonType.btDataConnect, True)
            Case eControlType.ctNetwork
                ' A host that cannot be parsed or resolved stops here, and PerformConnection is
                ' never called.
                If CheckIP(True) <> 0 Then
                    Err.Raise(&H800413A9)
                End If
                PerformConnection(eControlType.ctNetwork, eButtonType.btNetConnect, True)

        End Select


ErrExit:
        On Error Resume Next
        Exit Sub

ErrHandler:
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "cmdConnect_Click()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .MsgBox_Renamed()
            .LogError()
            .Clear()
        End With

        Resume ErrExit
        Resume
    End Sub

    ''' <summary>
    ''' Returns 0 on success, or the error number on failure, and then gValidIp is left unchanged.
    ''' </summary>
    Private Function CheckIP(Optional ByVal bAllowName As Boolean = True) As Integer
        Dim pIP As System.Net.IPAddress = Nothing

        On Error GoTo ErrHandler
        Dim hostinfo As System.Net.IPHostEntry
        ' A literal IPv4 or IPv6 address is stored as typed, with no DNS lookup.
        Dim bParse As Boolean = System.Net.IPAddress.TryParse(txtRemoteHost.Text, pIP)
        If bParse Then
            gValidIp = txtRemoteHost.Text
        Else
            hostinfo = System.Net.Dns.GetHostEntry(txtRemoteHost.Text)
            ' Only the first resolved address is used. An empty address list raises here and is
            ' reported as a failure.
            gValidIp = hostinfo.AddressList(0).ToString()
        End If
ErrExit:
        On Error Resume Next
        Exit Function

ErrHandler:
        CheckIP = Err.Number

        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "CheckIP()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .MsgBox_Renamed()
            .LogError()
        End With

        Resume ErrExit
    End Function

End Class
