' Shows a progress window for a panel data transfer in send, receive or auto-sync mode, and drives
' the end of that transfer. Display picks the caption and text for the mode and shows the window
' topmost, unless the program runs unattended. ResponseReceived is fed each reply message. It
' inserts received block data, updates the progress text, computes checksums after the last
' differing block, and closes once the panel's checksums match. CloseForm and the Closed handler
' share one cleanup sequence that reads the globals gCommControl, gPIF, gFlowDirection and
' gSettings.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports RPSFont.clsFont
Imports NET_ErrorObject.clsErrorObject
Imports NET_RpsTLB
Imports NET_UCommEz200_LORRATRA.modGlobals
Imports NET_UCommEz200_LORRATRA.modExecFunctions
Imports NET_UCommEz200_LORRATRA.modSDIFunctions
Imports NET_UCommEz200_LORRATRA.clsPanelMsg

Friend Class frmWorkInProgress
    Inherits System.Windows.Forms.Form

	''' <summary>
	''' Stores this instance as the default when DefInstance is building it, or when this form type
	''' declares the entry point. InitializeComponent runs before Form_Initialize_Renamed so the
	''' controls exist before the form registers itself.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                ' EntryPoint is Nothing when the executing assembly has no entry point, so reading
                ' DeclaringType throws; the empty Catch just skips the default-instance
                ' assignment.
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
        'This call is required by the Windows Form Designer.
        InitializeComponent()
		Form_Initialize_Renamed()
	End Sub

#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As frmWorkInProgress
    Private Shared m_InitializingDefInstance As Boolean
    ''' <summary>
    ''' Builds a new form when none exists or the last one was disposed; the flag tells New to store
    ''' itself as the default.
    ''' </summary>
    Public Shared Property DefInstance() As frmWorkInProgress
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmWorkInProgress
                m_InitializingDefInstance = False
            End If
            Return m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmWorkInProgress)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region

    Const mcMODULE_NAME As String = "frmWorkInProgress"
    ''' <summary>
    ''' Compared in ResponseReceived with x, the index of the last differing block.
    ''' </summary>
    Public item As Short

    ''' <summary>
    ''' Reset from gUpdateMode at the start of each response and set to smCancel by the abort button
    ''' or by a failed response.
    ''' </summary>
    Private mMode As eSyncMode
    Private mSyncList As Object
    ''' <summary>
    ''' Time of the response in which any send or receive direction was seen; both times are passed
    ''' to the AUTOUPDATE_END callback.
    ''' </summary>
    Private mLastSent As Object
    Private mLastReceived As Object
    ''' <summary>
    ''' Key passed to RemoveGUIDObject when the form closes.
    ''' </summary>
    Public szGUID As String

