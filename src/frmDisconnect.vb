Option Strict Off
Option Explicit On

''' <summary>
''' Shown while CommShutdown ends the session: says so, tells the panel goodbye and closes the
''' line through Disconnect, then closes itself.
''' </summary>
Friend Class frmDisconnect
	Inherits System.Windows.Forms.Form

	Private Const mcMODULE_NAME As String = "frmDisconnect"

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Public Sub Display()
		On Error GoTo PROC_ERR
		lblStatus.Text = GetMultiString(152)
		Show()
		Refresh()
		Disconnect(0, 48, 5)

PROC_EXIT:
		On Error Resume Next
		Close()
		Exit Sub

PROC_ERR:
		With gErrObj
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Display()", "", 0, "", "", gWarningLevel, "")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		Resume PROC_EXIT
	End Sub

End Class
