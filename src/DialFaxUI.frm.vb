Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports NET_ErrorObject
Imports MsgQ
Partial Friend Class frmCommInterface
    Inherits System.Windows.Forms.Form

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

    Private Const mcMODULE_NAME As String = "frmCommInterface"
    ''' <summary>
    ''' These hold cmbBaudRate indices, not bit rates.
    ''' </summary>
    Private m_iModemBaud As eBaudRate
    Private m_iDirectBaud As eBaudRate
    Private m_sPingResponse As String
    ''' <summary>
    ''' This flag is shared by the echo loop, the panel test and Cancel; clearing it ends the echo
    ''' loop.
    ''' </summary>
    Private m_bPinging As Boolean
    Private m_iRetryCount As Short
    Private m_CurrControl As eControlType
    Private m_bIsCancel As Boolean


    ''' <summary>
    ''' Hiding the modem group clears the COM port, baud, init string and phone fields shared by the
    ''' other serial modes, and it disables cmdAnswer.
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
                cmdAnswer.Enabled = cmdAnswer.Enabled
                ' The stored value is used as an index into cmbBaudRate, which holds only two
                ' items. An index out of range raises and ends in the handler.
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
                cmdAnswer.Enabled = cmdAnswer.Enabled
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


    Private WriteOnly Property DirectControl() As Boolean
        Set(ByVal Value As Boolean)
            On Error GoTo ErrorHandler
            lblComPort.Visible = Value
            txtComPort.Visible = Value
            ' The init-string fields are made visible whatever Value is.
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
    ''' Unlike ModemControl, this restores m_iDirectBaud. Any later change the user makes in this
    ''' mode is still saved to m_iModemBaud by cmbBaudRate_SelectedIndexChanged.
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

                ' Errors from this setter are logged under the name EnhancedDirectControl[Let].
                .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "EnhancedDirectControl[Let]", "", 0, "", "", gWarningLevel, "")
                .AddlText = ""
                .LogError()
            End With
            Resume ExitPoint
            Resume
        End Set
    End Property


    ''' <summary>
    ''' This shows the host, the port and both test buttons, which only network mode uses.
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

    Public Sub AddStatus(ByRef NewStatusLine As String)
        On Error GoTo ErrorHandler
        ' Each status line ends with CRLF. The caret is moved to the end before ScrollToCaret so
        ' the newest line stays in view.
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

    Public Sub Display(ByRef istatus As Short)
        On Error GoTo ErrorHandler
        Dim sPrompt As String
        With gSettings
            ' The array has four elements, 0 to 3, and replaces gSavedCRCs so earlier values are
            ' not carried into this session.
            Dim saRetries(3) As Integer
            modToolbox.gSavedCRCs = saRetries
            sPrompt = GetMultiString(150)
            sPrompt = ReplaceVariable(sPrompt, "PANEL", .sPanelName)
            Me.Text = sPrompt
            If .lPanelType = 56 Then
                lblPassCode.Text = GetMultiString(148)
            End If
            ' Both bauds are reset on every Display, so a choice made in an earlier session is not
            ' kept.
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

        ' The item order must match eControlType, because cmbConnect_SelectedIndexChanged stores
        ' SelectedIndex straight into m_CurrControl.
        cmbConnect.Items().Insert(0, GetMultiString(1827)) 'auto
        cmbConnect.Items().Insert(1, GetMultiString(1829)) 'Initiate call
        cmbConnect.Items().Insert(2, GetMultiString(1830)) 'Direct
        cmbConnect.Items().Insert(3, GetMultiString(1831)) 'Modem/Direct dial
        cmbConnect.Items().Insert(4, GetMultiString(1832)) 'TCP/IP Network
        cmbConnect.Items().Insert(5, GetMultiString(1356)) 'Analyzer
        cmbBaudRate.Items().Insert(0, "1200") 'always the same

        cmbBaudRate.Items().Insert(1, "2400") 'always the same
        cmbConnect.SelectedIndex = 0
        ' CShort on sOneTimeCode raises for non-numeric text, and an index outside 0 to 5 raises
        ' too; either way the handler logs it and the dialog still shows.
        cmbConnect.SelectedIndex = CShort(gSettings.sOneTimeCode)
        cmbBaudRate.SelectedIndex = 1

        Dim bUseWait, bButton As Boolean
        bUseWait = True
        bButton = False
        ControlButtons(bUseWait, bButton)
        CanIConnect()
        txtPad.Text = ""

