Option Strict Off
Option Explicit On
''' <summary>
''' Asks the panel for its event log (all events, or those since the last arm) and lists one
''' line per event. Unattended, the form is not shown and each line also goes to the session log.
''' </summary>
Friend Class frmHistory
	Inherits System.Windows.Forms.Form

	Const mcMODULE_NAME As String = "frmHistory"

	Public szGUID As String

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		' Runs after InitializeComponent, so the window is registered only once it is built.
		Form_Initialize_Renamed()
	End Sub

	''' <summary>
	''' This is paired with RemoveGUIDObject in Closed, which uses szGUID.
	''' </summary>
	Private Sub Form_Initialize_Renamed()
		Call AddGUIDObject(Me)
	End Sub

	Public Sub Display()
		On Error GoTo PROC_ERR

		lstEvents.Items.Clear()
		' optCurrent asks only for the events since the last arm.
		If SMReqHistory(optCurrent.Checked, Me, 10, False) <> 0 Then Err.Raise(vbObjectError + 5001)

		' Attended, the reply arrives while the dialog runs; unattended, it arrives later and
		' the form stays open (not shown) to receive it.
		If Not gUnattendedMode Then ShowDialog()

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

	Public Sub ResponseReceived(ByRef msg As clsMessage)
		On Error GoTo PROC_ERR
		Dim Response As Object
		Dim bError As Boolean
		Dim i, iCount, p As Integer
		Dim sLine As String

		If msg.OwnerName <> Me.Name Then Exit Sub

		Call DebugPrint("Callback to " & Me.Name)

		Response = msg.Data
		If IsNothing(Response) Then Err.Raise(vbObjectError + 5001)

		Select Case msg.Name
			Case "Request History"
				' "TIMEOUT" (7 bytes) is shorter than a frame, so it fails the length test.
				If UBound(Response) < 22 OrElse Response(14) <> ECommands.cmdAck Then Err.Raise(vbObjectError + 5001)

				' b22 = count, then 8-byte records: code, year-2000, month, day, hour, minute, 0, 0.
				iCount = Response(22)
				For i = 0 To iCount - 1
					p = 23 + 8 * i
					sLine = String.Format("{0:0000}-{1:00}-{2:00} {3:00}:{4:00}  {5}", 2000 + Response(p + 1), Response(p + 2), Response(p + 3), Response(p + 4), Response(p + 5), EventName(Response(p)))
					lstEvents.Items.Add(sLine)
					If gUnattendedMode Then AddLogEntry(sLine)
				Next i
		End Select

PROC_EXIT:
		On Error Resume Next
		If bError Then
			Call Disconnect(0, 48, 5)
			Me.Hide()
		End If
		Exit Sub

PROC_ERR:
		lErrNumber = Err.Number
		bError = True
		With gErrObj
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ResponseReceived()", "", 0, "", "", gWarningLevel, "")
			.AddlText = "Msg Name = " & msg.Name
			.LogError()
			.Clear()
		End With
		Resume PROC_EXIT
		Resume
	End Sub

	' The string table has no ids for the event names.
	Private Function EventName(ByVal bCode As Byte) As String
		Select Case bCode
			Case 1 : EventName = "Armed away"
			Case 2 : EventName = "Armed stay"
			Case 3 : EventName = "Disarmed"
			Case 4 : EventName = "Clock set"
			Case Else : EventName = "Event " & bCode
		End Select
	End Function

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' Hiding a modal dialog ends ShowDialog, and Display then closes the form.
		Me.Hide()
	End Sub

	Private Sub frmHistory_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		On Error GoTo PROC_ERR

		If FQueue Is Nothing = False Then FQueue.AbortQueuedMsgOwnedBy(Me.Name)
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
		' Resume Next lets GUID removal still run when aborting the queue fails.
		Resume Next
		Resume
	End Sub

End Class
