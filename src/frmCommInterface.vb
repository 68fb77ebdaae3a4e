' Drives a connection to a panel from a settings form: cmbConnect picks the connection type, which
' sets which fields show and which buttons are enabled, and the button handlers build a modem or
' network object into the shared gCommControl. CommConnection then runs port preparation, control
' initialisation and dial or answer in that order, and ConnectToPanel sends a passcode request.
' Panel replies come back through ResponseReceived, where each reply sends the next request:
' challenge, establish connection, passcode, version, authentication, DST status and minute UTC.
' The last reply fires the connected event and starts unattended work. The unattended entry points
' UInitilize and UInitilize_Network prepare the port, and on the modem path UOMCOMTimer retries
' Reinitilize until the port is ready, after which a ring runs ProcessTheRing. Most routines log
' through gErrObj and jump to a shared exit label, so failures rarely reach the caller except as a
' returned number.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Threading
Imports System.Drawing
Imports Microsoft.VisualBasic.Compatibility
Imports NET_RpsTLB.IDSComm
Imports NET_ErrorObject
Imports MsgQ
Partial Friend Class frmCommInterface
    Inherits System.Windows.Forms.Form

#Region "Form members"

	''' <summary>
	''' Starts True so the TextChanged handlers that test IsInitializing ignore the events raised
	''' while InitializeComponent fills the controls; the constructor sets it False once the
	''' designer code has finished.
	''' </summary>
	Private m_IsInitializing As Boolean = True
	''' <summary>
	''' Enabled by UInitilize and disabled by Reinitilize once both port preparation and control
	''' initialisation return 0; each tick calls Reinitilize again, so it acts as a retry loop until
	''' the port is ready.
	''' </summary>
	Friend WithEvents UOMCOMTimer As System.Windows.Forms.Timer
	Public Property IsInitializing() As Boolean
	  Get
		Return m_IsInitializing
	  End Get
	  Set(ByVal Value As Boolean)
		m_IsInitializing = Value
	  End Set
	End Property

	''' <summary>
	''' Shared default instance handed out by DefInstance; several change handlers read
	''' IsInitializing from it rather than from the instance that raised the event.
	''' </summary>
	Private Shared m_vb6FormDefInstance As frmCommInterface
	''' <summary>
	''' Set True only while DefInstance is constructing a replacement, so that the constructor
	''' adopts that new form as the default.
	''' </summary>
	Private Shared m_InitializingDefInstance As Boolean

	Public Sub New()
	  MyBase.New()
	  ' A form becomes the default only when no default exists yet: either DefInstance is building
	  ' it, or this form type declares the assembly entry point; any reflection failure is
	  ' swallowed and leaves the default unset.
	  If m_vb6FormDefInstance Is Nothing Then
		If m_InitializingDefInstance Then
		  m_vb6FormDefInstance = Me
		Else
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
	  Me.IsInitializing = True
	  InitializeComponent()
	  ' Cleared before the form is registered, so handlers that check this flag react to changes
	  ' made after construction.
	  Me.IsInitializing = False
	  ' Dispose removes the form from this list again, so each constructed form stays listed until
	  ' it is disposed.
	  FormsCollection.FormsList.Add(Me)
	  ' Registers the form through AddGUIDObject; the Closed handler removes it with
	  ' RemoveGUIDObject(szGUID).
	  Form_Initialize_Renamed()
	End Sub

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
	  ' Runs before the base dispose, so the form leaves the shared list even when Disposing is
	  ' False.
	  FormsCollection.FormsList.Remove(Me)
	  ' Only disposing the default instance clears the shared default.
	  If m_vb6FormDefInstance Is Me Then m_vb6FormDefInstance = Nothing
	  If Disposing Then
		If components IsNot Nothing Then
		  components.Dispose()
		End If
	  End If
	  MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Public WithEvents cmdConnect As System.Windows.Forms.Button
	Public WithEvents lblConnect As System.Windows.Forms.Label
	Public WithEvents lblNetRing As System.Windows.Forms.Label
	Public WithEvents lblStatus As System.Windows.Forms.Label
	'--- Form level (Private) variable declarations --------------------

	'Status to close form on
	Private m_iStatus As Short

	'------- End form level (Private) variable declarations ------------

	'--- Form level (Public) variable declarations ---------------------
	Public szGUID As String
	'------- End form level (Public) variable declarations -------------
#End Region

#Region "Control character memebers"

	''' <summary>
	''' Allowed-character sets for ValidateField, which compares case-insensitively; STR_PORT_CHARS
	''' is the one the COM port box checks against.
	''' </summary>
	Private Const STR_PHONE_CHARS As String = "1234567890#*,;ATA"
	Private Const STR_CODE_CHARS As String = "1234567890ABCDEF"
	Private Const STR_PORT_CHARS As String = "1234567890"
#End Region
#Region "TextBox changed () event"
	''' <summary>
	''' Stopped by cmdAnswer_Click when the Answer caption differs from string 136; each tick clears
	''' the control's NetCallBack flag and reapplies the connection-type layout.
	''' </summary>
	Public WithEvents tmrNetAnswer As System.Windows.Forms.Timer

#End Region

#Region "Upgrade Support "
	''' <summary>
	''' Returns the shared form, building a new one when none exists or the current one is disposed;
	''' the setter swaps the reference without disposing the old form.
	''' </summary>
	Public Shared Property DefInstance() As frmCommInterface
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' Raised around the constructor so New adopts the instance as default even when
				' this type isn't the entry point's type.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmCommInterface()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
    ''' <summary>
    ''' bEnabled switches every input field and action button together; bEnable_Abort then turns
    ''' cmdCancel back on with caption string 149, which cmdCancel_Click treats as "abort" because
    ''' only caption string 125 closes the form. CommConnection calls it with (False, True) so only
    ''' the abort button stays usable while a connection is being set up.
    ''' </summary>
    Private Sub ControlButtons(ByRef bEnabled As Boolean, ByRef bEnable_Abort As Boolean)

        On Error GoTo ERROR_HANDLER

        cmdConnect.Enabled = bEnabled
        cmdAnswer.Enabled = bEnabled
        cmdCancel.Enabled = bEnabled
        cmdTestNetwork.Enabled = bEnabled
        cmdTestPanel.Enabled = bEnabled
        cmbConnect.Enabled = bEnabled
        cmbBaudRate.Enabled = bEnabled
        txtPassCode.Enabled = bEnabled
        txtComPort.Enabled = bEnabled
        txtInitString.Enabled = bEnabled
        txtDataPhone.Enabled = bEnabled
        txtVoicePhone.Enabled = bEnabled

        If bEnable_Abort = True Then
            cmdCancel.Text = GetMultiString(149)
            cmdCancel.Enabled = True
        End If
EXIT_SUB:
        On Error Resume Next
        Exit Sub

