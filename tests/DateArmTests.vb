Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' The panel's date and time (read and set in the date/time dialog), and arming.
''' </summary>
Public Class DateArmTests

	<Fact>
	Public Sub DateDialogReadsThePanelClockAndSetsItFromThePC()
		Dim sDir As String = NewWorkDir()
		Dim iListen As Integer = FreeUdpPort()
		Dim panel As PanelProcess = Nothing
		Dim sPanelDate As String = ""
		' The state file sets the panel's clock to 2030, so the date the dialog shows can be told
		' apart from the PC's clock.
		File.WriteAllText(Path.Combine(sDir, "panel.state"), "clock=2030-05-06 07:08:00" & vbLf)
		Dim sOut As String = RunHost("--timeout 40 --mode 1 --attended --port " & iListen & " startup unattended:",
				Function()
					' The panel is started inside the first tick, once the host is already
					' listening on iListen, and is not waited for because it calls home to the
					' running host.
					If panel Is Nothing Then panel = New PanelProcess("--callhome 127.0.0.1:" & iListen & " --type 59 --state " & Path.Combine(sDir, "panel.state"), False)
					Dim frm As Form = Application.OpenForms("frmDateTime")
					If frm Is Nothing OrElse Not frm.Visible Then Return False
					' The tick walks through the dialog in steps: read the panel's date, asking
					' the panel for it while the label is empty; then OK, which sets the panel
					' from the PC; then Cancel once SET_TIME has been printed.
					If sPanelDate = "" Then
						sPanelDate = frm.Controls.Find("lblCurrentDate", True)(0).Text
						If sPanelDate = "" And frm.Controls.Find("cmdGetCurrentDateTimeFromPanel", True)(0).Enabled Then ClickOn("frmDateTime", "cmdGetCurrentDateTimeFromPanel")
						If sPanelDate <> "" Then ClickOn("frmDateTime", "cmdOK")
					ElseIf HostOutput.ToString().Contains("SET_TIME") Then
						ClickOn("frmDateTime", "cmdCancel")
					End If
					' This always returns False, so the host closes when its session ends or at
					' its timeout.
					Return False
				End Function)
		panel.Dispose()
		Assert.Contains("2030", sPanelDate)
		Assert.Contains("MakeCallback SET_TIME", sOut)
		Assert.Contains("EventDisconnected", sOut)
		Dim dClock As Date = CDate(PanelState(Path.Combine(sDir, "panel.state"))("clock"))
		' A clock within two minutes of now, rather than 2030, shows that SET_TIME carried the
		' PC's time.
		Assert.True(Math.Abs((dClock - Now).TotalMinutes) < 2)
	End Sub

	<Fact>
	Public Sub UnattendedArmSetsThePanelStayThenOff()
		Dim sDir As String = NewWorkDir()
		Dim iPort As Integer = FreeUdpPort()
		Dim sState As String = Path.Combine(sDir, "panel.state")
		Using panel As New PanelProcess("--udp " & iPort & " --state " & sState)
			Assert.Contains("MakeCallback OCCUPIED_PROTECTION_ARM", RunHost("--timeout 30 --port " & iPort & " unattended:stay"))
			Assert.True(panel.WaitFor("GOODBYE", 5))
			Assert.Equal("2", PanelState(sState)("arm"))
			Assert.Contains("MakeCallback CUSTOM_PROTECTION_ARM", RunHost("--timeout 30 --port " & iPort & " unattended:off"))
			Assert.True(panel.WaitFor("ARM 0", 5))
		End Using
	End Sub

End Class
