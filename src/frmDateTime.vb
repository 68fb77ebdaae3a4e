' Shows a dialog that compares the PC clock with a panel's date and time, and can send the PC time
' to the panel. The OK button writes the current time through WritePanelDate. The other button
' asks for the panel's time through SMReqPanelDateTime. Replies arrive later through
' ResponseReceived, which routes them by message name to ReadPanelDateTime or to an
' acknowledgement check. Both buttons stay disabled while a request is outstanding, and a timer
' keeps the PC time display current.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class frmDateTime
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Module name written into every error log entry made by this form's handlers.
	''' </summary>
	Const mcMODULE_NAME As String = "frmDateTime"
	
	''' <summary>
	''' Holds the Now value taken when OK was clicked, so the same moment is passed to the SET_TIME
	''' callback once the panel acknowledges the change.
	''' </summary>
	Dim mDate As Object
	
	
	
	Public szGUID As String

	''' <summary>
	''' Registers the form in FormsCollection and decides whether it becomes the shared default
	''' instance. A new form takes that role only while DefInstance is building it, or when this
	''' form's type declares the program entry point and no default exists yet.
	''' </summary>
	Public Sub New()
		MyBase.New()
		FormsCollection.FormsList.Add(Me)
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
		InitializeComponent()
		Form_Initialize_Renamed()
	End Sub

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As frmDateTime
	Private Shared m_InitializingDefInstance As Boolean
	''' <summary>
	''' Creates the default form on first use, or again after the previous one was disposed. The
	''' flag is set around the constructor call so that New stores the instance itself.
	''' </summary>
	Public Shared Property DefInstance() As frmDateTime
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmDateTime()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmDateTime)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 

    ''' <summary>
    ''' Errors are ignored here, so a failed CreateObject or BuildTimeString only leaves the text
    ''' unchanged until the next tick.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        Dim d As Object
        d = VB.Interaction.CreateObject("DateConversions.CDate", "")
        'UPGRADE_WARNING: Format has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'

        If CShort(VB6.Format(TimeOfDay, "s")) = 0 Then
            Calendar1.Value = Today
        End If

        'if Not CDate is Nothing then is a class module otherwise must use early binding in project properties
        txtCurrentSystemTime.Text = d.BuildTimeString(Hour(Now), Minute(Now), 0)

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        'Hide current dialog from view
        ' Hiding a modal dialog ends ShowDialog, and Display then closes the form.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Message owners are keyed by the form's Name, so this drops replies no longer wanted. Under
    ''' Resume Next, a failure there still lets RemoveGUIDObject run.
    ''' </summary>
    Private Sub frmDateTime_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        On Error GoTo PROC_ERR

        If FQueue Is Nothing = False Then FQueue.AbortQueuedMsgOwnedBy(Me.Name)

        'Remove the object from the array for ID objects
        RemoveGUIDObject(szGUID)

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        With gErrObj
            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Form_Unload()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume Next
        Resume
    End Sub


    Private Sub Form_Initialize_Renamed()
        ' Paired with RemoveGUIDObject(szGUID) in the Closed handler.
        Call AddGUIDObject(Me)
    End Sub
 

    Private Sub frmDateTime_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'Center the form

        On Error Resume Next
        Dim cFontTool As New RPSFont.clsFont

        cFontTool.SetFont(Me.Controls)

        Call VBLM_SetProperties()


        ' Centres the form by halving the difference between the screen and form sizes. For
        ' example, a 1920-pixel screen and a 400-pixel form give x = 760. Only X and Y are
        ' specified, so the zero width and height are ignored.
        Call SetBounds(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(Screen.PrimaryScreen.Bounds.Width) - VB6.PixelsToTwipsX(Me.Width)) / 2), VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(Screen.PrimaryScreen.Bounds.Height) - VB6.PixelsToTwipsY(Me.Height)) / 2), 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
    End Sub
    Public Sub Display()
        On Error GoTo PROC_ERR

        ' OK is usable only when gEnableRP allows writing to the panel; the system date/time frame
        ' is view-only.
        cmdOK.Enabled = gEnableRP
        fraSystemDateTime.Enabled = False

        Calendar1.Value = Today
        lblCurrentDate.Text = ""
        lblCurrentTime.Text = ""

        ' In unattended mode no dialog is shown, and the write starts at once by calling the OK
        ' handler directly. The form is then left open so ResponseReceived can still handle the
        ' acknowledgement.
        If Not gUnattendedMode Then
            ShowDialog()
        Else
            cmdOK_Click(cmdOK, New System.EventArgs())
        End If
PROC_EXIT:
        On Error Resume Next
        If Not gUnattendedMode Then Me.Close()

        Exit Sub

PROC_ERR:
        With gErrObj
            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Display()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume PROC_EXIT
        Resume
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        On Error GoTo PROC_ERR
        Dim Response As Integer
        ' Both buttons are disabled so a second request cannot start before this one is handled.
        cmdOK.Enabled = False
        cmdGetCurrentDateTimeFromPanel.Enabled = False

        Dim d As Date = #1/1/2004#
        Calendar1.Value = Today

        ' Captured before the write so the callback after acknowledgement reports this moment.
        mDate = Now

        Call WritePanelDate(Me, False)

        ' In unattended mode the buttons stay disabled until ResponseReceived sees the
        ' acknowledgement.
        If Not gUnattendedMode Then
            cmdOK.Enabled = True
            cmdGetCurrentDateTimeFromPanel.Enabled = True
        End If

PROC_EXIT:
        On Error Resume Next
        If Response <> 0 Then
            Call Disconnect(0,48, 5)
        End If

        Exit Sub

PROC_ERR:
        lErrNumber = Err.Number
        With gErrObj
            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "cmdOK_Click()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume PROC_EXIT
        Resume
    End Sub


    Private Sub cmdGetCurrentDateTimeFromPanel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGetCurrentDateTimeFromPanel.Click
        On Error GoTo PROC_ERR
        Dim Response As Integer
        Dim bResponseProcessed As Boolean

        cmdOK.Enabled = False
        cmdGetCurrentDateTimeFromPanel.Enabled = False

        ' A nonzero result means the request failed. The raise sends control to the log, and
        ' PROC_EXIT then disconnects because Response is still nonzero. On success the buttons are
        ' re-enabled by ReadPanelDateTime when the reply arrives.
        Response = SMReqPanelDateTime(Me, 5, bResponseProcessed)
        If Response Then Err.Raise(vbObjectError + 5001)

PROC_EXIT:
        On Error Resume Next

        If Response Then
            Call Disconnect(0,48, 5)
        End If

        Exit Sub

PROC_ERR:
        lErrNumber = Err.Number
        With gErrObj
            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "cmdGetCurrentDateTimeFromPanel_Click()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume PROC_EXIT
        Resume
    End Sub

    Private Sub ReadPanelDateTime(ByRef Response As Object)
        'UPGRADE_ISSUE: Dispatch object DateConversions.CDate was not resolved. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="76A5D7F5-308B-49A2-8145-C4B6DC58EBE5"'
        On Error GoTo PROC_ERR
        ' Only byMinutes is declared Byte; the other names in this line are Object, and the CByte
        ' calls fix their values.
        Dim byDay, byMonth, byHour, byMinutes As Byte
        Dim dyYear As Integer
        Dim d As Object
        ' The reply carries the day, month, two year bytes (joined by MakeLong), hour and minutes
        ' at positions 22 to 27.
        byDay = CByte(Response(22))
        byMonth = CByte(Response(23))
        dyYear = MakeLong(CByte(Response(24)), CByte(Response(25)))
        byHour = CByte(Response(26))
        byMinutes = CByte(Response(27))
        d = VB.Interaction.CreateObject("DateConversions.CDate", "")
        'this is a class module - don't need early binding

        lblCurrentDate.Text = d.BuildDate(byDay, byMonth, dyYear)
        lblCurrentTime.Text = d.BuildTimeString(byHour, byMinutes, 0)
        Calendar1.Value = Today

        cmdGetCurrentDateTimeFromPanel.Enabled = True
        cmdOK.Enabled = True

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        With gErrObj
            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ReadPanelDateTime()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
        End With
        ' Raised on to ResponseReceived, which disconnects and hides the dialog.
        Err.Raise(Err.Number)
        Resume PROC_EXIT
        Resume
    End Sub
    Public Sub ResponseReceived(ByRef msg As clsMessage)
        On Error GoTo PROC_ERR
        Dim Response As Object
        Dim bError As Boolean

        ' Messages are tagged with the owning form's Name, so replies for other forms are ignored.
        If msg.OwnerName <> Me.Name Then Exit Sub

        Call DebugPrint("Callback to " & Me.Name)

        Response = msg.Data
        If IsNothing(Response) Then Err.Raise(vbObjectError + 5001)

        Select Case msg.Name
            Case "Request Panel Date"

                Call ReadPanelDateTime(Response)
            Case "Change Panel Date"

                ' A change is confirmed only when position 14 of the reply equals cmdAck; anything
                ' else is treated as a failure.
                If Response(14) <> ECommands.cmdAck Then
                    Err.Raise(vbObjectError + 5001)
                Else
                    Call MakeCallback("SET_TIME", mDate, Nothing)
                    cmdOK.Enabled = True
                    cmdGetCurrentDateTimeFromPanel.Enabled = True
                End If
        End Select

PROC_EXIT:
        On Error Resume Next
        ' bError is set only in the error handler, so the disconnect and hide happen only when
        ' handling failed. Other message names fall through without any action.
        If bError Then
            Call Disconnect(0,48, 5)
            Me.Hide()
        End If
        Exit Sub

PROC_ERR:
        lErrNumber = Err.Number
        bError = True
        With gErrObj
            .Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ResponseReceived()", "", 0, "", "", gWarningLevel, "")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume PROC_EXIT
        Resume
    End Sub
    Private Sub VBLM_SetProperties()
        ' Resume Next lets one missing string skip just its own control. GoTo 0 at the end
        ' restores normal error raising.
        On Error Resume Next
        With Me
            'Set Form Caption
            .Text = GetMultiString(164)
            fraSystemDateTime.Text = GetMultiString(165)
            Label4.Text = GetMultiString(166)
            Label2.Text = GetMultiString(165)
            cmdCancel.Text = GetMultiString(108)
            cmdOK.Text = GetMultiString(167)
            fraCurrent.Text = GetMultiString(168)
            cmdGetCurrentDateTimeFromPanel.Text = GetMultiString(169)
            Label1.Text = GetMultiString(170)
            Label3.Text = GetMultiString(1497) 'Time
      
        End With
        On Error GoTo 0
    End Sub

End Class