ERROR_HANDLER:
        With gErrObj
            ' Logs the error under this module and routine name, then resumes at the exit label so
            ' the caller never sees the error.
            .Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ControlButtons", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
        End With
        Resume EXIT_SUB
        Resume
    End Sub


    '************************************************************************************
    '   MODULE/FILE NAME:   frmCommInterface.frm
    '
    '   DESCRIPTION:        Dialer
    '************************************************************************************

    Private m_sLastHost As String

    ''' <summary>
    ''' Applies fonts and language captions first, then centres the form on the primary screen: the
    ''' pixel sizes go through twips and back, and only X and Y are passed, so the size is kept. For
    ''' a 1920-pixel-wide screen and a 400-pixel form, X is (1920 - 400) / 2 = 760.
    ''' </summary>
    Private Sub frmCommInterface_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Initialize a font class.
        Dim FontHolder As New RPSFont.clsFont
        ' Set the font for all controls.
        Call FontHolder.SetFont(Me.Controls)
        ' Also hides cmdAnswer, so Answer is unseen until other code shows it again.
        Call VBLM_SetProperties()

        Call Me.SetBounds(
            CInt(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - VB6.PixelsToTwipsX(Me.Width)) / 2)),
            CInt(VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - VB6.PixelsToTwipsY(Me.Height)) / 2)),
            0,
            0,
            System.Windows.Forms.BoundsSpecified.X Or System.Windows.Forms.BoundsSpecified.Y
        )
        ' Sets the window icon from App_Icon; this runs after centring and doesn't move or resize
        ' the form.
        Me.Icon = New System.Drawing.Icon(App_Icon)

    End Sub

    ''' <summary>
    ''' Records how the session ends in m_iStatus: 2 when there is no control object, an abort is
    ''' pending or the line isn't connected; otherwise messages queued under this form's name are
    ''' aborted and the status is 1. The GUID registration is removed in every case.
    ''' </summary>
    Private Sub frmCommInterface_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed

        On Error GoTo L0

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

        ' Also reached after an error in the branches above, because the handler ends with Resume
        ' Next.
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


    ''' <summary>
    ''' Enables Connect and Answer from which text boxes are filled for the current connection type.
    ''' Manual dial and direct connect don't need a data phone, and only automatic, caller ID and
    ''' modem dial touch Answer. For example, manual dial with port "3", init "ATZ", passcode "1234"
    ''' and an empty phone enables Connect. The network type hands over to
    ''' txtRemoteHost_TextChanged, which checks host and port instead.
    ''' </summary>
    Private Sub CanIConnect()
        On Error GoTo L1

        Select Case m_CurrControl

            Case eControlType.ctAutomatic
                ' The And operands are all evaluated, and any empty field gives False, so Connect
                ' is off until all four boxes hold text.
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


            ' Passes a fresh EventArgs because the host handler ignores its arguments and only
            ' reads the text boxes.
            Case eControlType.ctNetwork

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


    ''' <summary>
    ''' Checks the COM port box on every change: a character outside STR_PORT_CHARS, or a value
    ''' above 16, beeps and cuts the last character. Typing "1" then "7" gives "17", which is above
    ''' 16 and goes back to "1". Assigning Text raises this handler again on the shortened text,
    ''' which then passes.
    ''' </summary>
    Private Sub txtComPort_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComPort.TextChanged
        Dim wstrString As String

        wstrString = txtComPort.Text
        ' An empty box passes ValidateField, since its loop has nothing to check, and also fails
        ' IsNumeric, so clearing the box is accepted without a beep.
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
        ' Writing Text moves the caret to the start, so it is put back at the end for the next
        ' keystroke.
        txtComPort.SelectionStart = Len(txtComPort.Text)
        ' Runs after the trim, so button state reflects the corrected port text.
        CanIConnect()
    End Sub

    Private Sub txtInitString_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInitString.TextChanged
        If Me.IsInitializing Then Exit Sub
        CanIConnect()
    End Sub

    Private Sub txtDataPhone_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDataPhone.TextChanged
        CanIConnect()
    End Sub

    Private Sub txtVoicePhone_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtVoicePhone.TextChanged
        If Me.IsInitializing Then Exit Sub
        CanIConnect()
    End Sub

    ''' <summary>
    ''' Each accepted change is copied to gPassCode and the message queue's Passcode at once, so
    ''' requests built later use the latest text.
    ''' </summary>
    Private Sub txtPassCode_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassCode.TextChanged
        If Me.IsInitializing Then Exit Sub

        gPassCode = txtPassCode.Text
        MsgQ.frmMsgQueue.Passcode = gPassCode

        CanIConnect()
    End Sub

    'Maps pass code box
    Private Sub txtPassCode_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassCode.Enter
        ' Selecting the whole text on entry makes the first keystroke replace the stored passcode.
        txtPassCode.SelectionStart = 0
        txtPassCode.SelectionLength = Len(txtPassCode.Text)
    End Sub

    'Maps pass code box
    Private Sub txtPassCode_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtPassCode.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        ' Masking is switched on at the first keystroke and again on leaving, so text loaded from
        ' settings shows in clear until the user types or leaves the box.
        txtPassCode.PasswordChar = "*"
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

        ' Skipped during construction so loading settings text doesn't overwrite m_sLastHost or
        ' beep.
        If Me.IsInitializing Then Exit Sub

        On Error GoTo ErrorHandler

        strTemp = txtRemoteHost.Text
        ' Looks at no more than four dot-separated parts into astrAddress(1) to astrAddress(4);
        ' element 0 is left unused.
        For bytTemp = 1 To 4
            intPos = InStr(strTemp, ".")
            If intPos Then
                ' Reads the character after the dot first; a second dot there means an empty part,
                ' which goes to the rejection path.
                astrAddress(bytTemp) = Mid(strTemp, intPos + 1, 1)
                If astrAddress(bytTemp) = "." Then
                    GoTo BadAddress
                End If
                ' Keeps the part before the dot and drops it plus the dot from strTemp, so the
                ' next pass finds the next separator.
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
' Putting back m_sLastHost raises this handler again on the restored text before Exit For
' continues here.
BadAddress:
            Beep()
            txtRemoteHost.Text = m_sLastHost
            txtRemoteHost.SelectionStart = 0
            txtRemoteHost.SelectionLength = Len(txtRemoteHost.Text)
            Exit For
GoodAddress:
        Next bytTemp

        ' Reached after a rejection as well, so m_sLastHost then holds the restored text.
        m_sLastHost = txtRemoteHost.Text
        If (txtRemoteHost.Text = "") Or (txtRemoteHost.Text = "0.0.0.0") Then
            cmdConnect.Enabled = False
            cmdTestNetwork.Enabled = False
            cmdTestPanel.Enabled = False
        Else
            ' Test Network needs only a host; Connect and Test Panel also need a port, decided by
            ' the port handler.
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

    ''' <summary>
    ''' Connect and Test Panel need both a port and a host. An empty port turns both off, while a
    ''' port with an empty host leaves them as they were.
    ''' </summary>
    Private Sub txtRemotePort_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRemotePort.TextChanged

        ' Reads the flag of the shared default form, which DefInstance builds if none exists,
        ' rather than this instance's own flag.
        If DefInstance.IsInitializing Then
            Exit Sub
        End If

        On Error GoTo ErrorHandler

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
    ''' checks AbortPending first and raises ABORT_CONNECTION if an abort was asked for. DoEvents lets a
    ''' pending abort click be seen before the check.
    ''' </summary>
    Private Function CommConnection( _
            Optional ByRef bAnswer As Boolean = False, _
            Optional ByRef bSetPort As Boolean = True, _
            Optional ByRef bInitControl As Boolean = True, _
            Optional ByRef bConnect As Boolean = True) As Integer

        ' Errors from any stage go to ErrorHandler, which returns Err.Number, so callers test for
        ' a non-zero result rather than catch an exception.
        On Error GoTo ErrorHandler

        Dim rtn As Integer, szMsg As String

        ' Locks the form down with only the abort button live until the caller restores the
        ' buttons.
        Call ControlButtons(False, True)

        If bSetPort Then
            Call System.Windows.Forms.Application.DoEvents()
            If (gCommControl.AbortPending = False) Then
                rtn = gCommControl.PortPrep(Me, True)

                ' A non-zero PortPrep result writes an activity line with the COM port filled in,
                ' then clears gbRinging so a later ring can start ProcessTheRing again.
                If (rtn) Then
                    If ClientCallback IsNot Nothing Then
                        szMsg = GetMultiString(1954)

                        szMsg = ReplaceVariable(szMsg, "COMPORT", gSettings.CommPort)
                        Call ClientCallback.DSWriteToActivity(-1, szMsg)
                    End If
                    gbRinging = False
                    Err.Raise(ERR_PORTPREP)
                End If
            Else
                Err.Raise(ABORT_CONNECTION)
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

                ' The status line chosen above tells the user whether the modem is being set up to
                ' answer or to dial.
                rtn = gCommControl.ControlInitialize(Me, True)

                ' ControlInitialize returning ERR_MODEM_INIT is let through as success. Any other
                ' non-zero value fails.
                If ((rtn <> 0) And (rtn <> ERR_MODEM_INIT)) Then
                    If ClientCallback IsNot Nothing Then
                        ClientCallback.DSWriteToActivity(-2, GetMultiString(1955))
                    End If
                    Err.Raise(ERR_MODEM_COMMUNICATE)
                End If
            Else
                Err.Raise(ABORT_CONNECTION)
            End If
        End If

        ' Unlike the two earlier stages, there is no DoEvents here, so only an abort already seen
        ' by those stages is caught before dialling or answering.
        If bConnect Then
            If (gCommControl.AbortPending = False) Then
                If (bAnswer) Then
                    rtn = gCommControl.Answer(Me, 1)
                Else
                    rtn = gCommControl.Connect(Me, 1)
                End If

                If rtn Then
                    Err.Raise(ERR_CONNECTION_NOT_ESTABLISHED)
                End If
            Else
                Err.Raise(ABORT_CONNECTION)
            End If
        End If

        ' After success, types other than those named by strings 1830 and 1356 leave every button
        ' disabled. The 1830 type, when the last stage returned 0, shows cmdModemdial at a fixed
        ' place, so the user finishes the dial with that button.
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

        ' Cleared even on success; ProcessTheRing sets it True itself once the answer stage
        ' returns 0.
        gCommControl.Connected = False
        CommConnection = 0
MyExit:

        On Error Resume Next

        Exit Function
