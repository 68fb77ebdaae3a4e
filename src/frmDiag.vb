Option Strict Off
Option Explicit On
''' <summary>
''' Shows the panel's status (page "Panel": arm state and troubles; page "Zones": one line per
''' zone), asked for on Display and again on every diagnostics-refresh tick of the queue.
''' </summary>
Friend Class frmDiag
	Inherits System.Windows.Forms.Form

	Const mcMODULE_NAME As String = "frmDiag"
	' The status reply has 8 zone-state bytes ([6..13]).
	Const mcZONES As Short = 8

	Public szGUID As String
	Private mPages As clsDiagPages

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		' Runs after InitializeComponent, so the window is registered only once it is built.
		Form_Initialize_Renamed()
	End Sub

	' Paired with RemoveGUIDObject in Closed, which uses szGUID.
	Private Sub Form_Initialize_Renamed()
		Call AddGUIDObject(Me)
	End Sub

	Public Sub Display()
		On Error GoTo PROC_ERR
		Dim i As Short
		mPages = New clsDiagPages
		' The offset is the reply index (from b22) of the page's first parameter.
		AddPage("Panel", 0, New String() {"Armed", "AC power", "Battery", "Phone line", "Tamper"})
		Dim sZones(mcZONES - 1) As String
		For i = 1 To mcZONES
			sZones(i - 1) = "Zone " & i
		Next i
		AddPage("Zones", 6, sZones)

		If SMReqStatus(Me, 5, False) <> 0 Then Err.Raise(ERR_GETDIAGCURRENT)
		ShowDialog()

PROC_EXIT:
		On Error Resume Next
		Me.Close()
		Exit Sub

PROC_ERR:
		With gErrObj
			.Add(ERR_DISPLAYDIAG.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Display()", "", 0, "", "", gWarningLevel, "")
			.AddlText = "Error " & Err.Number & ": " & Err.Description
			.LogError()
			.Clear()
		End With
		Resume PROC_EXIT
		Resume
	End Sub

	' Adds a page with one parameter per name, each with one empty cell.
	Private Sub AddPage(ByVal sName As String, ByVal iOffset As Short, ByVal sParams() As String)
		Dim pg As New clsDiagPage
		Dim prm As clsDiagParam
		Dim s As String
		pg.Key = sName : pg.Name = sName : pg.ParmOffset = iOffset
		For Each s In sParams
			prm = New clsDiagParam With {.Key = s, .Name = s}
			prm.DiagCells.Add(New clsDiagCell)
			pg.DiagParams.Add(prm)
		Next s
		mPages.Add(pg)
	End Sub

	' Called by the message queue every few seconds while its diagnostics refresh is on.
	Public Sub RefreshStatus()
		On Error GoTo PROC_ERR
		If Not Me.Visible Then Exit Sub
		If SMReqStatus(Me, 5, False) <> 0 Then Err.Raise(ERR_GETDIAGCURRENT)
		Exit Sub

PROC_ERR:
		With gErrObj
			.Add(ERR_REFRESHDIAG.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "RefreshStatus()", "", 0, "", "", gWarningLevel, "")
			.AddlText = "Error " & Err.Number & ": " & Err.Description
			.LogError()
			.Clear()
		End With
	End Sub

	Public Sub ResponseReceived(ByRef msg As clsMessage)
		On Error GoTo PROC_ERR
		Dim Response As Object
		Dim bError As Boolean
		Dim pg As clsDiagPage, prm As clsDiagParam, cell As clsDiagCell
		Dim i As Integer

		If msg.OwnerName <> Me.Name Then Exit Sub
		Call DebugPrint("Callback to " & Me.Name)
		Response = msg.Data
		If IsNothing(Response) Then Err.Raise(ERR_UPDATEDIAG)

		Select Case msg.Name
			Case "Request Status"
				' "TIMEOUT" (7 bytes) is shorter than the 16-byte status, so it fails the length test.
				If UBound(Response) < 37 OrElse Response(14) <> ECommands.cmdAck Then Err.Raise(ERR_UPDATEDIAG)

				lvwStatus.Items.Clear()
				For Each pg In mPages
					i = 22 + pg.ParmOffset
					For Each prm In pg.DiagParams
						For Each cell In prm.DiagCells
							cell.Value = Response(i)
							cell.DisplayValue = StatusText(prm.Key, Response(i))
							lvwStatus.Items.Add(New ListViewItem(New String() {pg.Name, prm.Name, cell.DisplayValue}))
						Next cell
						i = i + 1
					Next prm
				Next pg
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
			.Add(ERR_UPDATEDIAG.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "ResponseReceived()", "", 0, "", "", gWarningLevel, "")
			.AddlText = "Msg Name = " & msg.Name & ", error " & Err.Number
			.LogError()
			.Clear()
		End With
		Resume PROC_EXIT
		Resume
	End Sub

	' The string table has no ids for these texts.
	Private Function StatusText(ByVal sParam As String, ByVal b As Byte) As String
		Select Case sParam
			Case "Armed"
				StatusText = Choose(b + 1, "Off", "Away", "Stay")
				If StatusText Is Nothing Then StatusText = CStr(b)
			Case "AC power", "Battery", "Phone line"
				StatusText = IIf(b = 1, "OK", "Trouble")
			Case "Tamper"
				StatusText = IIf(b = 0, "Normal", "Tamper")
			Case Else
				StatusText = IIf(b = 0, "Normal", "Faulted")
		End Select
	End Function

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' Hiding a modal dialog ends ShowDialog, and Display then closes the form.
		Me.Hide()
	End Sub

	Private Sub frmDiag_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		On Error GoTo PROC_ERR
		If FQueue Is Nothing = False Then FQueue.AbortQueuedMsgOwnedBy(Me.Name)
		RemoveGUIDObject(szGUID)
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
