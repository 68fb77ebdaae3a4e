Option Strict Off
Option Explicit On

Imports MSCommLib.MSCommConstants
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Friend Class frmCommInterface
    Inherits System.Windows.Forms.Form
    Private m_IsInitializing As Boolean = True

    Public Property IsInitializing() As Boolean
        Get
            Return m_IsInitializing
        End Get
        Set(ByVal value As Boolean)
            m_IsInitializing = value
        End Set
    End Property
    Private Const mcMODULE_NAME As String = "frmCommInterface"

    'Status to close form on
    Private m_iStatus As Short
    ''' <summary>
    ''' The values are not in rate order, so never compare or sort them as speeds.
    ''' </summary>
    Private Enum eBaudRate
        br1200 = 0
        br2400 = 1
        br300 = 2
        br4800 = 3
        br9600 = 4
        br14400 = 5
    End Enum

    Private m_iModemBaud As eBaudRate
    Private m_iDirectBaud As eBaudRate

    Private m_sPingResponse As String
    Private m_bPinging As Boolean
    Private m_iRetryCount As Short

    ''' <summary>
    ''' ctCallerID = 6 is declared out of numeric order, so do not rely on declaration order.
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

    Private Enum eButtonType
        btDataAnswer = 0
        btNetAnswer = 1
        btDataConnect = 2
        btNetConnect = 3
        btDirect = 4
        btEnhancedDirect = 5
        btModemDialConnect = 6
    End Enum

    'The current display/variable configuration
    Private m_CurrControl As eControlType
    Public szGUID As String

    ' flag used when opening the frmCommInterface to not 
    ' prompt for resetting communication parameters
    Private m_bIsCancel As Boolean

    Const STR_PHONE_CHARS As String = "1234567890#*,;ATA"
    Const STR_CODE_CHARS As String = "1234567890ABCDEF"
    Const STR_PORT_CHARS As String = "1234567890"


    Private Sub Form_Initialize_Renamed()
        AddGUIDObject(Me)
    End Sub

    Private Sub frmCommInterface_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Initialize a font class.
        Dim FontHolder As New RPSFont.clsFont
        ' Set the font for all controls.
        FontHolder.SetFont(Controls)

        VBLM_SetProperties()

        'Center the form on the screen
        Me.SetBounds(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - VB6.PixelsToTwipsX(Me.Width)) / 2), VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - VB6.PixelsToTwipsY(Me.Height)) / 2), 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)

        Me.Icon = New System.Drawing.Icon(App_Icon)
    End Sub


    Private Sub txtComPort_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComPort.TextChanged
        If Not ValidateField(txtComPort.Text, STR_PORT_CHARS) Then
            Beep()
            ' Removes only the last character, on the assumption that it was just typed. Setting
            ' Text raises TextChanged again, so the trimming repeats until the text is valid. An
            ' empty field passes the check, so Len - 1 is never applied to an empty string.
            txtComPort.Text = VB.Mid(txtComPort.Text, 1, Len(txtComPort.Text) - 1)
        ElseIf IsNumeric(txtComPort.Text) Then
            ' Ports above 16 are refused. For example, typing "7" after "1" gives 17, which is
            ' trimmed back to "1".
            If CDbl(txtComPort.Text) > 16 Then
                Beep()
                txtComPort.Text = VB.Mid(txtComPort.Text, 1, Len(txtComPort.Text) - 1)
            End If
        End If
        'Force cursor to end; bug fix
        txtComPort.SelectionStart = Len(txtComPort.Text)
        CanIConnect()

    End Sub

    Private Sub txtInitString_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInitString.TextChanged
        ' Skips the event while InitializeComponent runs, because the designer's property sets
        ' raise TextChanged before the form is ready.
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

        ' Pushes the code to the global and the message queue on every edit, so both always hold
        ' the text as currently typed.
        gPassCode = txtPassCode.Text
        MsgQ.frmMsgQueue.Passcode = gPassCode

        CanIConnect()
    End Sub
    'Maps pass code box
    Private Sub txtPassCode_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassCode.Enter
        ' Selects the whole code on entry, so typing replaces it instead of appending.
        txtPassCode.SelectionStart = 0
        txtPassCode.SelectionLength = Len(txtPassCode.Text)
    End Sub
    'Maps pass code box
    Private Sub txtPassCode_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtPassCode.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        txtPassCode.PasswordChar = "*"
        ' Swallows NUL key presses.
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub txtPassCode_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassCode.Leave
        txtPassCode.PasswordChar = "*"
    End Sub

    Private Function ValidateField(ByRef strValidateField As String, ByRef strAllowedChars As String) As Boolean
        'Goes through each character in the allowed characters, validating each character

        ' This is a slow procedure, may want to speed up by pre-calculating the valid character string.

        Dim i As Short
        Dim strLen As Short
        ' Starts as True, so an empty string is always valid.
        ValidateField = True
        strLen = Len(strValidateField)
        For i = 1 To strLen
            'not valid character
            If InStr(1, strAllowedChars, Mid(strValidateField, i, 1), CompareMethod.Text) = 0 Then
                ValidateField = False
                Exit Function
            End If
        Next i
    End Function


    Private Sub UOMCOMTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UOMCOMTimer.Tick
        Reinitilize()
    End Sub
    Private Shared m_vb6FormDefInstance As frmCommInterface
    Public Shared Property DefInstance() As frmCommInterface
        Get
            ' Recreates the form once it is disposed. The flag tells the constructor to register
            ' the new form as the default instance.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmCommInterface
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmCommInterface)
            m_vb6FormDefInstance = Value
        End Set
    End Property
    Private Shared m_InitializingDefInstance As Boolean
End Class