ErrorHandler:
        ' The raised number becomes the return value, such as ABORT_CONNECTION when the user
        ' aborted before a stage.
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
    ''' Sends the passcode request that starts the log-on after a line is up. With bCallBack it
    ''' first runs only the answer stage of CommConnection. The passcode request carries a fixed
    ''' six-character string; the Establish Connection branch of ResponseReceived later sends one
    ''' built from txtPassCode. Returns 0, or the raised error number.
    ''' </summary>
    Private Function ConnectToPanel( _
            Optional ByRef bCallBack As Boolean = False) As Integer

        On Error GoTo ErrorHandler

        Dim rtn As Integer, szMsg As String

        ' Only the connect stage runs here, as answer; port and modem were prepared earlier by the
        ' caller.
        If bCallBack Then
            rtn = CommConnection(True, False, False, True)
            If (rtn) Then
                Err.Raise(rtn)
            End If
        End If

        ' Lets a pending Cancel click set AbortPending before the check below.
        Call System.Windows.Forms.Application.DoEvents()

        If (gCommControl.AbortPending = False) Then

            ' A control whose Name equals string 1356 gets no status line, though the passcode
            ' request is still sent.
            If (gCommControl.Name <> GetMultiString(1356)) Then
                Call AddStatus(GetMultiString(361))
            End If

            szMsg = "123456"
            rtn = SMPasscode(szMsg, Me, 5, False)

            ' Any non-zero passcode result is reported as vbObjectError + 5001, and the original code is
            ' lost.
            If (rtn) Then
                Err.Raise(vbObjectError + 5001)
            End If
        Else
            Err.Raise(ABORT_CONNECTION)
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

        ' CBool(BtnClick) is False only for btDataAnswer (0), so data answer and network answer
        ' keep the current gCommControl; every other button drops the old link and calls its
        ' finalise method before a new object is built below.
        If Not gCommControl Is Nothing And CBool(BtnClick) And BtnClick <> eButtonType.btNetAnswer Then
            gCommControl.ControlDisconnect(Nothing, True)
            gCommControl.CallFinalizeMethod()
        End If

        ' Same test as above: a new control object is built only when the old one was dropped, and
        ' gSettings.Remote records the bRemote flag for it.
        If CBool(BtnClick) And BtnClick <> eButtonType.btNetAnswer Then
            gSettings.Remote = bRemote

            m_CurrControl = CommControl
            'if the system allows the site to choose a communication
            'type, then decide which class we will be using for this
            'connection, otherwise we just need to call Connect()
            Select Case CommControl
                ' Automatic and caller ID build the same modem object with the data phone; the
                ' difference between them lies in which buttons CanIConnect enables.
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
                ' Direct connect has no phone number and appends "X1" to the init string, so init
                ' "ATZ" is sent as "ATZX1".
                Case eControlType.ctDirect

                    pControl = New clsModem

                    With pControl
                        .BaudRate = cmbBaudRate.Text
                        .CommPort = txtComPort.Text
                        .PreDialInit = CStr(txtInitString.Text & "X1")
                    End With
                ' The network object dials gValidIp, which CheckIP fills from the host box, rather
                ' than the raw host text.
                Case eControlType.ctNetwork
                    pControl = New clsNetwork

                    With pControl
                        .RemoteHost = gValidIp
                        .RemotePort = txtRemotePort.Text
                    End With
            End Select
            ' From here the rest of the form and the message chain use gCommControl, the same
            ' object as pControl.
            gCommControl = pControl
            ''new stuff for handling remote logins
            gCommControl.Remote = bRemote
        End If

        ' Picks which CommConnection stages run for each button, then whether a passcode request
        ' follows. Connect buttons run all three stages and then ConnectToPanel; modem-dial
        ' connect runs all three stages and leaves the passcode step to cmdModemdial_Click;
        ' btDirect prepares the port only, then sends the passcode.
        Select Case BtnClick
            Case eButtonType.btDataAnswer, eButtonType.btNetAnswer

                ' When iUnattended isn't 2, port and modem are prepared here and
                ' ConnectToPanel(True) does the answer itself; in mode 2 only the answer stage
                ' runs and the passcode step is left to the reply chain.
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
                ' A control named with string 1356 stops after the connection stages and sends no
                ' passcode.
                If gCommControl.Name <> GetMultiString(1356) Then
                    lRetVal = ConnectToPanel(False)
                    If lRetVal <> 0 Then
                        Err.Raise(lRetVal)
                    End If
                End If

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
' Reached on both success and failure; only a non-zero lRetVal triggers the cleanup below.
ErrExit:
        On Error Resume Next
        pControl = Nothing

        If lRetVal <> 0 Then
            gCommControl.Connected = False
        End If
        ' A failed attempt drops the line with Disconnect(0, 48, 5) and hides the form, except
        ' after a user abort, when the form stays open for another try.
        If lRetVal <> 0 Then
            Disconnect(0, 48, 5)
            If Not gCommControl.AbortPending Then
                Me.Hide()
            End If
        End If
        Exit Sub

ErrHandler:
        ' lErrNumber is updated only if the link still reports Connected at the time of the error.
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

    ''' <summary>
    ''' Resets the retry counter, and stops tmrNetAnswer only when the Answer caption differs from
    ''' string 136.
    ''' </summary>
    Private Sub cmdAnswer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAnswer.Click
        On Error GoTo ErrHandler

        m_iRetryCount = 0

        If cmdAnswer.Text = GetMultiString(136) Then
        Else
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

    ''' <summary>
    ''' Maps the current connection type to a button kind and runs PerformConnection with bRemote
    ''' True. Modem dial uses btModemDialConnect so the dial is finished later by cmdModemdial; the
    ''' network type resolves the host first and raises a fixed error if that fails; the rest use
    ''' btDataConnect. Errors are shown in a message box as well as logged.
    ''' </summary>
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

    Private Function CheckIP(Optional ByVal bAllowName As Boolean = True) As Integer
        Dim pIP As System.Net.IPAddress = Nothing

        On Error GoTo ErrHandler
        Dim hostinfo As System.Net.IPHostEntry
        ' TryParse avoids a DNS lookup when the text is already an address.
        Dim bParse As Boolean = System.Net.IPAddress.TryParse(txtRemoteHost.Text, pIP)
        If bParse Then
            gValidIp = txtRemoteHost.Text
        Else
            ' A name that can't be resolved throws here, so the handler below sets the non-zero
            ' result and gValidIp keeps its previous value.
            hostinfo = System.Net.Dns.GetHostEntry(txtRemoteHost.Text)
            gValidIp = hostinfo.AddressList(0).ToString()
        End If
ErrExit:
        On Error Resume Next
        Exit Function

ErrHandler:
        ' The function's result is set only on this path; on success it keeps its default of 0.
        CheckIP = Err.Number

        With gErrObj
            .Add(Err.Number.ToString, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "CheckIP()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .MsgBox_Renamed()
            .LogError()
        End With

        Resume ErrExit
    End Function


#Region "Declarations"

	'Standard response status variables

	Private m_sData As String
	''' <summary>
	''' Set by the first acknowledged Establish Connection reply so the connected status lines
	''' appear only once.
	''' </summary>
	Private m_bAckReceived As Boolean
	''' <summary>
	''' Set once any acknowledged reply or non-timeout ping reply arrives; while it is False,
	''' network timeouts with no encryption toggle gTwoFish between attempts.
	''' </summary>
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

		' The reply chain: each case below handles one reply by Name and, when it succeeds, sends
		' the request whose reply arrives as the next case. Any raised error goes to ErrHandler,
		' which drops the line at CleanExit.
		I = -1
		On Error GoTo ErrHandler

		Dim vNext As Object

		' Replies are shared across forms, so only those whose owner name matches this form are
		' handled.
		If msg.OwnerName <> Me.Name Then
			'not my message to act on
		Else
			DebugPrint("Callback to " & Me.Name)

			' A reply without data raises a generic error and ends the chain with a disconnect.
			obj = msg.Data
			If IsNothing(obj) Then
				Err.Raise(vbObjectError + 5001)
			End If
			Response = msg.Name
			' The panel object found by client GUID supplies RetryMax for the challenge retries.
			pnl = GetGUIDObject(msg.ClientGUID)
			Select Case msg.Name
				Case "Test Comm Path Integrity"
					'UPGRADE_WARNING: Couldn't resolve default property of object obj. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					sMsg = ToString_Renamed(obj, -1, -1)
					' Text that starts with m_sPingResponse counts as a ping result rather than a
					' reply; of these, only "TIMEOUT" triggers a status line, and only when no
					' abort is pending.
					If InStr(sMsg, m_sPingResponse, CompareMethod.Binary) = 1 Then
						'The panel is responding
						If gCommControl.AbortPending = False Then
							' The gTwoFish toggle happens only for a network link with no
							' encryption that has not yet seen any acknowledgement, so each
							' timeout switches the setting before the next try.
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

						' A reply counts as an echo of the test pattern only if bytes 22 to 235
						' hold 0 to 213 in order: obj(22) = 0, obj(23) = 1, up to obj(235) = 213.
						' One mismatch marks it as someone else's reply.
						For I = 0 To 213
							If Not (obj(I + 22) = I) Then bMatch = False
						Next I

						' Each matching echo adds one to m_iRetryCount after a one-second pause;
						' five matches end the test, and fewer send another test request.
						If bMatch Then
							AddStatus(m_sPingResponse)
							System.Threading.Thread.Sleep(1000)
							m_iRetryCount = m_iRetryCount + 1

							'We have pinged the panel 5 times
							If m_iRetryCount > 4 Then
								' On the fifth match the test ends: buttons return, pinging stops,
								' Cancel reads string 125 again and the layout is reapplied.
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
								' FQueue is set to Nothing just before this, so InitQueue builds a
								' fresh queue and count starts again from 0.
								InitQueue()
								count = 0
							Else
								'Try again
								nErrNum = SMTestComm((Me), 5, False)
								If nErrNum <> gEC_NO_ERROR Then Err.Raise(vbObjectError + 5001)
							End If


						Else
							'This isn't for us.  Ignore it.
							AddStatus(GetMultiString(1361))
						End If

					End If
				' On an acknowledged challenge, the four challenge bytes 22 to 25 go through
				' ChallengeDescAlgo and the result is sent back with SMEstablishConnection. Reply
				' text of 14 characters or fewer that isn't "TIMEOUT" is ignored.
				Case "Get Challenge"
					Select Case m_CurrControl
						Case eControlType.ctNetwork
							tmpNet = gCommControl
							oConn = tmpNet
						Case Else
					End Select
					'UPGRADE_WARNING: Couldn't resolve default property of object obj. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					sMsg = ToString_Renamed(obj, -1, -1)
					' After an abort, challenge replies are dropped without a retry or an error.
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
								' vNext carries the computed answer into the request and may be
								' updated by the call, which is why sTmp is read back from it.
								nErrNum = SMEstablishConnection(vNext, (Me), 9, False)
								'UPGRADE_WARNING: Couldn't resolve default property of object sTmp. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								sTmp = vNext

							Else
								'No acknowledgment received from the panel.  Timeout.
								GoTo ChallengeTimeout
							End If

						ElseIf sMsg = "TIMEOUT" Then

' A timeout, or a challenge reply without an ack, counts one retry. With RetryMax 3, the fourth
' timeout makes m_iRetryCount 4, which is above 3, so the log entry and status are written and
' ERR_TIMEOUT ends the chain.
ChallengeTimeout:
							m_iRetryCount = m_iRetryCount + 1

							If m_iRetryCount > pnl.RetryMax Then
								sMsg = GetMultiString(280)
								sMsg = ReplaceVariable(sMsg, "MAX", CStr(pnl.RetryMax))
								'UPGRADE_WARNING: Couldn't resolve default property of object vbNull. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								AddLogEntry(sMsg, Nothing)
								AddStatus(GetMultiString(1359))
								Err.Raise(ERR_TIMEOUT)
							Else
								' Before each retry the same gTwoFish toggle as in the ping branch
								' may apply, so network attempts switch between the two settings.
								If m_CurrControl = eControlType.ctNetwork And gSettings.EncryptionType = NET_RpsTLB.ICommSettings.eEncryptionTypes.EncryptionNone And Not g_bAckReceived Then gTwoFish = Not gTwoFish
								DebugPrint("Retry " & CStr(m_iRetryCount))
								'Try to submit the panels challenge message.
								If oConn.Connecting Then
									' The same object is asked to connect again or answer again,
									' depending on which one oConn reports through Connecting.
									nErrNum = gCommControl.Connect((Me), False)
								Else
									nErrNum = gCommControl.Answer((Me), False)
								End If
								If nErrNum <> gEC_NO_ERROR Then Err.Raise(nErrNum)
							End If
						End If
					End If
				' An acknowledged reply while a ping test runs sends another test request;
				' otherwise it shows the connected lines once and sends the real passcode. Replies
				' without an ack are ignored here.
				Case "Establish Connection"			'Recieved response from panel. Now notify the panel about security level.
					'UPGRADE_WARNING: Couldn't resolve default property of object obj(14). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					If obj(14) = ECommands.cmdAck Then
						If m_bPinging = True Then
							nErrNum = SMTestComm((Me), 5, False)
							If nErrNum <> gEC_NO_ERROR Then Err.Raise(vbObjectError + 5001)
						Else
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
							' The passcode is always sent as six characters: "1234" becomes
							' "123400", an empty box gives "000000", and anything past six
							' characters is dropped.
							tNewPasscode = New String("0"c, 6)
							' Mid as a statement overwrites the zeros in place without changing
							' the length, so at most six characters are copied.
							Mid(tNewPasscode, 1, Len(txtPassCode.Text)) = VB.Mid(txtPassCode.Text, 1, 6)
							nErrNum = SMPasscode(tNewPasscode, (Me), 5, False)
							If nErrNum <> gEC_NO_ERROR Then Err.Raise(vbObjectError + 5001)
						End If
					End If
				' In unattended mode 2 the account is first checked by ForACK; a non-zero result
				' raises and ends the chain before Connected is set.
				Case "Passcode Verification"
					If gSettings.iUnattended = 2 Then
						If ForACK() <> 0 Then
							Err.Raise(gEC_NO_ERROR)
						End If
					End If

					' Connected is set before the ack is checked, so a refused passcode still
					' disconnects through the normal error path.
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
							' A refusal with code 36 in byte 15 raises ERR_INVALID_PASSCODE; other
							' refusal codes only write the activity line and end the chain without
							' a disconnect.
							Err.Raise(ERR_INVALID_PASSCODE)
						End If
					End If
				Case "Get Version Information"

					' Builds the revision text from bytes 22 and 23 joined by dots, then bytes 24
					' and 25 joined as decimal text and read as one number. Bytes 5, 2, 1, 3 give
					' "5.2" and then "13", so the revision is "5.2.13".
					gPnlRevision = ""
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

					' The product byte is read through its hex digits as a decimal number: byte 18
					' gives "12", which compares as 12 against ProductID. A mismatch raises
					' ERR_BADPANEL_TYPES.
					If CDbl(Hex(obj(44))) <> gSettings.ProductID Then
						Err.Raise(ERR_BADPANEL_TYPES)
					End If

					sTempRevString = GetMultiString(161)
					sTempRevString = ReplaceVariable(sTempRevString, "ROM_REV", gPnlRevision)

					AddStatus(sTempRevString)

					'Let other components know the panel revision
					MakeCallback("GET_REV", gPnlRevision, Nothing)

					'set PIF settings for rev 5 SD, 2 =BC, 3=BA, 4=BD & BE, 5=integrator, 7=VR3, 8=300 series
					'VW=5,30,31,32
					For I = 22 To 25
						' Each byte is written as at least two decimal digits: 5 becomes "05", 13
						' stays "13". Parameter 4 takes bytes 24 and 25 together, so 1 and 3 store
						' "0103".
						If Len(CStr(obj(I))) < 2 Then
							sRevBuff(I - 22) = "0" & obj(I)
						Else
							sRevBuff(I - 22) = CStr(obj(I))
						End If
					Next I
					gPIF.SetParam(0, 0, 2, sRevBuff(0))
					gPIF.SetParam(0, 0, 3, sRevBuff(1))
					gPIF.SetParam(0, 0, 4, sRevBuff(2) & sRevBuff(3))

					' Four groups of four bytes start at 26, 30, 34 and 38 and are written to PIF
					' parameters (I - 2) / 4, that is 6, 7, 8 and 9. Bytes 1, 2, 3, 4 store
					' "01020304".
					For I = 26 To 38 Step 4
						sVendorVer = ""
						For nTmp = 0 To 3
							If Len(CStr(obj(I + nTmp))) < 2 Then
								sVendorVer = sVendorVer & "0" & obj(I + nTmp)
							Else
								sVendorVer = sVendorVer & obj(I + nTmp)
							End If

						Next nTmp
						gPIF.SetParam(0, 0, (I - 2) / 4, sVendorVer)
					Next I
					' Saves and then reloads the file so the values written above are the ones
					' used from here on.
					gPIF.SavePIF(gPIF.Datfile)
					gPIF.LoadPIF(gPIF.Datfile)

					' A send failure here ends the chain with a disconnect; a failure of the
					' version request itself, earlier, was not checked.
					nErrNum = SMAuthenticated((Me), 5, False)
					If nErrNum <> gEC_NO_ERROR Then Err.Raise(vbObjectError + 5001)

				Case "RPS Authenticated"
					'UPGRADE_WARNING: Couldn't resolve default property of object obj(14). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					If obj(14) <> ECommands.cmdAck Then Err.Raise(vbObjectError + 5001)
					' Requests DST status; the reply arrives as the "DST Status" case.
					nErrNum = GetDSTStatus((Me), 5, False)
				Case "DST Status"
					' Heartbeat and diagnostic refresh are enabled, and Disconnecting cleared,
					' before the ack is checked, so they are left on even when this reply is
					' refused.
					FQueue.HeartbeatEnabled(True)
					FQueue.DiagRefreshEnabled(True)
					FQueue.Disconnecting = False
					'UPGRADE_WARNING: Couldn't resolve default property of object obj(14). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					If obj(14) = ECommands.cmdAck Then
						'UPGRADE_WARNING: Couldn't resolve default property of object obj(22). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
						If obj(22) = 255 Then
							' Only byte value 255 marks DST as active; any other value stores 0.
							panel_DST = 1
						Else
							panel_DST = 0
						End If
					Else
						Err.Raise(vbObjectError + 5001)
					End If
					nErrNum = SMGetPanelMinUTC((Me), 5, False)
					If nErrNum <> gEC_NO_ERROR Then Err.Raise(vbObjectError + 5001)
				' Joins the hex text of bytes 22 and 23 and reads it as one hex number; Hex adds
				' no leading zero, so bytes 0x01 and 0x2C give "&H12C", which is 300. The value
				' 30583 selects the first-session flags; any other value is then replaced by the
				' PIF setting.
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

							' Parameter 57 supplies the value and parameter 58 a sign flag; value
							' 60 with flag 1 gives -60. Without gPIF both stay 0.
							Dim nPTFVal As Object
							Dim nPTFSign As Object
							nPTFSign = 0
							nPTFVal = 0
							If Not (gPIF Is Nothing) Then
								gPIF.GetParam(58, 0, 1, nPTFSign)
								gPIF.GetParam(57, 0, 1, nPTFVal)
							End If
							If nPTFSign <> 0 Then
								nPTFVal = -nPTFVal
							End If

							' After this comparison pMFU always equals the signed PIF value,
							' whatever the panel sent.
							If pMFU <> nPTFVal Then
								'UPGRADE_WARNING: Couldn't resolve default property of object nPTFVal. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								'UPGRADE_WARNING: Couldn't resolve default property of object pMFU. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
								pMFU = nPTFVal
							End If
						End If
					Else
						Err.Raise(vbObjectError + 5001)
					End If
					' Marks the session as ended normally for the Closed handler and reports the
					' connection to the host before unattended work starts.
					m_iStatus = 1
					DSCommEvent(NET_RpsTLB.IDSComm.eEventCodes.EventConnected, 0, "-1")
					' Mode 0 runs the actions locally through DoUnattended; modes 1 and 2 hand
					' control to the client callback's activity starters.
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

' Any error in the chain reaches here with bError set and drops the line using the same arguments
' as the other disconnect paths.
CleanExit:
		On Error Resume Next
		If bError Then
			Disconnect(0, 48, 5)
		End If
		Exit Sub

ErrHandler:
		' The error number is kept in lErrNumber before the error object is cleared.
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


	''' <summary>
	''' Runs a bitmask of unattended actions against the panel and then ends the session. PIF
	''' parameters 55/0/2 to 55/0/4 load the auto-sync and two ack settings first. An Actions value
	''' of 0 only sends UOM_NO_ACTIVITY to the client, though the later steps still run.
	''' </summary>
	Public Function DoUnattended(ByRef Actions As eUnattendedActions) As Integer
		
		On Error GoTo ErrHandler
		
        Dim lSMReturn As Integer
        
        lSMReturn = gPIF.GetParam(55, 0, 2, gAutoSync)
        lSMReturn = gPIF.GetParam(55, 0, 3, gAck1)
        lSMReturn = gPIF.GetParam(55, 0, 4, gAck2)
        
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
		' The date/time form runs for any Actions. In each following group only the first matching
		' flag is used: a mask with both receive and send panel flags only receives, and away
		' arming wins over stay-instant and off.
		FDateTime.Display()
		
		'--  Now evaluate bitmapped argument, Actions
		If (Actions And eUnattendedActions.eActionRecvPanel) = eUnattendedActions.eActionRecvPanel Then
			Fsync.optRecvPanel.Checked = True
			CheckPanelSyncronization(Fsync)
		ElseIf (Actions And eUnattendedActions.eActionSendPanel) = eUnattendedActions.eActionSendPanel Then 
			Fsync.optSendPanel.Checked = True
			CheckPanelSyncronization(Fsync)
		ElseIf (Actions And eUnattendedActions.eActionSyncAutoMode) = eUnattendedActions.eActionSyncAutoMode Then 
			' Auto mode sets gAutoSync and runs the sync check without choosing a direction on the
			' sync form.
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
			UnattendedArmStartup(FUOMArm, 1, 10)
		ElseIf (Actions And eUnattendedActions.eArmStayInstant) = eUnattendedActions.eArmStayInstant Then 
			FUOMArm.bArmState = 2
			UnattendedArmStartup(FUOMArm, 2, 10)
		ElseIf (Actions And eUnattendedActions.eActionArmOff) = eUnattendedActions.eActionArmOff Then 
			FUOMArm.bArmState = 3
			UnattendedArmStartup(FUOMArm, 3, 10)
		End If
		
		' The session is ended after the chosen actions, whether or not any flag matched.
		SMEndSession(0, 0, FQueue, 0, False)
		
