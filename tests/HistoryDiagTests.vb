Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' The event history (shown, or logged unattended) and the diagnostics screen.
''' </summary>
Public Class HistoryDiagTests

	''' <summary>
	''' The events are a code and a time stamp; by the assertion below, code 3 is shown as Disarmed,
	''' 1 as Armed away and 4 as Clock set, and the 11:00 arm is the last arm.
	''' </summary>
	Private Const EVENTS As String = "arm=1" & vbLf & "event=3,2026-01-02 10:00" & vbLf & "event=1,2026-01-03 11:00" & vbLf & "event=4,2026-01-03 12:30" & vbLf

	<Fact>
	Public Sub HistoryShowsAllEventsAndLogsThoseSinceTheLastArm()
		Dim sDir As String = NewWorkDir()
		Dim iListen As Integer = FreeUdpPort()
		Dim iPort As Integer = FreeUdpPort()
		Dim panel As PanelProcess = Nothing
		Dim aShown() As String = Nothing
		File.WriteAllText(Path.Combine(sDir, "panel.state"), EVENTS)
		' The "history" call on an attended host opens frmHistory.
		RunHost("--timeout 40 --mode 1 --attended --port " & iListen & " startup history",
				Function()
					If panel Is Nothing Then panel = New PanelProcess("--callhome 127.0.0.1:" & iListen & " --type 59 --state " & Path.Combine(sDir, "panel.state"), False)
					Dim frm As Form = Application.OpenForms("frmHistory")
					If frm Is Nothing OrElse Not frm.Visible Then Return False
					' The list is read on every tick until it has items; returning True then
					' closes the host.
					aShown = CType(frm.Controls.Find("lstEvents", True)(0), ListBox).Items.Cast(Of String).ToArray()
					If aShown.Length > 0 Then ClickOn("frmHistory", "cmdOK")
					Return aShown.Length > 0
				End Function)
		' The session is still live when the host closes, so it is ended here before the panel
		' process is killed.
		Shutdown()
		panel.Dispose()
		Assert.Equal({"2026-01-02 10:00  Disarmed", "2026-01-03 11:00  Armed away", "2026-01-03 12:30  Clock set"}, aShown)

		' panel.log in BinDir keeps growing across runs, so only what is appended after lLogStart
		' (0 when there is no log yet) is checked.
		Dim sLog As String = Path.Combine(BinDir, "panel.log")
		Dim lLogStart As Long = If(File.Exists(sLog), New FileInfo(sLog).Length, 0L)
		' The second run reuses the same state file, and so the same events, over a direct UDP
		' session.
		Using panel2 As New PanelProcess("--udp " & iPort & " --state " & Path.Combine(sDir, "panel.state"))
			Assert.Contains("EventDisconnected", RunHost("--timeout 30 --port " & iPort & " unattended:histarm"))
		End Using
		Dim sLogged As String = File.ReadAllText(sLog).Substring(lLogStart)
		Assert.Contains("2026-01-03 11:00  Armed away", sLogged)
		Assert.Contains("2026-01-03 12:30  Clock set", sLogged)
		' The 10:00 disarm comes before the last arm, so it must not be logged.
		Assert.DoesNotContain("Disarmed", sLogged)
	End Sub

	<Fact>
	Public Sub DiagnosticsShowThePanelStatus()
		Dim sDir As String = NewWorkDir()
		Dim iListen As Integer = FreeUdpPort()
		Dim panel As PanelProcess = Nothing
		Dim aShown() As String = Nothing
		' arm=2 is expected to show as "Stay" in the first status row.
		File.WriteAllText(Path.Combine(sDir, "panel.state"), "arm=2" & vbLf)
		RunHost("--timeout 40 --mode 1 --attended --port " & iListen & " startup diag",
				Function()
					If panel Is Nothing Then panel = New PanelProcess("--callhome 127.0.0.1:" & iListen & " --type 59 --state " & Path.Combine(sDir, "panel.state"), False)
					Dim frm As Form = Application.OpenForms("frmDiag")
					If frm Is Nothing OrElse Not frm.Visible Then Return False
					' Each row is its text and its first two subitems, joined by spaces.
					aShown = (From item As ListViewItem In CType(frm.Controls.Find("lvwStatus", True)(0), ListView).Items
							  Select item.Text & " " & item.SubItems(1).Text & " " & item.SubItems(2).Text).ToArray()
					If aShown.Length > 0 Then ClickOn("frmDiag", "cmdOK")
					Return aShown.Length > 0
				End Function)
		Shutdown()
		panel.Dispose()
		' The status list is expected to have 13 rows, with "Stay" first and "Normal" in the last.
		Assert.Equal(13, aShown.Length)
		Assert.Contains("Stay", aShown(0))
		Assert.Contains("Normal", aShown(12))
	End Sub

End Class
