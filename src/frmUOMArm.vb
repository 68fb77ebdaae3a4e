' A form that passes itself to AddGUIDObject when built and calls RemoveGUIDObject when closed,
' and handles the reply to an arm request. ResponseReceived ignores messages owned by other forms.
' It treats a missing payload or a refusal code as an error, and otherwise makes a callback chosen
' by bArmState. The form closes in every case that reaches it, and Disconnect is called only after
' an error.
Option Strict Off
Option Explicit On
Friend Class frmUOMArm
	Inherits System.Windows.Forms.Form
	Public szGUID As String
	''' <summary>
	''' 1, 2 and 3 pick the callback; any other value makes none, but the form still closes.
	''' </summary>
	Public bArmState As Short
	
	Private Sub Form_Initialize_Renamed()
        On Error GoTo ErrLbl
        AddGUIDObject(Me)
        On Error GoTo 0
        Exit Sub
ErrLbl:
        With gErrObj
            .Add(Err.Number, "", "", , , , -1, "frmDiag", "Initialize")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Exit Sub
    End Sub

    Private Sub frmUOMArm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrLbl
        On Error GoTo 0
        Exit Sub
ErrLbl:
        With gErrObj
            .Add(Err.Number, "", "", , , , -1, "frmDiag", "Form_Load()")
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Exit Sub
    End Sub

    Private Sub frmUOMArm_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        RemoveGUIDObject(szGUID)
    End Sub
	Public Sub ResponseReceived(ByRef msg As clsMessage)
		' Reply codes (byte 14) from cmdNAK up are refusals.
		Const cmdMaxResponses As Short = &H100
		Dim bCleanDisconnect As Boolean
		On Error GoTo ResponseReceivedErr
		If msg.OwnerName <> Me.Name Then
			Exit Sub
		End If
		Call DebugPrint("Callback to " & Me.Name)
		
		Dim ResponseData As Object
		ResponseData = msg.Data
		
		If IsNothing(ResponseData) Then
			Err.Raise(vbObjectError + 5001)
		End If
		' Byte 14 from cmdNAK up to &HFF counts as a refusal; a code of &H100 or more is accepted
		' like any code below cmdNAK.
		If (ResponseData(14) >= modFunctions.ECommands.cmdNAK) And (ResponseData(14) < cmdMaxResponses) Then
			Err.Raise(vbObjectError + 5001)
		Else
			Select Case bArmState
				Case 1
					Call MakeCallback("UNOCCUPIED_PROTECTION_ARM")
				Case 2
					Call MakeCallback("OCCUPIED_PROTECTION_ARM")
				Case 3
					Call MakeCallback("CUSTOM_PROTECTION_ARM")
			End Select
		End If
		
ResponseReceivedResume: 
		On Error GoTo 0
		
		Me.Close()
		If bCleanDisconnect = True Then
			Call Disconnect(4, 48, 5)
		End If
		Exit Sub
		
ResponseReceivedErr: 
		lErrNumber = Err.Number
		' Set only here, so Disconnect runs only after an error.
		bCleanDisconnect = True
		With gErrObj
			.Add(Err.Number, "", "", , , , -1, "frmDiag", "ResponseReceived()")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		' Clears the error and rejoins the normal path, so the form closes after a failed reply
		' too.
		Resume ResponseReceivedResume
		
	End Sub
	
	Public Sub New()
		MyBase.New()
		InitializeComponent()
		' Runs after InitializeComponent, so the form is fully built when it is passed to
		' AddGUIDObject.
		Form_Initialize_Renamed()
	End Sub
	
End Class