ErrHandlerExit: 
		'Unload other forms.
		On Error Resume Next
		' Reached on success and after errors, so the helper forms are released either way.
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

	''' <summary>
	''' Resume Next lets one missing string skip a single caption while the rest are still set.
	''' </summary>
	Private Sub VBLM_SetProperties()

		On Error Resume Next

		'Set the controls to the language definition
		cmdTestPanel.Text = GetMultiString(134)
		cmdTestNetwork.Text = GetMultiString(135)
		' Answer starts hidden.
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
	''' Returns False at the first character not found in strAllowedChars. CompareMethod.Text makes
	''' the search ignore case, so "a" passes against STR_CODE_CHARS; "12a" fails against
	''' STR_PORT_CHARS, which has no letters, and an empty string returns True.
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

    ''' <summary>
    ''' Late binding through an Object reference reaches NetCallBack, which is set to False before
    ''' the layout is reapplied as if the connection type had been chosen again.
    ''' </summary>
    Private Sub tmrNetAnswer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrNetAnswer.Tick
        On Error GoTo ERR_tmrNetAnswer

        Dim oCommControl As Object
        oCommControl = gCommControl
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

    ''' <summary>
    ''' Sets up unattended network answering: a fresh remote network object, the network fields
    ''' shown, the message queue switched to network mode and the controls filled from settings.
    ''' Only when iUnattended is 0 (False compares as 0) is the connect stage run at once; its
    ''' result isn't checked here.
    ''' </summary>
    Function UInitilize_Network()
        On Error GoTo ERR_Initilize
        ' The old object is released before the new one is assigned, and gCommControl.Remote is
        ' set on the new object only.
        gCommControl = Nothing
        gCommControl = New clsNetwork()
        gCommControl.Remote = True
        ' Shows only the network host, port and test controls; other field groups keep their
        ' visibility.
        Me.NetworkControl = True
        MsgQ.frmMsgQueue.bIsNetwork = True


        Call InitilizeControls()
        Dim iCnst As Integer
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
        Resume Next

    End Function

	' The modem control's ring starts the answer, once the port and the modem are ready.
	Private Sub UComm_OnComm(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UComm.OnComm
		If UComm.CommEvent = MSCommLib.MSCommConstants.comEvRing And gPortInitlized Then ProcessTheRing()
	End Sub

	''' <summary>
	''' Returns 0 on success and the error number on failure.
	''' </summary>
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
        Dim Response As Object = Nothing

        ' Rings that come while a call is being answered are ignored.
        If gbRinging Then Exit Function
        ' Set before answering so rings that arrive during this call return at once; failures
        ' clear it again in the error path.
        gbRinging = True

        ' Answer, ask the panel who it is, then log on; a failure raises at the end, so the
        ' error path below drops the line and prepares the port again.
        iReturn = CommConnection(True, False, False, True)
        ' Connected is set only after a successful answer so SMNotify can use the line.
        If iReturn = 0 Then
            gCommControl.Connected = True
            iReturn = SMNotify(Me, 10, Response)
        End If
        If iReturn = 0 Then
            ' Panel type 59 is parsed by GetDetailsEzy; every other type by GetDetailsGV3.
            If gSettings.lPanelType = 59 Then GetDetailsEzy(Response) Else GetDetailsGV3(Response)
            iReturn = ConnectToPanel(False)
        End If
        ' Raising sends every failure, whichever step caused it, through the same recovery below.
        If iReturn Then Err.Raise(iReturn)

        Exit Function

EXIT_ProcessTheRing: 
		' Kick out
		On Error Resume Next
	
		Exit Function
	
ERR_ProcessTheRing: 
		' Default return value (one way or the other)
		ProcessTheRing = Err.Number

        ' Cleared so the next ring can start a new answer.
        gbRinging = False

        ' Waits one second before dropping the line and preparing the port again.
        System.Threading.Thread.Sleep(1000)

        gCommControl.ControlDisconnect(Nothing, True)

        ' Prepares the port, then the modem only if that worked, so the next ring finds the line
        ' ready to answer.
        iReturn = CommConnection(False, True, False, False)

        If iReturn = 0 Then
            iReturn = CommConnection(False, False, True, False)
        End If

		Call gErrObj.Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ProcessTheRing", "", 0, "", "", gWarningLevel, "")
		gErrObj.AddlText = ""
		Call gErrObj.LogError()
		Resume Next
	End Function

	''' <summary>
	''' Extracts the account and phone from a Notify reply into UAcctNoNet and UPhone, writing each
	''' byte as two hex digits. lPhone1 and lPhone2 start at 0 and serve only as array indexes.
	''' </summary>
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
            ' Bytes 23 to 25 give six hex digits: 0x00, 0x12, 0x34 gives "00", "12", "34".
            If Response(i) < 16 Then
                aPanel(lPhone1) = "0" & Hex(Response(i))
            Else
                aPanel(lPhone1) = Hex(Response(i))
            End If
            lPhone1 = lPhone1 + 1
        Next

        ' A value of 4 in byte 22 keeps only the last four digits, so the example above gives
        ' "1234" rather than "001234".
        If Val(Response(22)) = 4 Then
            UAcctNoNet = aPanel(1) & aPanel(2)
        Else
            UAcctNoNet = aPanel(0) & aPanel(1) & aPanel(2)
        End If

        UPhone = ""
        ' Counts the phone bytes 26 to 41 whose hex text contains an F; more than one such byte
        ' switches to the fixed four-byte format.
        For i = 26 To 41
            sTempEzy = Hex(Response(i))
            If sTempEzy.Contains("F") Then
                iPhoneCnt1 = iPhoneCnt1 + 1
            End If
        Next i
        ' The fixed format takes bytes 26 to 29 as eight hex digits, F digits included.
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
            ' Otherwise digits are read until the first byte containing F: 0x12, 0x34, 0x5F gives
            ' "12345". Byte 0x0F has hex text "F", so nothing comes before the F and a "0" is
            ' added.
            For i = 26 To 41
                sTemp = Hex(Response(i))
                If sTemp.Contains("F") Then
                    UPhone &= Mid(sTemp, 1, sTemp.IndexOf("F"))
                    ' A lone "F" comes from a byte below 16, whose high digit is 0, so that 0
                    ' belongs to the number.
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
		Resume Next

	End Sub

	''' <summary>
	''' Extracts account, phone, IP and port from a Notify reply into UAcctNoNet, UPhone, UIP and
	''' UPort, writing each byte as two hex digits unless noted.
	''' </summary>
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
        Dim aPhone(11) As Object
        Dim aPort(1) As Object
        Dim aIP(3) As Object

		

		' Local error handler
		On Error GoTo ErrHandler

        ' Bytes 23 to 27 give ten hex digits for the account.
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
        ' When the first six digits are all zero only the last four are kept: 00 00 00 12 34 gives
        ' "1234".
        If sAcctNo = "000000" Then
            UAcctNoNet = Mid(UAcctNoNet, 7, 10)
        End If
        UPhone = ""
        ' Twelve phone bytes, 28 to 39, are read; every byte is visited, because the F bytes don't
        ' end the loop.
        For i = 28 To 39
            Dim sTemp As String
            sTemp = Hex(Data(i))
            If sTemp.Contains("F") Then
                ' A byte with F after its first digit contributes a digit derived from its high
                ' nibble through ShiftIR; a byte starting with F contributes "0", except 0xFF,
                ' which adds nothing.
                If sTemp.IndexOf("F") > 0 Then
                    sTemp = Hex(ShiftIR((Data(i) And &HF0), 4))
                    aPhone(iCntr2) = Hex(sTemp)
                Else
                    If sTemp <> "FF" Then
                        aPhone(iCntr2) = "0"
                    End If
                End If
            ElseIf Data(i) < 16 Then
                aPhone(iCntr2) = "0" & Hex(Data(i))
            Else
                aPhone(iCntr2) = Hex(Data(i))
            End If

            UPhone &= aPhone(iCntr2)
            iCntr2 = iCntr2 + 1
        Next
        ' Hex digits A and B stand in for the keypad's # and *: bytes 0x12, 0xAB give "12AB" and
        ' then "12#*".
        UPhone = Replace(UPhone, "A", "#")
        UPhone = Replace(UPhone, "B", "*")

        UIP = ""
        ' Bytes 43 to 46 give UIP as eight hex digits, with no dots.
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
        ' Bytes 47 and 48 give UPort as four hex digits: 0x1F, 0x90 gives "1F90".
        For i = 47 To 48
            If Data(i) < 16 Then
                aPort(iCntr4) = "0" & Hex(Data(i))
            Else
                aPort(iCntr4) = Hex(Data(i))
            End If
            UPort &= aPort(iCntr4)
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

	''' <summary>
	''' Prepares the port, then the modem only if the port succeeded. Success sets gPortInitlized,
	''' which lets UComm ring events through to ProcessTheRing, and stops UOMCOMTimer; failure
	''' clears the flag and the timer keeps retrying.
	''' </summary>
	Public Function Reinitilize() As Object
		
		On Error GoTo ErrHandler
		
        Dim iCnst As Integer
		
        iCnst = CommConnection(False, True, False, False)
		If iCnst = 0 Then
            iCnst = CommConnection(False, False, True, False)
        End If
		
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

	''' <summary>
	''' Each tick retries port and modem preparation until Reinitilize succeeds and stops the timer.
	''' </summary>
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


    ''' <summary>
    ''' cmbConnect_SelectedIndexChanged assigns SelectedIndex directly, so list item 5 maps to
    ''' ctNetwork, item 2 to ctModemDial, and none of the six inserted items maps to ctCallerID (6).
    ''' </summary>
    Private Enum eControlType
        ctAutomatic = 0
        ctCallerID = 6
        ctManualDial = 1
        ctModemDial = 2
        ctDirect = 3
        ctVoicemail = 4
        ctNetwork = 5
    End Enum

    ''' <summary>
    ''' PerformConnection treats btDataAnswer (0) as "keep the current control", because CBool of 0
    ''' is False.
    ''' </summary>
    Private Enum eButtonType
        btDataAnswer = 0 'Data-answer radio button
        btNetAnswer = 1 'Receive-network connection button
        btDataConnect = 2 'Data-connect radio button
        btNetConnect = 3 'Connect-network radio button
        btDirect = 4
        btEnhancedDirect = 5 'Enhanced direct connect button
        btModemDialConnect = 6 'modem dial button
    End Enum

    ''' <summary>
    ''' Values double as cmbBaudRate indexes; the lists built here hold "1200" at index 0 and "2400"
    ''' at index 1.
    ''' </summary>
    Private Enum eBaudRate
        br1200 = 0
        br2400 = 1
        br300 = 2
        br4800 = 3
        br9600 = 4
        br14400 = 5
    End Enum

    ''' <summary>
    ''' Loads the text boxes from gSettings and builds both lists. Item 5 is selected unless
    ''' iUnattended is 2, which selects item 0; the baud list is set to 2400 and that text is
    ''' written back to gSettings.BaudRate. Resume Next lets a failed step skip only that line.
    ''' </summary>
    Public Sub InitilizeControls()
        On Error GoTo CtlInitError

        Dim oSettings As NET_RpsTLB.ICommSettings
        oSettings = gSettings

        ' Default list positions restored later by ModemControl and ModemDialControl.
        m_iModemBaud = eBaudRate.br2400
        m_iDirectBaud = eBaudRate.br9600

        txtComPort.Text = oSettings.CommPort
        txtInitString.Text = oSettings.InitString
        txtDataPhone.Text = oSettings.sDataPhone
        txtVoicePhone.Text = oSettings.sVoicePhone
        txtPassCode.Text = oSettings.sTempPasscode
        txtRemotePort.Text = oSettings.sRemotePort
        txtRemoteHost.Text = oSettings.sRemoteHost
        oSettings = Nothing

        ' Items are inserted, not replaced, so each call adds another six connection entries.
        cmbConnect.Items.Insert(0, GetMultiString(1827))
        cmbConnect.Items.Insert(1, GetMultiString(1829))
        cmbConnect.Items.Insert(2, GetMultiString(1830))
        cmbConnect.Items.Insert(3, GetMultiString(1831))
        cmbConnect.Items.Insert(4, GetMultiString(1832))
        cmbConnect.Items.Insert(5, GetMultiString(1356))

        cmbBaudRate.Items.Insert(0, "1200")
        cmbBaudRate.Items.Insert(1, "2400")
        If Not (gSettings.iUnattended = 2) Then
            cmbConnect.SelectedIndex = 5
        Else
            cmbConnect.SelectedIndex = 0
        End If

        ' Read back straight away so gSettings.BaudRate holds the list text, "2400".
        cmbBaudRate.SelectedIndex = eBaudRate.br2400
        gSettings.BaudRate = cmbBaudRate.Text

        Exit Sub

CtlInitError:
        With gErrObj
            .Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME,
                 "Reinitilize", "", 0, "", "", gWarningLevel, "")

            .AddlText = ""
            .LogError() ' pass in the error object
        End With
        Resume Next
        Resume
    End Sub

    ''' <summary>
    ''' Checks the account behind an incoming call with the client and then locks and loads the
    ''' panel. Returns 0 only when both calls return 0, otherwise -1. When iUnattended is neither 1
    ''' nor 2 both calls are skipped and the result is 0.
    ''' </summary>
    Public Function ForACK() As Integer
        On Error GoTo bUConnectERR
        Dim lRetValue As Integer

        '-----------Unattended-------------

        If gSettings.iUnattended = 1 Then
            ' UPanelIP is copied into the host box so a later network connect uses it.
            txtRemoteHost.Text = UPanelIP

            'This was done to incorporate the new input data method into the UON component.
            If gSettings.lPanelType = 66 Or gSettings.lPanelType = 67 Or gSettings.lPanelType = 68 Or gSettings.lPanelType = 71 Or gSettings.lPanelType = 70 Or gSettings.lPanelType = 69 Then
                ' The listed panel types get a comma-joined UIP: UPhone "1234", UIP "0A000001",
                ' UPort "1F90" give "1234,0A000001,1F90"; the second group also puts UIPCRC before
                ' the port.
                UIP = UPhone & "," & UIP & "," & UPort
            ElseIf gSettings.lPanelType = 72 Or gSettings.lPanelType = 73 Or gSettings.lPanelType = 74 Or gSettings.lPanelType = 75 Or gSettings.lPanelType = 76 Or gSettings.lPanelType = 77 Or
                   gSettings.lPanelType = 78 Or gSettings.lPanelType = 79 Or gSettings.lPanelType = 80 Or gSettings.lPanelType = 81 Or gSettings.lPanelType = 82 Then
                UIP = UPhone & "," & UIP & "," & UIPCRC & "," & UPort
            End If

            ' Mode 1 validates with the joined UIP and UPanelIP; mode 2 joins the same parts into
            ' UPhone instead and validates with that.
            lRetValue = ClientCallback.DSValidateAccountUON(UAcctNoNet, UIP, UPanelIP, CStr(gSettings.lPanelType))
            '-------------------------------------------
            '-----------Attended-------------
        ElseIf gSettings.iUnattended = 2 Then
            If gSettings.lPanelType = 66 Or gSettings.lPanelType = 67 Or gSettings.lPanelType = 68 Or gSettings.lPanelType = 71 Or gSettings.lPanelType = 70 Or gSettings.lPanelType = 69 Then
                UPhone = UPhone & "," & UIP & "," & UPort
            ElseIf gSettings.lPanelType = 72 Or gSettings.lPanelType = 73 Or gSettings.lPanelType = 74 Or gSettings.lPanelType = 75 Or gSettings.lPanelType = 76 Or gSettings.lPanelType = 77 Or
                   gSettings.lPanelType = 78 Or gSettings.lPanelType = 79 Or gSettings.lPanelType = 80 Or gSettings.lPanelType = 81 Then
                UPhone = UPhone & "," & UIP & "," & UIPCRC & "," & UPort
            End If
            lRetValue = ClientCallback.DSValidateAccount(UAcctNoNet, UPhone, CStr(gPanelType))
        End If

        '-----------------------------------
        If lRetValue = 0 Then
            '-----------Retrived success from DS Validate Account---
            If gSettings.iUnattended = 1 Then
                lRetValue = ClientCallback.DSLockAndLoadPanelUON(UAcctNoNet, UIP)
                ' After a successful lock for panel type 59, the controls are reloaded and the
                ' connect stage runs again.
                If lRetValue = 0 And gSettings.lPanelType = 59 Then
                    InitilizeControls()
                    lRetValue = CommConnection(False, False, False, True)
                End If
            ElseIf gSettings.iUnattended = 2 Then
                lRetValue = ClientCallback.DSLockAndLoadPanel(UAcctNoNet, UPhone)
            End If
            If lRetValue = 0 Then
                ForACK = 0
            Else
                ForACK = -1
            End If
        Else
            ForACK = -1
        End If
        Exit Function

bUConnectERR:
        With gErrObj
            .Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME,
                 "Reinitilize", "", 0, "", "", gWarningLevel, "")

            .AddlText = ""
            .LogError() ' pass in the error object
        End With
        Resume Next
        Resume
    End Function

    Function UInitilize()
        On Error GoTo UCInitError
        ' The modem twin of UInitilize_Network: the timer retries until the port and the modem
        ' are ready; the first try runs now.
        gUnattendedControl = UComm
        ' The old control is released first and a fresh modem object takes its place; the timer is
        ' enabled before the first Reinitilize, so a failed first try is retried on each tick.
        gCommControl = Nothing
        gCommControl = New clsModem()
        Call InitilizeControls()
        UOMCOMTimer.Enabled = True
        Call Reinitilize()

        On Error Resume Next

        Exit Function

UCInitError:
        With gErrObj
            .Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME,
                 "UInitilize", "", 0, "", "", gWarningLevel, "")

            .AddlText = ""
            .LogError() ' pass in the error object
        End With
        Resume Next
        Resume
    End Function



    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents txtPassCode As System.Windows.Forms.TextBox
    Public WithEvents cmdModemdial As System.Windows.Forms.Button
    Public WithEvents cmdTestPanel As System.Windows.Forms.Button
    Public WithEvents cmdTestNetwork As System.Windows.Forms.Button
    Public WithEvents txtRemotePort As System.Windows.Forms.TextBox
    Public WithEvents cmbBaudRate As System.Windows.Forms.ComboBox
    Public WithEvents cmbConnect As System.Windows.Forms.ComboBox
    Public WithEvents txtInitString As System.Windows.Forms.TextBox
    Public WithEvents txtRemoteHost As System.Windows.Forms.TextBox
    Public WithEvents cmdAnswer As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents txtDataPhone As System.Windows.Forms.TextBox
    Public WithEvents txtComPort As System.Windows.Forms.TextBox
    Public WithEvents txtVoicePhone As System.Windows.Forms.TextBox
    Public WithEvents txtPad As System.Windows.Forms.TextBox
    Public WithEvents lblPassCode As System.Windows.Forms.Label
    Public WithEvents lblRemotePort As System.Windows.Forms.Label
    Public WithEvents lblComPort As System.Windows.Forms.Label
    Public WithEvents lblBaudRate As System.Windows.Forms.Label
    Public WithEvents lblInitString As System.Windows.Forms.Label
    Public WithEvents lblRemoteHost As System.Windows.Forms.Label
    Public WithEvents lblPanelPhone As System.Windows.Forms.Label
    Public WithEvents lblVoicePhone As System.Windows.Forms.Label

    ''' <summary>
    ''' Routine errors are logged under this module name.
    ''' </summary>
    Private Const mcMODULE_NAME As String = "frmCommInterface"
    Private m_iModemBaud As eBaudRate
    Private m_iDirectBaud As eBaudRate
    ''' <summary>
    ''' Text that a Test Comm Path reply must start with to count as a ping result;
    ''' cmdTestPanel_Click sets it to string 109.
    ''' </summary>
    Private m_sPingResponse As String
    ''' <summary>
    ''' True during a network echo test or a panel test. A second Test Network click clears it to
    ''' stop the echo loop, and an acknowledged Establish Connection reply sends another test
    ''' request while it is set.
    ''' </summary>
    Private m_bPinging As Boolean
    ''' <summary>
    ''' Reset by Connect, Answer and Test Panel; counts matched ping replies or challenge timeouts
    ''' within one attempt.
    ''' </summary>
    Private m_iRetryCount As Short
    'The current display/variable configuration
    Private m_CurrControl As eControlType
    ' flag used when opening the frmCommInterface to not
    ' prompt for resetting communication parameters
    Private m_bIsCancel As Boolean


    ''' <summary>
    ''' Hides the modem and network field groups before the new connection type shows its own; the
    ''' other groups are left to the setter the new type calls.
    ''' </summary>
    Private Sub HideAll()
        On Error GoTo ErrorHandler

        ModemControl = False
        NetworkControl = False
ExitPoint:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        With gErrObj

            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "HideAll", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
        End With
        Resume ExitPoint
        Resume
    End Sub

    ''' <summary>
    ''' Shows or hides port, baud, init string and data phone together, and always hides
    ''' cmdModemdial. Showing restores the saved modem baud position; hiding disables Answer.
    ''' </summary>
    Private WriteOnly Property ModemControl() As Boolean
        Set(ByVal Value As Boolean)
            On Error GoTo ErrorHandler
            lblComPort.Visible = Value
            txtComPort.Visible = Value
            lblBaudRate.Visible = Value
            cmbBaudRate.Visible = Value
            lblInitString.Visible = Value
            txtInitString.Visible = Value
            lblPanelPhone.Visible = Value
            txtDataPhone.Visible = Value
            cmdModemdial.Visible = False
            If Value = True Then
                cmbBaudRate.SelectedIndex = m_iModemBaud

            Else
                cmdAnswer.Enabled = False
            End If
ExitPoint:
            On Error Resume Next
            Exit Property
ErrorHandler:
            With gErrObj

                .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ModemControl[Let]", "", 0, "", "", gWarningLevel, "")
                .AddlText = ""
                .LogError()
            End With
            Resume ExitPoint
            Resume
        End Set
    End Property


    ''' <summary>
    ''' Same as ModemControl without the data phone, since manual dialling needs no number.
    ''' </summary>
    Private WriteOnly Property ManualControl() As Boolean
        Set(ByVal Value As Boolean)
            On Error GoTo ErrorHandler
            lblComPort.Visible = Value
            txtComPort.Visible = Value
            lblBaudRate.Visible = Value
            cmbBaudRate.Visible = Value
            lblInitString.Visible = Value
            txtInitString.Visible = Value
            cmdModemdial.Visible = False

            If Value = True Then
                cmbBaudRate.SelectedIndex = m_iModemBaud
            Else
                cmdAnswer.Enabled = False
            End If

