' Lets the user decide how a data file's configuration blocks are reconciled with a connected
' panel's, and handles the panel replies that lead up to that choice. ResponseReceived takes
' replies addressed to this form's Name and dispatches on the message name: CRC comparison, date
' writes, checksum and timestamp reads, and wireless-data checks. When blocks differ, it either
' shows the form through Display or runs auto sync. The OK and Cancel handlers write the shared
' globals gMode, gFlowDirection and the per-block gDataFlowDirection before
' PerformPanelSyncronization runs. m_iStatus records how the form ended, and the Closed handler
' reads it to undo a cancel.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports NET_RpsTLB
Friend Class frmPanelSyncro
	Inherits System.Windows.Forms.Form
	
	'===============================================================================
	' frmPanelSyncro.frm - compares PIU file and RPS info
	'===============================================================================
	
	Private Shared m_vb6FormDefInstance As frmPanelSyncro
	''' <summary>
	''' True only while the DefInstance getter is constructing, so the constructor knows to register
	''' itself as the default.
	''' </summary>
	Private Shared m_InitializingDefInstance As Boolean
	Private Const mcMODULE_NAME As String = "frmPanelSyncro"
	
	''' <summary>
	''' Built lazily by ResponseReceived and set to Nothing at the end of every Display call, so the
	''' next reply rebuilds it.
	''' </summary>
	Private mSyncList As Object
	''' <summary>
	''' Set to 1 by Load, by the Recv and Send branches of OK, and by a date-change acknowledgement;
	''' only Cancel sets 2, which the Closed handler tests.
	''' </summary>
	Private m_iStatus As Short 'Modeless form status
	'1 - OK or cancel button
	'2 - unloaded form
	Private bDifferent As Boolean 'is datafile different from panel data
	
    ''' <summary>
    ''' This class only reads it, when the form closes, to unregister the form through
    ''' RemoveGUIDObject.
    ''' </summary>
    Public szGUID As String

    ''' <summary>
    ''' Records this form as the default instance when DefInstance is building it, or when it is the
    ''' type holding the assembly's entry point. Controls are created before Form_Initialize_Renamed
    ''' runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                ' Assembly.EntryPoint is Nothing for a library, so the exception from the
                ' comparison is swallowed and the form stays unregistered.
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
        InitializeComponent()
        Form_Initialize_Renamed()
    End Sub

    Public Shared Property DefInstance() As frmPanelSyncro
        Get
            ' A disposed default instance is treated like a missing one, so a closed form is
            ' rebuilt on the next access.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmPanelSyncro()
                m_InitializingDefInstance = False
            End If
            Return m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmPanelSyncro)
            m_vb6FormDefInstance = Value
        End Set
    End Property

    ''' <summary>
    ''' In unattended mode no window appears and the OK handler runs at once with whichever option
    ''' is already checked. Otherwise the form is made topmost and shown modelessly, owned by
    ''' ClientCallback, so the call returns before the user answers.
    ''' </summary>
    Public Sub Display(Optional ByRef istatus As Short = 0)
        On Error GoTo display_error

        If gUnattendedMode Then
            'UPGRADE_ISSUE: Control event procedure cmdOK.Click can be called like a standard procedure. Click this link for more information: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="4EE0C02F-51FD-47EF-88CF-E96183259A23"'
            cmdOK_Click(cmdOK, New System.EventArgs())
        Else
            DSCommEvent(IDSComm.eEventCodes.ecShowingForm, 0, CStr(-1))
            txtSyncMessage.Text = GetMultiString(986)
            optRecvPanel.Enabled = True 'must Send & Recieve together for signal strength.
            optSendPanel.Enabled = True
            set_top_most(Me, -1)
            'UPGRADE_WARNING: Form method frmPanelSyncro.Show has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            Me.Show(ClientCallback)
        End If

        ' Since Show returns immediately, this is the status at call time, normally 1 from Load,
        ' not the user's later choice. In unattended mode it is whatever cmdOK_Click left.
        istatus = m_iStatus

display_exit:
        'UPGRADE_NOTE: Object mSyncList may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        mSyncList = Nothing
        On Error Resume Next
        Exit Sub

display_error:
        ' Errors are logged under this method's name and control resumes at the exit label, so the
        ' cleanup still runs.
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "Display()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume display_exit
    End Sub


    ''' <summary>
    ''' Clears the direction of every block and marks the sync as cancelled. Also reached from OK
    ''' when "no update" is chosen.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        On Error GoTo cmdCancel_Click_error

        Dim i As Short
        For i = 0 To NUMBER_OF_CBLOCKS - 1

            gDataFlowDirection(i) = 0

        Next

        gFlowDirection = eSyncMode.smCancel
        Me.Hide()
        DSCommEvent(IDSComm.eEventCodes.ecHidingForm, 0, CStr(-1))
        ' Set before Close because the Closed handler checks for 2 to repeat the reset of the flow
        ' globals.
        m_iStatus = 2
        Me.Close()