' ShowDialog sits after On Error Resume Next, so the dialog still opens when setup above fails,
' and any error from here on is ignored.
ExitPoint:
        On Error Resume Next
        Me.ShowDialog()
        ' This sleep runs after the modal loop ends and blocks the calling thread for one second
        ' before the form is closed.
        Threading.Thread.Sleep(1000)
        Me.Close()

        ' The caller reads the result through the ByRef istatus: 2 when m_bIsCancel is set,
        ' otherwise 1.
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

    Private Sub cmbBaudRate_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbBaudRate.SelectedIndexChanged
        ' Change events raised while the form is initializing are ignored, so filling the combos
        ' in Display does not trigger the handlers.
        If DefInstance.IsInitializing Then
            Exit Sub
        End If
        On Error GoTo ErrorHandler

        ' Only the modem-style modes store the chosen index. Direct and network modes leave
        ' m_iModemBaud unchanged.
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

    Private Sub cmbConnect_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbConnect.SelectedIndexChanged
        If DefInstance.IsInitializing Then
            Exit Sub
        End If
        On Error GoTo ErrorHandler

        ' m_CurrControl is the cmbConnect index taken as eControlType. HideAll clears the old
        ' field group before the matching group is shown below.
        m_CurrControl = cmbConnect.SelectedIndex
        HideAll()
        CanIConnect()
        MakeCallback("SET_CONNECTION_TYPE", CObj(m_CurrControl), Nothing)

        ' bIsNetwork is reset for every type and set again only for ctNetwork, so the flag always
        ' follows the current selection.
        frmMsgQueue.bIsNetwork = False
        Select Case m_CurrControl

            Case eControlType.ctAutomatic
                ModemControl = True
                ToolTip1.SetToolTip(cmbConnect, GetMultiString(1948))
            Case eControlType.ctCallerID
                ' Caller ID and voicemail show the same fields as automatic mode; any difference
                ' in behaviour lives outside this form.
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

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        On Error GoTo ErrorHandler
        Dim bUseWait As Boolean
        Dim vReturn As Boolean
        Dim sMsg As String
        Dim iBase, iOffset As Short
        Dim iComponent As Short
        ' The button has two roles, chosen by its caption: with string 125 it closes the form,
        ' otherwise it aborts the connection in progress.
        If cmdCancel.Text = GetMultiString(125) Then
            Me.Close()
        Else
            cmdModemdial.Visible = False
            cmdModemdial.Enabled = False
            bUseWait = False
            vReturn = False
            ControlButtons(bUseWait, vReturn)

            ' AbortPending is set before Disconnect so that pending operations see the abort. It
            ' also stops cmdModemdial_Click from dialling again.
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

            ' The caption goes back to the close text so the next click closes the form. The
            ' selection handler is then replayed to redraw the fields for the current type.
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

    Private Sub cmdModemdial_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdModemdial.Click
        On Error GoTo ErrorHandler
        Dim iStatus As Integer
        Dim iBase, iOffset As Short
        Dim iComponent As Short
        If Not gCommControl.AbortPending Then
            cmdModemdial.Enabled = False
            bModemdial = True
            Me.Refresh()
            iStatus = gCommControl.Connect(Me, False)
        Else
            ' When AbortPending is already set, this error is logged and iStatus stays 0, so the
            ' teardown at ExitPoint is skipped.
            Err.Raise(-2147216501)
        End If
        Dim bUseWait As Boolean
        If iStatus = 0 Then
            bUseWait = False

            ControlButtons(bUseWait, False)
            ' This pauses half a second after Connect succeeds and before the panel handshake.
            System.Threading.Thread.Sleep(500)
            iStatus = ConnectToPanel(False) 'false means dont supress timeout messages
            If iStatus <> 0 Then
                Err.Raise(iStatus)
            End If
        End If
ExitPoint:
        On Error Resume Next
        ' Any nonzero status, from Connect or from ConnectToPanel, runs the same teardown as the
        ' Cancel button and puts the caption back to the close text.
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

    Private Sub cmdTestNetwork_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTestNetwork.Click
        On Error GoTo ErrorHandler
        Dim iStatus As Integer
        Dim bUseWait, vReturn As Boolean
        Dim sMsg As String
        Dim j As Short
        Dim sIp As String

        ' The button toggles by caption. While it reads string 149, a click only clears
        ' m_bPinging, and the echo loop below checks that flag after each reply.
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

            ' DoEvents lets a second click on this button, or on Cancel, run while the loop is
            ' busy on the UI thread.
            System.Windows.Forms.Application.DoEvents()
            iStatus = CheckIP(True) 'Verbose state is true
            If iStatus <> 0 Then
                Err.Raise(-2147216471)
            End If

            sIp = gValidIp
            ' This sends at most four echoes and stops at the first failure or when m_bPinging is
            ' cleared.
            For j = 0 To 3
                iStatus = SendEcho(sIp, 255, 10, sMsg)
                AddStatus(sMsg)
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(500)
                If iStatus <> 0 Then '0 is success
                    Exit For
                Else
                    If Not m_bPinging Then
                        GoTo ExitPoint
                    End If
                End If
            Next
            System.Threading.Thread.Sleep(500)
        End If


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
            ' The message box is suppressed in unattended mode; the error is still logged.
            If Not gUnattendedMode Then
                .MsgBox_Renamed()
            End If
            .LogError()
            .Clear()
        End With
        Resume ExitPoint
    End Sub

    Private Sub cmdTestPanel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTestPanel.Click
        On Error GoTo ErrorHandler
        Dim oNetwork As Object
        Dim bUseWait, vReturn As Boolean

        ' Any existing connection object is disconnected and released before a new one takes the
        ' global slot.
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
        ' The response text and the retry count are reset before each panel ping.
        m_sPingResponse = GetMultiString(109)
        m_iRetryCount = 0
        oNetwork.Ping(CShort(4), Me)
ExitPoint:
        On Error Resume Next
        ' This releases only the local reference; gCommControl still holds the network object.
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

    Private Sub Form_Initialize_Renamed()
        ' This registers the form instance when it is initialized.
        AddGUIDObject(Me)
    End Sub

End Class