ExitPoint:
            On Error Resume Next
            Exit Property
ErrorHandler:
            With gErrObj

                .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ManualControl[Let]", "", 0, "", "", gWarningLevel, "")
                .AddlText = ""
                .LogError()
            End With
            Resume ExitPoint
            Resume
        End Set
    End Property


    ''' <summary>
    ''' Shows port, baud, init string and voice phone; cmdModemdial is hidden whatever the value.
    ''' </summary>
    Private WriteOnly Property VoiceControl() As Boolean
        Set(ByVal Value As Boolean)
            On Error GoTo ErrorHandler
            lblComPort.Visible = Value
            txtComPort.Visible = Value
            lblBaudRate.Visible = Value
            cmbBaudRate.Visible = Value
            lblInitString.Visible = Value
            txtInitString.Visible = Value
            lblVoicePhone.Visible = Value
            txtVoicePhone.Visible = Value
            cmdModemdial.Visible = False
ExitPoint:
            On Error Resume Next
            Exit Property
ErrorHandler:
            With gErrObj

                .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "VoiceControl[Let]", "", 0, "", "", gWarningLevel, "")
                .AddlText = ""
                .LogError()
            End With
            Resume ExitPoint
            Resume
        End Set
    End Property


    ''' <summary>
    ''' Only the port fields follow Value; the init string label and box are made visible in either
    ''' case.
    ''' </summary>
    Private WriteOnly Property DirectControl() As Boolean
        Set(ByVal Value As Boolean)
            On Error GoTo ErrorHandler
            lblComPort.Visible = Value
            txtComPort.Visible = Value
            lblInitString.Visible = True
            txtInitString.Visible = True
            cmdModemdial.Visible = False
ExitPoint:
            On Error Resume Next
            Exit Property
ErrorHandler:
            With gErrObj

                .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "DirectControl[Let]", "", 0, "", "", gWarningLevel, "")
                .AddlText = ""
                .LogError()
            End With
            Resume ExitPoint
            Resume
        End Set
    End Property


    ''' <summary>
    ''' Same fields as ModemControl, but showing selects the m_iDirectBaud list position instead of
    ''' the modem one.
    ''' </summary>
    Private WriteOnly Property ModemDialControl() As Boolean
        Set(ByVal Value As Boolean)
            On Error GoTo ErrorHandler
            lblComPort.Visible = Value
            txtComPort.Visible = Value
            lblBaudRate.Visible = Value
            cmbBaudRate.Visible = Value
            lblInitString.Visible = Value
            txtInitString.Visible = Value
            lblPanelPhone.Visible = Value
            txtDataPhone.Visible = Value
            cmdModemdial.Visible = False
            If Value = True Then
                cmbBaudRate.SelectedIndex = m_iDirectBaud
            End If
ExitPoint:
            On Error Resume Next
            Exit Property
ErrorHandler:
            With gErrObj

                .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "EnhancedDirectControl[Let]", "", 0, "", "", gWarningLevel, "")
                .AddlText = ""
                .LogError()
            End With
            Resume ExitPoint
            Resume
        End Set
    End Property


    ''' <summary>
    ''' Shows or hides the host and port fields and both test buttons together.
    ''' </summary>
    Private WriteOnly Property NetworkControl() As Boolean
        Set(ByVal Value As Boolean)
            On Error GoTo ErrorHandler
            lblRemoteHost.Visible = Value
            txtRemoteHost.Visible = Value
            lblRemotePort.Visible = Value
            txtRemotePort.Visible = Value
            cmdTestPanel.Visible = Value
            cmdTestNetwork.Visible = Value