cmdCancel_Click_exit:
        On Error Resume Next
        Exit Sub

cmdCancel_Click_error:
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "cmdCancel_Click()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume cmdCancel_Click_exit
    End Sub


    ''' <summary>
    ''' For Recv or Send, every block whose gChkDiff flag is set gets that direction and all others
    ''' get 0. For example, if only gChkDiff(3) is True, only gDataFlowDirection(3) becomes
    ''' FLOW_RECV. If no option is checked, nothing is changed.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        On Error GoTo cmdOK_Click_error

        Dim i As Short
        Dim bDisconnect As Boolean

        ' Delegating to Cancel leaves gFlowDirection at smCancel and closes the form.
        If optNoUpdate.Checked Then
            gMode = eSyncMode.smCancel
            cmdCancel_Click(cmdCancel, New System.EventArgs())
        ElseIf optRecvPanel.Checked Then
            gMode = eSyncMode.smRecv
            For i = 0 To NUMBER_OF_CBLOCKS - 1
                If gChkDiff(i) Then
                    gDataFlowDirection(i) = CDFD.FLOW_RECV
                Else
                    gDataFlowDirection(i) = 0
                End If
            Next
            gFlowDirection = eSyncMode.smRecv
            'UPGRADE_WARNING: Form method frmPanelSyncro.Hide has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            Me.Hide()
            PerformPanelSyncronization()
            m_iStatus = 1
        ElseIf optSendPanel.Checked Then 'set so panel data is updated with datafile data
            gMode = eSyncMode.smSend
            For i = 0 To NUMBER_OF_CBLOCKS - 1
                If gChkDiff(i) Then
                    gDataFlowDirection(i) = CDFD.FLOW_SEND
                Else
                    gDataFlowDirection(i) = 0
                End If
            Next
            gFlowDirection = eSyncMode.smSend
            'UPGRADE_WARNING: Form method frmPanelSyncro.Hide has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            Me.Hide()
            PerformPanelSyncronization() 'this procedure will do the send
            m_iStatus = 1
        End If

cmdOK_Click_exit:
        On Error Resume Next
        ' bDisconnect is set only in the error handler below, so the connection is dropped only
        ' after a failure.
        If (bDisconnect) Then
            'Disconnect Rest is done in WaitForResponse
            Disconnect(0, 48, 5)
        End If

        Exit Sub

