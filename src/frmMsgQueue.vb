Option Strict Off
Option Explicit On

Namespace Global.MsgQ

	''' <summary>
	''' The message queue, a form that is never shown. It sends one message at a time through
	''' gCommControl, hands the reply (through gCommControl.DataReceived) or "TIMEOUT" to the
	''' form that owns the message, then sends the next one, highest Priority first. It also
	''' holds the serial control and the socket the comm classes use, and the keep-alive and
	''' diagnostics-refresh timers of a live session.
	''' </summary>
	Friend Class frmMsgQueue
		Inherits System.Windows.Forms.Form

		Private Const mcMODULE_NAME As String = "frmMsgQueue"
		Private Const HEARTBEAT_SECONDS As Integer = 15
		Private Const DIAG_REFRESH_SECONDS As Integer = 5

		Public Shared Passcode As String
		Public Shared bIsNetwork As Boolean

		Public szGUID As String
		Public MSComm1 As AxMSCommLib.AxMSComm
		Public Socket As BoschPanel.Network
		Public RPSComm As Object
		Public IgnoreNewEvents As Boolean
		Public Disconnecting As Boolean

		Private WithEvents tmrSend As System.Windows.Forms.Timer
		Private WithEvents tmrTimeout As System.Windows.Forms.Timer
		Private WithEvents tmrHeartbeat As System.Windows.Forms.Timer
		Private WithEvents tmrDiagRefresh As System.Windows.Forms.Timer
		Private mQueue As New List(Of clsMessage)
		Private mCurrent As clsMessage
		Private mWaiting As Boolean

		Public Sub New()
			MyBase.New()
			Name = mcMODULE_NAME
			MSComm1 = New AxMSCommLib.AxMSComm
			Controls.Add(MSComm1)
			Socket = New BoschPanel.Network
			tmrSend = New System.Windows.Forms.Timer With {.Interval = 10}
			tmrTimeout = New System.Windows.Forms.Timer
			tmrHeartbeat = New System.Windows.Forms.Timer With {.Interval = HEARTBEAT_SECONDS * 1000}
			tmrDiagRefresh = New System.Windows.Forms.Timer With {.Interval = DIAG_REFRESH_SECONDS * 1000}
			AddGUIDObject(Me)
		End Sub

		Public Sub Add(ByVal msg As clsMessage)
			mQueue.Add(msg)
			tmrSend.Enabled = True
		End Sub

		Private Sub tmrSend_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrSend.Tick
			Dim msg As clsMessage
			tmrSend.Enabled = False
			If Not mCurrent Is Nothing Or mQueue.Count = 0 Or Disconnecting Then Exit Sub
			mCurrent = mQueue(0)
			For Each msg In mQueue
				If GetGUIDObject(msg.ClientGUID).Priority > GetGUIDObject(mCurrent.ClientGUID).Priority Then mCurrent = msg
			Next
			mQueue.Remove(mCurrent)
			If gCommControl.SendData(mCurrent) <> 0 Then ReceiveComplete()
		End Sub

		' The comm class calls this after each send: True waits for the reply of the current
		' message for its TimeOut seconds.
		Public Sub TimeoutEnabled(ByVal bEnable As Boolean)
			mWaiting = bEnable
			tmrTimeout.Enabled = False
			If bEnable And Not mCurrent Is Nothing Then
				tmrTimeout.Interval = Math.Max(1, CInt(GetGUIDObject(mCurrent.ClientGUID).TimeOut)) * 1000
				tmrTimeout.Enabled = True
			End If
		End Sub

		Public Sub DataArrival(ByRef Data() As Byte)
			Dim msg As clsMessage = mCurrent
			If msg Is Nothing Then Exit Sub
			msg.Data = Data
			TimeoutEnabled(False)
			' A reply the comm class refuses ends in its own error path; a retry it sends waits
			' for its own reply.
			If gCommControl.DataReceived(msg) <> 0 Then
				ReceiveComplete()
			ElseIf Not mWaiting Then
				Deliver(msg)
			End If
		End Sub

		Private Sub tmrTimeout_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrTimeout.Tick
			TimeoutEnabled(False)
			If mCurrent Is Nothing Then Exit Sub
			mCurrent.Data = System.Text.Encoding.ASCII.GetBytes("TIMEOUT")
			Deliver(mCurrent)
		End Sub

		Private Sub Deliver(ByVal msg As clsMessage)
			Dim objOwner As Object
			On Error GoTo PROC_ERR
			objOwner = GetGUIDObject(msg.OwnerGUID)
			If Not objOwner Is Nothing Then objOwner.ResponseReceived(msg)
PROC_EXIT:
			On Error Resume Next
			If msg Is mCurrent Then ReceiveComplete()
			Exit Sub
PROC_ERR:
			With gErrObj
				.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Deliver()", "", 0, "", "", gWarningLevel, "")
				.AddlText = "Msg Name = " & msg.Name
				.LogError()
				.Clear()
			End With
			Resume PROC_EXIT
		End Sub

		' The current message is done: the next one may go.
		Public Sub ReceiveComplete()
			If Not mCurrent Is Nothing Then RemoveGUIDObject(mCurrent.ClientGUID)
			mCurrent = Nothing
			TimeoutEnabled(False)
			tmrSend.Enabled = True
		End Sub

		' Drops the queued messages of one owner (of every owner when sOwnerName is Nothing). A
		' message already sent still takes its reply, which nobody receives once the owner is gone.
		Public Sub AbortQueuedMsgOwnedBy(ByVal sOwnerName As String)
			mQueue.RemoveAll(Function(msg) sOwnerName Is Nothing OrElse msg.OwnerName = sOwnerName)
		End Sub

		Public Sub HeartbeatEnabled(ByVal bEnable As Boolean)
			tmrHeartbeat.Enabled = bEnable
		End Sub

		Public Sub DiagRefreshEnabled(ByVal bEnable As Boolean)
			tmrDiagRefresh.Enabled = bEnable
		End Sub

		' Keeps an idle session alive.
		Private Sub tmrHeartbeat_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrHeartbeat.Tick
			If mCurrent Is Nothing And mQueue.Count = 0 And Not Disconnecting Then SMWaitCommand(Me, 5, False)
		End Sub

		Private Sub tmrDiagRefresh_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrDiagRefresh.Tick
			If Not FDiag Is Nothing Then FDiag.RefreshStatus()
		End Sub

		' Replies to the queue's own messages: the session ends once the goodbye has gone.
		Public Sub ResponseReceived(ByRef msg As clsMessage)
			If msg.Name = "Panel Goodbye" Then
				gCommControl.Connected = False
				Disconnect(0, 48, 5)
			End If
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				tmrSend.Dispose() : tmrTimeout.Dispose() : tmrHeartbeat.Dispose() : tmrDiagRefresh.Dispose()
				Socket.Close()
				RemoveGUIDObject(szGUID)
			End If
			MyBase.Dispose(disposing)
		End Sub

	End Class

End Namespace