ExitPoint:
            On Error Resume Next
            Exit Property
ErrorHandler:
            With gErrObj

                .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "NetworkControl[Let]", "", 0, "", "", gWarningLevel, "")
                .AddlText = ""
                .LogError()
            End With
            Resume ExitPoint
            Resume
        End Set
    End Property

    ''' <summary>
    ''' Appends the line with a CRLF, then moves the caret to the end and scrolls there so the
    ''' newest line stays in view.
    ''' </summary>
    Public Sub AddStatus(ByRef NewStatusLine As String)
        On Error GoTo ErrorHandler
        txtPad.Text = txtPad.Text & NewStatusLine & vbCrLf
        txtPad.SelectionStart = Len(txtPad.Text)
        txtPad.ScrollToCaret()
ExitPoint:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        With gErrObj

            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "AddStatus", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
        End With
        Resume ExitPoint
        Resume
    End Sub

    ''' <summary>
    ''' Fills and shows the form as a modal dialog, then reports 2 through istatus if m_bIsCancel is
    ''' set, otherwise 1. The title comes from string 150 with PANEL replaced, and panel type 56
    ''' gets a different passcode label.
    ''' </summary>
    Public Sub Display(ByRef istatus As Short)
        On Error GoTo ErrorHandler
        Dim sPrompt As String
        With gSettings
            ' Resets the saved CRC array to four zeros at the start of each showing.
            modToolbox.gSavedCRCs = New Integer(3) {}
            sPrompt = GetMultiString(150)
            sPrompt = ReplaceVariable(sPrompt, "PANEL", .sPanelName)
            Me.Text = sPrompt
            If .lPanelType = 56 Then
                lblPassCode.Text = GetMultiString(148)
            End If
            m_iModemBaud = eBaudRate.br2400
            m_iDirectBaud = eBaudRate.br9600

            txtComPort.Text = CStr(.CommPort)
            txtInitString.Text = .InitString
            txtDataPhone.Text = .sDataPhone
            txtVoicePhone.Text = .sVoicePhone
            txtPassCode.Text = .sTempPasscode
            txtRemotePort.Text = .sRemotePort
            txtRemoteHost.Text = .sRemoteHost
        End With

        cmbConnect.Items().Insert(0, GetMultiString(1827)) 'auto
        cmbConnect.Items().Insert(1, GetMultiString(1829)) 'Initiate call
        cmbConnect.Items().Insert(2, GetMultiString(1830)) 'Direct
        cmbConnect.Items().Insert(3, GetMultiString(1831)) 'Modem/Direct dial
        cmbConnect.Items().Insert(4, GetMultiString(1832)) 'TCP/IP Network
        cmbConnect.Items().Insert(5, GetMultiString(1356)) 'Analyzer
        cmbBaudRate.Items().Insert(0, "1200") 'always the same

        cmbBaudRate.Items().Insert(1, "2400") 'always the same
        ' Selecting item 0 first makes sure the change handler runs at least once, even when
        ' sOneTimeCode also names item 0.
        cmbConnect.SelectedIndex = 0
        ' sOneTimeCode is read as a list position, so "4" selects the fifth item.
        cmbConnect.SelectedIndex = CShort(gSettings.sOneTimeCode)
        cmbBaudRate.SelectedIndex = eBaudRate.br2400

        Dim bUseWait, bButton As Boolean
        bUseWait = True
        bButton = False
        ' All fields enabled with no abort caption, then Connect and Answer are narrowed by
        ' CanIConnect.
        ControlButtons(bUseWait, bButton)
        CanIConnect()
        txtPad.Text = ""

ExitPoint:
        On Error Resume Next
        ' The error path resumes here too, so the dialog still opens after a setup error.
        Me.ShowDialog()
        ' After the dialog closes, a one-second pause comes before Close and the status result.
        Threading.Thread.Sleep(1000)
        Me.Close()

        If m_bIsCancel Then
            istatus = 2
        Else
            istatus = 1
        End If
        Exit Sub
ErrorHandler:
        With gErrObj

            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Display()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .MsgBox_Renamed()
            .LogError()
            .Clear()
        End With
        Resume ExitPoint
    End Sub

    ''' <summary>
    ''' The choice is remembered only for modem-based types, so a later switch back restores it
    ''' through ModemControl or ManualControl.
    ''' </summary>
    Private Sub cmbBaudRate_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbBaudRate.SelectedIndexChanged
        If DefInstance.IsInitializing Then
            Exit Sub
        End If
        On Error GoTo ErrorHandler

        Select Case m_CurrControl
            Case eControlType.ctAutomatic, eControlType.ctManualDial, eControlType.ctModemDial, eControlType.ctCallerID
                m_iModemBaud = cmbBaudRate.SelectedIndex
        End Select
ExitPoint:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        With gErrObj

            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "cmbBaudRate_Click", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume ExitPoint
        Resume
    End Sub

    ''' <summary>
    ''' Applies a connection type: the list position becomes m_CurrControl, all groups are hidden,
    ''' buttons are rechecked and the client is told. Then the type's own fields and tooltip are
    ''' shown. Several handlers call it directly to reset the layout after a test or abort.
    ''' </summary>
    Private Sub cmbConnect_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbConnect.SelectedIndexChanged
        If DefInstance.IsInitializing Then
            Exit Sub
        End If
        On Error GoTo ErrorHandler

        m_CurrControl = cmbConnect.SelectedIndex
        HideAll()
        CanIConnect()
        MakeCallback("SET_CONNECTION_TYPE", CObj(m_CurrControl), Nothing)

        ' Network mode in the message queue is cleared first and set again only for ctNetwork.
        frmMsgQueue.bIsNetwork = False
        Select Case m_CurrControl

            Case eControlType.ctAutomatic
                ModemControl = True
                ToolTip1.SetToolTip(cmbConnect, GetMultiString(1948))
            Case eControlType.ctCallerID
                ModemControl = True   'this is the same as ctAutomatic, but we don't want to initiate
                ToolTip1.SetToolTip(cmbConnect, cmbConnect.SelectedItem.ToString())
            Case eControlType.ctVoicemail
                'this is the same as ctAutomatic, but we don't do the comp code nego.
                ModemControl = True
                ToolTip1.SetToolTip(cmbConnect, GetMultiString(1952))
            Case eControlType.ctManualDial
                ManualControl = True
                ToolTip1.SetToolTip(cmbConnect, GetMultiString(1949))
            Case eControlType.ctDirect
                DirectControl = True
                ToolTip1.SetToolTip(cmbConnect, GetMultiString(1951))
            Case eControlType.ctModemDial
                ModemDialControl = True
                ToolTip1.SetToolTip(cmbConnect, GetMultiString(1950))
            Case eControlType.ctNetwork
                NetworkControl = True
                frmMsgQueue.bIsNetwork = True
                ToolTip1.SetToolTip(cmbConnect, GetMultiString(1953))
        End Select