cmdOK_Click_error:
        ' The error number is kept in lErrNumber before the log entry is built and cleared.
        lErrNumber = Err.Number
        bDisconnect = True
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "cmdOK_Click()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume cmdOK_Click_exit

    End Sub


    ''' <summary>
    ''' Registers the form during construction; the Closed handler undoes this with
    ''' RemoveGUIDObject.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        AddGUIDObject(Me)
    End Sub


    ''' <summary>
    ''' Applies fonts, localized captions and the icon, then centres the form. X is computed as
    ''' (screen width minus form width) / 2 through twip conversion, so a 1920-pixel screen and a
    ''' 400-pixel form give X = 760. Only X and Y are applied, so the size is kept.
    ''' </summary>
    Private Sub frmPanelSyncro_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim cFont As RPSFont.clsFont

        cFont = New RPSFont.clsFont
        cFont.SetFont(Me.Controls)

        VBLM_SetProperties()

        'set the forms icon
        Icon = New System.Drawing.Icon(App_Icon)

        'Centers the form on the screen both vertically and horizontally.
        Me.SetBounds((VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - VB6.PixelsToTwipsX(Me.Width)) / 2)), (VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - VB6.PixelsToTwipsY(Me.Height)) / 2)), 0, 0, System.Windows.Forms.BoundsSpecified.X Or System.Windows.Forms.BoundsSpecified.Y)
        m_iStatus = 1
    End Sub

    ''' <summary>
    ''' Resets the flow globals only after a cancel, then drops queued messages owned by this form
    ''' so no reply reaches a closed form.
    ''' </summary>
    Private Sub frmPanelSyncro_Closed(eventSender As Object, eventArgs As EventArgs) Handles Me.Closed
        On Error GoTo ERROR_HANDLER

        Dim i As Short

        ' The same reset Cancel performs, repeated here because the form may be closed by other
        ' means after m_iStatus was set to 2.
        If (m_iStatus = 2) Then
            For i = 0 To NUMBER_OF_CBLOCKS - 1
                gDataFlowDirection(i) = 0
            Next
            gFlowDirection = eSyncMode.smCancel
        End If
        If Not FQueue Is Nothing Then
            FQueue.AbortQueuedMsgOwnedBy(Me.Name)
        End If

        RemoveGUIDObject(szGUID)
        DSCommEvent(IDSComm.eEventCodes.ecHidingForm, 0, CStr(-1))

        On Error Resume Next
        Exit Sub

