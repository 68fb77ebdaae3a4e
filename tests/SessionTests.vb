Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' A network session with no actions, and a passcode the panel refuses.
''' </summary>
Public Class SessionTests

	<Fact>
	Public Sub NetworkSessionRunsTheHandshakeAndSaysGoodbye()
		Dim sDir As String = NewWorkDir()
		Dim iPort As Integer = FreeUdpPort()
		Using panel As New PanelProcess("--udp " & iPort & " --state " & Path.Combine(sDir, "panel.state"))
			' "unattended:" with nothing after the colon asks for no actions, which the host
			' reports as UOM_NO_ACTIVITY.
			Dim sOut As String = RunHost("--timeout 30 --port " & iPort & " --pif " & Path.Combine(sDir, "panel.pif") & " unattended:")
			Assert.Contains("MakeCallback GET_REV 5.3.12", sOut)
			' The version is read before the connection is reported.
			Assert.True(sOut.IndexOf("GET_REV") < sOut.IndexOf("EventConnected"))
			Assert.Contains("MakeCallback UOM_NO_ACTIVITY", sOut)
			Assert.Contains("DSCommEvent EventDisconnected 48", sOut)
			Assert.True(panel.WaitFor("GOODBYE", 5))
			' goodbye=1 in the state file confirms that the panel received the goodbye, not just
			' that the host printed it.
			Assert.Equal("1", PanelState(Path.Combine(sDir, "panel.state"))("goodbye"))
		End Using
		' The version reply's revision went into the parameter file.
		Dim pif As New NET_RpsTLB.IPifDef
		Dim vRev As Object = Nothing
		pif.LoadPIF(Path.Combine(sDir, "panel.pif"))
		' The parameter file written during the session holds values from the version reply, read
		' back from a fresh IPifDef.
		pif.GetParam(0, 0, 4, vRev)
		Assert.Equal("0102", vRev)
		pif.GetParam(0, 0, 6, vRev)
		Assert.Equal("10000000", vRev)
	End Sub

	<Fact>
	Public Sub RefusedPasscodeEndsTheRunWithThePasscodeError()
		Dim sDir As String = NewWorkDir()
		Dim iPort As Integer = FreeUdpPort()
		Using panel As New PanelProcess("--udp " & iPort)
			Dim sOut As String = RunHost("--timeout 30 --passcode 654321 --port " & iPort & " --pif " & Path.Combine(sDir, "panel.pif") & " unattended:")
			Assert.DoesNotContain("EventConnected", sOut)
			Assert.Contains("EventDisconnected", sOut)
			Assert.DoesNotContain("RX Get Version Information", panel.Output)
		End Using
		' errors.log is written to the current directory, which NewWorkDir set to sDir.
		Assert.Contains(CStr(ERR_INVALID_PASSCODE), File.ReadAllText(Path.Combine(sDir, "errors.log")))
	End Sub

	' Disposing a second window leaves the shared default window in place.
	<Fact>
	Public Sub DisposingASecondCommFormKeepsTheDefault()
		' DefInstance is read before the second window exists, so the Assert.Same below shows that
		' disposing that window did not replace it.
		Dim frmDefault As frmCommInterface = frmCommInterface.DefInstance
		Dim frm As New frmCommInterface
		frm.Dispose()
		Assert.Same(frmDefault, frmCommInterface.DefInstance)
		frmDefault.Dispose()
	End Sub

End Class