ExitPoint:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        With gErrObj

            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "cmbConnect_Click", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume ExitPoint
        Resume
    End Sub

    ''' <summary>
    ''' With caption string 125 the button closes the form; with any other caption it aborts the
    ''' attempt in progress. The abort sets AbortPending, which CommConnection's stage checks and
    ''' the challenge reply branch honour, drops the line and resets the form for another try.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        On Error GoTo ErrorHandler
        Dim bUseWait As Boolean
        Dim vReturn As Boolean
        Dim sMsg As String
        Dim iBase, iOffset As Short
        Dim iComponent As Short
        If cmdCancel.Text = GetMultiString(125) Then
            Me.Close()
        Else
            cmdModemdial.Visible = False
            cmdModemdial.Enabled = False
            bUseWait = False
            vReturn = False
            ControlButtons(bUseWait, vReturn)

            ' Set before Disconnect so code still running for this attempt sees the abort first.
            gCommControl.AbortPending = True
            sMsg = GetMultiString(152)
            AddStatus(sMsg)
            iBase = 0
            iOffset = 48
            iComponent = 5
            Call Disconnect(iBase, iOffset, iComponent)
            txtPad.Text = ""
            bUseWait = True
            vReturn = False
            ControlButtons(bUseWait, vReturn)
            m_bPinging = False

            ' Restores the close caption so the next click closes the form.
            cmdCancel.Text = GetMultiString(125)
            cmbConnect_SelectedIndexChanged(cmbConnect, New System.EventArgs())
        End If