ERROR_HANDLER:
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "Form_Unload()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        ' Resume Next lets each remaining close step run even if one fails.
        Resume Next

    End Sub


    ''' <summary>
    ''' Callback for queued panel messages. Replies owned by other forms are ignored. A reply with
    ''' no data raises eMsgRetNoData, which is logged and leads to a disconnect at the exit label.
    ''' </summary>
    Public Sub ResponseReceived(ByRef msg As clsMessage)
        On Error GoTo ERR_HANDLER

        Dim Data As Object
        Dim bDisconnect As Boolean
        Dim PanelMsg As clsPanelMsg
        Dim i As Short
        Dim lRet As Integer
        Dim tmp As Integer
        Dim iCBlock As Short
        Dim wire As String
        Dim frmDCW As frmDisconnectWarning
        Dim iSyncStatus As Short
        Dim SyncItems As Object

        If msg.OwnerName <> Me.Name Then
            GoTo EXIT_SUB
        End If

        DebugPrint("Callback to " & Me.Name)

        Data = msg.Data

        If IsNothing(Data) Then
            Err.Raise(eRPSCustomErrs.eMsgRetNoData)
        End If

        ' Builds the list only if Display has not just cleared it. Its upper bound is the last
        ' element of SyncItems, so a last element of 5 gives indexes 0 to 5.
        If IsNothing(mSyncList) Then
            ItemPrep(SyncItems, Nothing, Nothing, Nothing)
            ReDim mSyncList(SyncItems(UBound(SyncItems, 1)))
        End If

        Select Case msg.Name

            Case "Request Total CRC"
                'READ TOTAL CRC FROM THE PANEL
                'UPGRADE_WARNING: Couldn't resolve default property of object Data(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                gPanelCRC = MakeLong(Data(22), Data(23))
                ' The branch below depends on bDifferent, not on lRet.
                lRet = CompareCRC(bDifferent, Nothing)
                'Compare datafile and panel data
                If bDifferent Then
                    ' Differences lead to a request for per-block checksums and timestamps,
                    ' passing this form.
                    SMGetChksmsTmp(Me, eMSG_LEN.ML_CRC, False)
                Else 'synchronize panel automatically
                    ' When the CRCs match in unattended mode, the chosen option is reported back
                    ' as a no-update callback.
                    If gUnattendedMode Then
                        If optRecvPanel.Checked Then
                            MakeCallback("RECV_NOUPDATE", Nothing, Nothing)
                        End If
                        If optSendPanel.Checked Then
                            MakeCallback("SEND_NOUPDATE", Nothing, Nothing)
                        End If
                    End If
                    DSCommEvent(IDSComm.eEventCodes.ecHidingForm, 0, CStr(-1))
                End If

            Case "PutPanelMinUTC" 'write panel date and time
                'UPGRADE_WARNING: Couldn't resolve default property of object Data(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Data(14) <> ECommands.cmdAck Then
                    Err.Raise(eMsgErr.eInvalidMsgReply)
                End If

                WritePanelDate(Me, True)

            Case "Change Panel Date" 'verify panels date change
                'UPGRADE_WARNING: Couldn't resolve default property of object Data(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Data(14) <> ECommands.cmdAck Then
                    Err.Raise(eMsgErr.eInvalidMsgReply)
                End If
                m_iStatus = 1
                CheckPanelSyncronization(Me)

            Case "Get Wireless Data" 'CHECK FOR CONNECTION TYPE OF WIRELESS ONLY
                'UPGRADE_WARNING: Couldn't resolve default property of object Data(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Data(14) <> ECommands.cmdAck Then
                    Err.Raise(eMsgErr.eInvalidMsgReply)
                End If
                ' The originating request is looked up by the reply's client GUID, and its first
                ' parameter names the block that was read.
                PanelMsg = GetGUIDObject(msg.ClientGUID)
                'UPGRADE_WARNING: Couldn't resolve default property of object PanelMsg.MsgParams(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                iCBlock = PanelMsg.MsgParams(1)
                ' For the listed blocks, any nonzero byte in the given ranges marks wireless data
                ' as present. The flag is stored as the text "True" and read back with CBool.
                Select Case iCBlock
                    Case 0 'DEVICE_CONFIG
                        For i = 64 To 69
                            If Data(22 + i) <> 0 Then gWirelessData = CStr(True)
                        Next
                    Case 8 'WIRELESS_PARAMS
                        For i = 110 To 194
                            If Data(22 + i) <> 0 Then gWirelessData = CStr(True)
                        Next
                    Case 9 'DEVICE_STATUS
                        For i = 0 To 106
                            If Data(22 + i) <> 0 Then gWirelessData = CStr(True)
                        Next

                    Case 14 'LOOP_CONFIG
                        For i = 0 To 47
                            If Data(22 + i) <> 0 Then gWirelessData = CStr(True)
                        Next
                        For i = 80 To 194
                            If Data(22 + i) <> 0 Then gWirelessData = CStr(True)
                        Next
                    Case 15 'CURRENT_DATETIME
                        For i = 0 To 22
                            If Data(22 + i) <> 0 Then gWirelessData = CStr(True)
                        Next
                End Select

                ' The flag is only acted on for the block held in gWirelessCBlock, and it is reset
                ' to "False" afterwards so the next check starts clear.
                If iCBlock = gWirelessCBlock Then
                    If CBool(gWirelessData) Then
                        'Alert the user that the RPS is losing its connection
                        wire = GetMultiString(566)
                        wire = ReplaceVariable(wire, "CRLF", vbCrLf)
                        If gUnattendedMode = False Then
                            frmDCW = New frmDisconnectWarning
                            frmDCW.Display(wire, "", "Warning:")
                        End If
                    End If
                    gWirelessData = CStr(False)
                    ' VB evaluates this as ((Not gAutoSync) And bDifferent) Or bFirstSession, so
                    ' the first session always shows the dialog, even with auto sync on.
                    If Not gAutoSync And bDifferent Or bFirstSession Then
                        Display()
                        bFirstSession = False
                    ElseIf gAutoSync Then
                        gMode = eSyncMode.smAutoSync
                        For i = 0 To NUMBER_OF_CBLOCKS - 1
                            If gChkDiff(i) Then
                                ' Auto sync takes each differing block's direction from
                                ' CompareTimestamps rather than from the user.
                                gDataFlowDirection(i) = CompareTimestamps(i)
                            Else
                                gDataFlowDirection(i) = 0
                            End If
                        Next
                        gFlowDirection = eSyncMode.smAutoSync
                        ' Auto sync transfers data only when the CRCs differed; the dialog's OK
                        ' does its own transfer.
                        If bDifferent Then
                            PerformPanelSyncronization()
                        End If
                    Else
                        DSCommEvent(IDSComm.eEventCodes.ecHidingForm, 0, CStr(-1))
                    End If
                    ' Heartbeat and diagnostic refresh are turned back on and the Disconnecting
                    ' flag is cleared once the decision is made.
                    FQueue.HeartbeatEnabled(True)
                    FQueue.DiagRefreshEnabled(True)
                    FQueue.Disconnecting = False
                End If

            Case "GetChecksumsTimeStamps"
                'READ CHECKSUMS
                For i = 0 To NUMBER_OF_CBLOCKS - 1
                    ' Two bytes per block are read from offset 22, higher offset first. Block 0
                    ' uses Data(23), Data(22); block 1 uses Data(25), Data(24). tmp starts at 0 as
                    ' an Integer default.
                    gCBlockChk_Panel(i) = MakeLong(CByte(Data(22 + tmp + 1)), CByte(Data(22 + tmp)))

                    tmp += 2
                Next i

                'READ TIMESTAMPS
                For i = 0 To 126
                    ' Each of 127 timestamp bytes from offset 64 becomes two hex characters. A
                    ' byte of 10 gives "A", padded to "0A".
                    gCBlockTmp_Panel(i) = Hex(Data(64 + i))
                    If Len(gCBlockTmp_Panel(i)) = 1 Then
                        gCBlockTmp_Panel(i) = 0 & gCBlockTmp_Panel(i)
                    End If
                Next i

                'COMPARE DATA FILE AND PANEL TIMESTAMPS AND CHECKSUMS
                CompareCBlockChksums(Me, False)

                DSCommEvent(IDSComm.eEventCodes.ecShowingForm, 0, CStr(-1))
                If Not gUnattendedMode Then
                    ValidateWirelessInformation(Me)
                    'if in unattended mode we will not check for the wireless information
                Else
                    ' Unattended mode skips validation and forces the block so the test below
                    ' passes. Otherwise the decision waits for the matching "Get Wireless Data"
                    ' reply, which runs the same logic.
                    gWirelessCBlock = CStr(eCBlocks.WLPARAMS)
                End If
                If gWirelessCBlock = eCBlocks.WLPARAMS Then
                    If Not gAutoSync And bDifferent Or bFirstSession Then
                        ' The status returned here is not used afterwards.
                        Display(iSyncStatus)
                        bFirstSession = False
                    ElseIf gAutoSync Then
                        For i = 0 To NUMBER_OF_CBLOCKS - 1
                            If gChkDiff(i) Then
                                gDataFlowDirection(i) = CompareTimestamps(i)
                            Else
                                gDataFlowDirection(i) = 0
                            End If
                        Next
                        gFlowDirection = eSyncMode.smAutoSync
                        gMode = eSyncMode.smAutoSync
                        ' Auto sync transfers data only when the CRCs differed; the dialog's OK
                        ' does its own transfer.
                        If bDifferent Then
                            PerformPanelSyncronization()
                        End If
                    Else
                        DSCommEvent(IDSComm.eEventCodes.ecHidingForm, 0, CStr(-1))
                    End If
                    FQueue.HeartbeatEnabled(True)
                    FQueue.DiagRefreshEnabled(True)
                    FQueue.Disconnecting = False
                End If

        End Select

EXIT_SUB:
        On Error Resume Next
        ' Runs on both normal and error exits; the disconnect below happens only when the error
        ' handler set bDisconnect.
        PanelMsg = Nothing
        If (bDisconnect) Then
            'Disconnect Rest is done in WaitForResponse
            Disconnect(0, 48, 5)
        End If

        Exit Sub

ERR_HANDLER:
        ' Any failure in the dispatch above ends in a logged error and a disconnect.
        lErrNumber = Err.Number
        bDisconnect = True
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, _
                mcMODULE_NAME, "ResponseReceived()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume EXIT_SUB

    End Sub


    ''' <summary>
    ''' Captions come from GetMultiString by ID. Resume Next keeps the remaining captions being set
    ''' if one lookup fails, and GoTo 0 restores normal error handling.
    ''' </summary>
    Private Sub VBLM_SetProperties()
        On Error Resume Next
        Me.Text = GetMultiString(291)
        Me.optNoUpdate.Text = GetMultiString(293)
        Me.optRecvPanel.Text = GetMultiString(294)
        Me.optSendPanel.Text = GetMultiString(295)
        Me.cmdOK.Text = GetMultiString(124)
        Me.cmdCancel.Text = GetMultiString(125)
        On Error GoTo 0
    End Sub
End Class