#Region "Form Events"
    ''' <summary>
    ''' Raises the shared AbortWorkInProgress flag; when the closing code sees it, it skips saving
    ''' and callbacks and only posts a status event. Disabling the button keeps a second click from
    ''' repeating this.
    ''' </summary>
    Private Sub cmdAbort_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAbort.Click
        On Error GoTo cmdAbort_Click_Error

        gCommControl.AbortWorkInProgress = True
        mMode = eSyncMode.smCancel
        cmdAbort.Enabled = False
        'the comms control form will detect an abort
        'display a response of abort
        'it should clean up and unload
        'which will cause our unload event to be fired
        'this is where we will Abort any messages in the message Q
        'of the same guid
cmdAbort_Click_Exit:
        On Error Resume Next
        Exit Sub
' Logs the error, clears the error object and leaves through the exit label.
cmdAbort_Click_Error:
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "cmdAbort_Click()", "", 0, "", "", gWarningLevel)

            .AddlText = "" 'Any additional text
            .LogError()
            .Clear()

        End With
        Resume cmdAbort_Click_Exit
    End Sub

    ''' <summary>
    ''' Registers this form with AddGUIDObject; called from the constructor once the controls exist.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        AddGUIDObject(Me)
    End Sub

    Private Sub frmWorkInProgress_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim Font As New RPSFont.clsFont
        'Set the font
        Font.SetFont(Me.Controls)
        VBLM_SetProperties()
        Me.Icon = New System.Drawing.Icon(App_Icon)
        ' put this window in middle of screen
        Me.SetBounds(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - VB6.PixelsToTwipsX(Me.Width)) / 2), VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - VB6.PixelsToTwipsY(Me.Height)) / 2), 0, 0, System.Windows.Forms.BoundsSpecified.X Or System.Windows.Forms.BoundsSpecified.Y)

    End Sub


    ''' <summary>
    ''' Every path, including the error path, ends at Complete_Exit and so calls CloseForm. In send
    ''' or auto-sync mode it raises the end callback, saves the PIF to its Datfile and posts a
    ''' status event with code 0.
    ''' </summary>
    Private Sub Complete()
        Dim x As Short
        On Error GoTo Complete_Error

        'the process of updating is complete
        If mMode = eSyncMode.smRecv Then
            Me.Hide()
            If x <> 0 Then
                MakeCallback("RECV_END", Nothing, Nothing)
                gPIF.SavePIF(gRPSInstalledPath & "\" & "tempdat" & ".000")

                DSCommEvent(IDSComm.eEventCodes.ecCommError, gRPSInstalledPath & "\" & "tempdat" & ".000", "-1")
            End If
        Else
            If mMode = eSyncMode.smSend Then
                MakeCallback("SEND_END", Nothing, Nothing)
                gPIF.SavePIF(gPIF.Datfile)
            End If

            If mMode = eSyncMode.smAutoSync Then
                MakeCallback("AUTOUPDATE_END", Nothing, Nothing)
                gPIF.SavePIF(gPIF.Datfile)
            End If

            DSCommEvent(IDSComm.eEventCodes.ecCommStatus, 0, "-1")
        End If

' Reached after both the normal path and the error path, so the form is always closed.
Complete_Exit:
        On Error Resume Next
        CloseForm()
        Exit Sub

Complete_Error:
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Complete()", "", 0, "", "", gWarningLevel)
            .AddlText = "" 'Any additional text
            .LogError()
        End With
        Resume Complete_Exit

    End Sub

    ''' <summary>
    ''' In unattended mode nothing is shown. Receive uses string 304 as the caption and 303 as the
    ''' text. Send passes 305 as the caption and 303 as the text. Any other mode uses 303 and 1851.
    ''' The form is shown topmost and owned by ClientCallback.
    ''' </summary>
    Public Sub Display(ByRef Mode As eSyncMode)
        On Error GoTo Display_Error
        Dim s As String
        Dim Title As String
        Dim Description As String

        If Not gUnattendedMode Then
            If Mode = eSyncMode.smRecv Then
                Title = GetMultiString(304)
                Description = GetMultiString(303)
                UpdateForm(Title, Description)
            Else
                If Mode = eSyncMode.smSend Then
                    Description = GetMultiString(305)
                    Title = GetMultiString(303)
                    UpdateForm(Description, Title)
                Else
                    Title = GetMultiString(303)
                    Description = GetMultiString(1851)
                    UpdateForm(Title, Description)
                End If
            End If

            Call set_top_most(Me, True)
            Me.Show(ClientCallback)

        End If

Display_Exit:
        On Error Resume Next
        Exit Sub

Display_Error:
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Display()", "", 0, "", "", gWarningLevel)
            .AddlText = "" 'Any additional text
            .LogError()
            .Clear()
        End With
        Resume Display_Exit

    End Sub

    ''' <summary>
    ''' Passes an empty title so the caption stays; an empty description also leaves the label as it
    ''' is.
    ''' </summary>
    Public Sub UdpateProgress(ByRef newval As Short, Optional ByRef Description As String = "")
        On Error GoTo UdpateProgress_Error
        Dim s As String
        UpdateForm("", Description)

UdpateProgress_Exit:
        On Error Resume Next
        Exit Sub

UdpateProgress_Error:
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "UdpateProgress()", "", 0, "", "", gWarningLevel)
            .AddlText = "" 'Any additional text
            .LogError()
        End With
        Resume UdpateProgress_Exit

    End Sub

    ''' <summary>
    ''' An empty argument keeps the current caption or label. DoEvents lets the window repaint while
    ''' the caller keeps the UI thread busy with the transfer.
    ''' </summary>
    Private Sub UpdateForm(Optional ByRef sTitle As String = "", Optional ByRef sDescription As String = "")
        On Error GoTo UpdateForm_Error

        If sTitle <> "" Then Me.Text = sTitle
        If sDescription <> "" Then
            Me.lblDescription.Text = sDescription
        End If
        System.Windows.Forms.Application.DoEvents()
UpdateForm_Exit:
        On Error Resume Next
        Exit Sub

UpdateForm_Error:
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "UpdateForm()", "", 0, "", "", gWarningLevel)
            .AddlText = "" 'Any additional text
            .LogError()
        End With
        Resume UpdateForm_Exit

    End Sub

    Public Sub ResponseReceived(ByRef msg As clsMessage)
        On Error GoTo ResponseReceived_Error

        Dim RecvData As Object
        Dim PanelMsg As clsPanelMsg
        Dim Element As Object
        Dim cblockno As Short
        Dim i As Short
        Dim j As Short
        Dim Value As Short
        Dim Str As String
        Dim ItemCount As Short
        Dim ErrNumber As Integer
        Dim bError As Boolean
        ' Static, so x keeps the index of the last differing block across responses.
        Static x As Short
        Static y As Short

        'update current status shown to the user
        'assume we are continueing by default
        mMode = gUpdateMode

        If msg.OwnerName <> Me.Name Then
            Exit Sub
        End If

        DebugPrint("Callback to " & Me.Name)

        ' Scans gChkDiff from index 20 down to the highest set entry. If entries 3 and 7 are set,
        ' the loop stops at i = 13 and x = 7. If none is set, the loop ends with i = 21 and x =
        ' -1.
        For i = 0 To 20
            If gChkDiff(20 - i) Then Exit For
        Next i
        x = 20 - i

        ' Records the current time as last sent when any of the 21 direction entries is smSend;
        ' the next loop does the same for receive.
        For i = 0 To 20
            If gDataFlowDirection(20 - i) = eSyncMode.smSend Then
                mLastSent = VB.Now
                Exit For
            End If
        Next i
        For i = 0 To 20
            If gDataFlowDirection(20 - i) = eSyncMode.smRecv Then
                mLastReceived = VB.Now
                Exit For
            End If
        Next i

        RecvData = msg.Data
        ' A reply without data raises a custom error, which takes the error path and leads to a
        ' disconnect on exit.
        If VB.IsNothing(RecvData) Then Err.Raise(eRPSCustomErrs.eMsgRetNoData)
        ItemCount = NUMBER_OF_CBLOCKS
        Select Case msg.Name
            Case "Request cBlock", "Write cBlock"
                ' The block number is the first parameter of the originating panel message, looked
                ' up by the reply's client GUID.
                PanelMsg = GetGUIDObject(msg.ClientGUID)
                cblockno = PanelMsg.MsgParams(1)
                ' Reply data is inserted when receiving or when answering a request; a write reply
                ' in send mode only advances the progress. gDatabyte is refreshed from the PIF
                ' contents after the insert.
                If mMode = eSyncMode.smRecv Or msg.Name = "Request cBlock" Then
                    Element = GetCBlockArray(cblockno, 0)
                    Call InsertResponse(RecvData, cblockno)
                    gDatabyte = CType(gPIF.PifContents, Byte())
                    Element = GetCBlockArray(cblockno, 0)

                End If

                If item <> x Or y = 0 Then
                    y = 0
                    Str = GetMultiString(1852)
                    Str = ReplaceVariable(Str, "CURRENT", CStr(cblockno))
                    Str = ReplaceVariable(Str, "TOTAL", CStr(ItemCount))

                    ' Integer percentage: with 21 blocks, block 7 gives 7 / 21 * 100 = 33.33,
                    ' which is stored in the Short as 33.
                    Value = cblockno / ItemCount * 100

                    UdpateProgress(Value, Str)
                End If
                ' After the last differing block, an attended run shows the completion text at
                ' 100, recomputes the block checksums and calls SMGetChksmsTmp with this form as
                ' owner.
                If cblockno = x Then

                    'if we are in receive the message is already displayed
                    'unless we have completed
                    If Not gUnattendedMode Then
                        Str = GetMultiString(306)
                        Str = ReplaceVariable(Str, "TOTAL", CStr(ItemCount))
                        Value = 100
                        UdpateProgress(Value, Str)

                        'figure out the CRC of all the chk
                        Call CalCBlockChecksums()
                        Call SMGetChksmsTmp(Me, 5, False)
                    End If

                End If
            Case "GetChecksumsTimeStamps"
                'panel sent us the chk, tsp, (and tmp in pc800) values
                i = 0
                ' Combines 21 byte pairs from offset 22 into checksums: j = 0 joins bytes 23 and
                ' 22 into entry 0, and j = 40 joins bytes 63 and 62 into entry 20.
                For j = 0 To 41 Step 2
                    gCBlockChk_Panel(i) = MakeLong(RecvData(22 + j + 1), RecvData(22 + j))
                    i = i + 1
                Next j
                i = 0
                ' Copies bytes 64 to 190 (127 values) into gCBlockTmp_Panel(0) to (126).
                For j = 64 To 190
                    gCBlockTmp_Panel(i) = RecvData(j)
                    i = i + 1
                Next j

                Call GetConfigurationData(0, Me)

                Call CompareCBlockChksums(Me, False)
                ' Any block still flagged after the comparison raises ERR_INVALIDCHECKSUM, so the
                ' form closes here only when all 21 blocks match.
                For i = 0 To 20
                    If gChkDiff(i) Then Err.Raise(ERR_INVALIDCHECKSUM)
                Next i
                'unload the form
                CloseForm()

        End Select

' Runs after both success and error. A cancelled transfer closes once the last differing block is
' handled or when the abort flag is set. ERR_BAD_TRANSACTION shows the lost-connection message,
' and any other error disconnects and switches to cancel.
ResponseReceived_Exit:
        On Error Resume Next
        'allow next one to go
        PanelMsg = Nothing
        If mMode = eSyncMode.smCancel And cblockno = x Then
            'send a message back to the pc to clean up the com port

            CloseForm()
        End If
        If mMode = eSyncMode.smCancel And gCommControl.AbortWorkInProgress Then
            DSCommEvent(IDSComm.eEventCodes.ecCommStatus, 0, "-1")
            CloseForm()
        End If
        If ErrNumber = ERR_BAD_TRANSACTION Then
            Dim LostConnect_cap As String
            LostConnect_cap = GetMultiString(1001)
            Dim Lostconnect_Msg As String
            Lostconnect_Msg = GetMultiString(1002)

            Dim LostConnect_MsgBox = HandleMessaging(LostConnect_cap, MsgBoxStyle.OkOnly, Lostconnect_Msg)

        Else
            If bError Then
                Disconnect(0, 48, 5)

                mMode = eSyncMode.smCancel
            End If
        End If
        Exit Sub

' Saves the error number and flag before Clear, because the exit path decides on them.
ResponseReceived_Error:
        ErrNumber = Err.Number
        bError = True
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ResponseReceived()", "", 0, "", "", gWarningLevel)
            .AddlText = "" 'Any additional text
            .LogError()
            .Clear()
        End With
        Resume ResponseReceived_Exit

    End Sub

    ''' <summary>
    ''' Sets the localized abort caption; errors here are ignored.
    ''' </summary>
    Private Sub VBLM_SetProperties()
        On Error Resume Next

        Me.cmdAbort.Text = modGlobals.GetMultiString(302)

        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Runs only while the abort flag is clear and no abort is pending. Receive saves to
    ''' tempdat.000, reports that file through the ecCommError event and raises RECV_END. Send saves
    ''' to Datfile, sets gDataSent and raises SEND_END. Auto-sync saves to tempdat.000 and raises
    ''' AUTOUPDATE_END with the timestamps. An abort only posts a status event.
    ''' </summary>
    Private Sub CloseForm()
        On Error GoTo Form_Unload_Error


        If Not gCommControl.AbortWorkInProgress Then
            If (Not gCommControl Is Nothing) Then
                Dim scevalue
                If gFlowDirection = eSyncMode.smRecv And Not gCommControl.AbortPending Then
                    gPIF.GetParam(55, 0, 1, scevalue)

                    ' Values in the listed set store 1 in the parameter, and all others store 0.
                    Select Case scevalue
                        'This block of cases are all bsystems that display + info
                        Case 1, 2, 5, 7, 8, 9, 14, 20, 22, 23, 26, 27, 32, 34, 36, 37, 39, 40, 45, 46, 47, 50, 54, 55, 58, 59, 60, 61, 62, 63, 64, 65
                            gPIF.SetParam(55, 0, 6, 1)
                        Case Else
                            gPIF.SetParam(55, 0, 6, 0)
                    End Select
                    If Not gPIF Is Nothing Then gPIF.SavePIF(gRPSInstalledPath & "\" & "tempdat" & ".000")
                    DSCommEvent(IDSComm.eEventCodes.ecCommError, gRPSInstalledPath & "\" & "tempdat" & ".000", "-1")
                    MakeCallback("RECV_END", Nothing, Nothing)

                ElseIf gFlowDirection = eSyncMode.smSend And Not gCommControl.AbortPending Then
                    If Not gPIF Is Nothing Then gPIF.SavePIF(gPIF.Datfile)

                    gDataSent = True
                    MakeCallback("SEND_END", Nothing, Nothing)

                ElseIf gFlowDirection = eSyncMode.smAutoSync And Not gCommControl.AbortPending Then

                    If Not gPIF Is Nothing Then
                        gPIF.SavePIF(gRPSInstalledPath & "\" & "tempdat" & ".000")
                        MakeCallback("AUTOUPDATE_END", mLastSent, mLastReceived)
                    End If

                End If
            End If
        Else
            DSCommEvent(IDSComm.eEventCodes.ecCommStatus, 0, "-1")
        End If

        ' Cleared so the next transfer does not start out aborted.
        gCommControl.AbortWorkInProgress = False

        If Not Fsync Is Nothing Then Call Fsync.Close()

        If Not FQueue Is Nothing Then
            ' Drops any queued messages still owned by this form's name, so no later reply is
            ' routed to a closed form.
            FQueue.AbortQueuedMsgOwnedBy(Me.Name)
        End If

        RemoveGUIDObject(szGUID)
        ' Local connections disconnect; remote ones only post a status event, and not in receive
        ' mode.
        If (Not gSettings Is Nothing) Then
            If Not gSettings.Remote Then
                Disconnect(0, 48, 5)

            Else
                If gFlowDirection <> eSyncMode.smRecv Then
                    DSCommEvent(IDSComm.eEventCodes.ecCommStatus, 0, "-1")
                End If

            End If
        End If
        On Error Resume Next
        Exit Sub

' Resume Next continues with the following statement, so one failing step does not stop the rest
' of the cleanup.
Form_Unload_Error:
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Form_Unload()", "", 0, "", "", gWarningLevel)
            .AddlText = "" 'Any additional text
            .LogError()
            .Clear()
        End With
        Resume Next

    End Sub

    ''' <summary>
    ''' Runs when the window closes and repeats the CloseForm sequence, so the same saving,
    ''' callbacks and cleanup happen on this path.
    ''' </summary>
    Private Sub frmWorkInProgress_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed

        On Error GoTo CloseForm_Error

        If Not gCommControl.AbortWorkInProgress Then
            If (Not gCommControl Is Nothing) Then
                Dim scevalue
                If gFlowDirection = eSyncMode.smRecv And Not gCommControl.AbortPending Then
                    gPIF.GetParam(55, 0, 1, scevalue)

                    Select Case scevalue
                        'This block of cases are all bsystems that display + info
                        Case 1, 2, 5, 7, 8, 9, 14, 20, 22, 23, 26, 27, 32, 34, 36, 37, 39, 40, 45, 46, 47, 50, 54, 55, 58, 59, 60, 61, 62, 63, 64, 65
                            gPIF.SetParam(55, 0, 6, 1)
                        Case Else
                            gPIF.SetParam(55, 0, 6, 0)
                    End Select
                    If Not gPIF Is Nothing Then gPIF.SavePIF(gRPSInstalledPath & "\" & "tempdat" & ".000")
                    DSCommEvent(IDSComm.eEventCodes.ecCommError, gRPSInstalledPath & "\" & "tempdat" & ".000", "-1")
                    MakeCallback("RECV_END", Nothing, Nothing)

                ElseIf gFlowDirection = eSyncMode.smSend And Not gCommControl.AbortPending Then
                    If Not gPIF Is Nothing Then gPIF.SavePIF(gPIF.Datfile)

                    gDataSent = True
                    MakeCallback("SEND_END", Nothing, Nothing)

                ElseIf gFlowDirection = eSyncMode.smAutoSync And Not gCommControl.AbortPending Then

                    If Not gPIF Is Nothing Then
                        gPIF.SavePIF(gRPSInstalledPath & "\" & "tempdat" & ".000")
                        MakeCallback("AUTOUPDATE_END", mLastSent, mLastReceived)
                    End If

                End If
            End If
        Else
            DSCommEvent(IDSComm.eEventCodes.ecCommStatus, 0, "-1")
        End If

        gCommControl.AbortWorkInProgress = False

        If Not Fsync Is Nothing Then Call Fsync.Close()

        If Not FQueue Is Nothing Then
            FQueue.AbortQueuedMsgOwnedBy(Me.Name)
        End If

        RemoveGUIDObject(szGUID)
        If (Not gSettings Is Nothing) Then
            If Not gSettings.Remote Then
                Disconnect(0, 48, 5)

            Else
                If gFlowDirection <> eSyncMode.smRecv Then
                    DSCommEvent(IDSComm.eEventCodes.ecCommStatus, 0, "-1")
                End If

            End If
        End If
        On Error Resume Next
        Exit Sub

' Same Resume Next handling as CloseForm: it logs the error and keeps the cleanup going.
CloseForm_Error:
        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Form_Unload()", "", 0, "", "", gWarningLevel)
            .AddlText = "" 'Any additional text
            .LogError()
            .Clear()
        End With
        Resume Next

    End Sub

#End Region
End Class