ExitPoint:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        With gErrObj

            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "cmdCancel_Click", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume ExitPoint
        Resume
    End Sub

    ''' <summary>
    ''' Finishes a modem-dial connection after CommConnection showed this button: dials with the
    ''' current control, then sends the passcode after half a second. Any non-zero result drops the
    ''' line and resets the form the same way an abort does.
    ''' </summary>
    Private Sub cmdModemdial_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdModemdial.Click
        On Error GoTo ErrorHandler
        Dim iStatus As Integer
        Dim iBase, iOffset As Short
        Dim iComponent As Short
        If Not gCommControl.AbortPending Then
            cmdModemdial.Enabled = False
            bModemdial = True
            Me.Refresh()
            ' Connect is called on the object CommConnection already prepared, without preparing
            ' the port again.
            iStatus = gCommControl.Connect(Me, False)
        Else
            Err.Raise(ABORT_CONNECTION)
        End If
        Dim bUseWait As Boolean
        If iStatus = 0 Then
            bUseWait = False

            ControlButtons(bUseWait, False)
            System.Threading.Thread.Sleep(500)
            iStatus = ConnectToPanel(False) 'false means dont supress timeout messages
            If iStatus <> 0 Then
                Err.Raise(iStatus)
            End If
        End If
ExitPoint:
        On Error Resume Next
        ' Only a non-zero status reaches the reset; a successful dial leaves the form as it is for
        ' the reply chain.
        If iStatus <> 0 Then
            cmdModemdial.Visible = False
            cmdModemdial.Enabled = False
            bUseWait = False



            ControlButtons(bUseWait, False)

            gCommControl.AbortPending = True
            iBase = 0
            iOffset = 48
            iComponent = 5

            Disconnect(iBase, iOffset, iComponent)
            txtPad.Text = ""
            bUseWait = True


            ControlButtons(bUseWait, False)
            m_bPinging = False


            cmdCancel.Text = GetMultiString(125)
            cmbConnect_SelectedIndexChanged(cmbConnect, New System.EventArgs())
        End If
        Exit Sub
ErrorHandler:
        With gErrObj

            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "cmdModemdial_Click", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume ExitPoint
        Resume
    End Sub

    ''' <summary>
    ''' The button toggles: while its caption is string 149 a click only clears m_bPinging, which
    ''' stops the running loop. Otherwise it resolves the host, then sends up to four echoes,
    ''' stopping at the first failure or when the loop is stopped.
    ''' </summary>
    Private Sub cmdTestNetwork_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTestNetwork.Click
        On Error GoTo ErrorHandler
        Dim iStatus As Integer
        Dim bUseWait, vReturn As Boolean
        Dim sMsg As String
        Dim j As Short
        Dim sIp As String

        If cmdTestNetwork.Text = GetMultiString(149) Then
            m_bPinging = False 'Will cause the ICMPecho loop to exit
            Exit Sub
        Else
            bUseWait = False
            vReturn = False
            ControlButtons(bUseWait, vReturn)
            cmdTestNetwork.Text = GetMultiString(149) ' change the text to "Cancel"
            cmdTestNetwork.Enabled = True
            cmdTestNetwork.Focus()

            m_bPinging = True
            txtPad.Text = ""

            ' Paints the new caption before the blocking DNS lookup and echo loop.
            System.Windows.Forms.Application.DoEvents()
            iStatus = CheckIP(True) 'Verbose state is true
            If iStatus <> 0 Then
                Err.Raise(ERR_INVALIDHOST)
            End If

            sIp = gValidIp
            For j = 0 To 3
                iStatus = SendEcho(sIp, 255, 10, sMsg)
                AddStatus(sMsg)
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(500)
                If iStatus <> 0 Then '0 is success
                    Exit For
                Else
                    ' DoEvents inside the loop lets a second click clear m_bPinging, which skips
                    ' the remaining echoes.
                    If Not m_bPinging Then
                        GoTo ExitPoint
                    End If
                End If
            Next
            System.Threading.Thread.Sleep(500)
        End If


' Reached on completion, stop or error; restores the caption, the buttons and the layout.
ExitPoint:
        On Error Resume Next
        txtPad.Text = ""
        m_bPinging = False
        cmdTestNetwork.Text = GetMultiString(135)
        vReturn = True
        bUseWait = False
        ControlButtons(vReturn, bUseWait)
        cmbConnect_SelectedIndexChanged(cmbConnect, New System.EventArgs())

        Exit Sub
ErrorHandler:
        With gErrObj

            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "cmdTestNetwork_Click()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            ' The message box is skipped in unattended mode; the error is still logged.
            If Not gUnattendedMode Then
                .MsgBox_Renamed()
            End If
            .LogError()
            .Clear()
        End With
        Resume ExitPoint
    End Sub

    ''' <summary>
    ''' Sends four test pings over a fresh network object built from the resolved host and port; the
    ''' replies arrive in ResponseReceived's Test Comm Path branch, which counts matching echoes.
    ''' </summary>
    Private Sub cmdTestPanel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTestPanel.Click
        On Error GoTo ErrorHandler
        Dim oNetwork As Object
        Dim bUseWait, vReturn As Boolean

        ' The current link is dropped and released before the test, so a later connect builds a
        ' new control object.
        If gCommControl IsNot Nothing Then
            gCommControl.ControlDisconnect(Nothing, True)
            gCommControl = Nothing
        End If
        Select Case m_CurrControl
            Case eControlType.ctNetwork
                If CheckIP(True) <> 0 Then
                    Exit Sub
                End If
                oNetwork = New clsNetwork
                With oNetwork
                    .RemoteHost = gValidIp
                    .RemotePort = txtRemotePort.Text
                End With
                gCommControl = oNetwork 'Set up the global access thing
        End Select

        bUseWait = False
        vReturn = True
        ControlButtons(bUseWait, vReturn)
        m_bPinging = True
        ' Replies starting with this text are treated as ping results rather than echo data.
        m_sPingResponse = GetMultiString(109)
        m_iRetryCount = 0
        oNetwork.Ping(CShort(4), Me)
ExitPoint:
        On Error Resume Next
        oNetwork = Nothing
        Exit Sub
ErrorHandler:
        With gErrObj

            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "cmdTestPanel_Click", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume ExitPoint
        Resume
    End Sub

    ''' <summary>
    ''' Called from the constructor after InitializeComponent, so each new form is registered once.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        AddGUIDObject(Me)
    End Sub

End Class
