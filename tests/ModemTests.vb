Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports System.IO

''' <summary>
''' Waiting on the modem for a panel that calls in, over a pty pair made by socat.
''' </summary>
Public Class ModemTests

	' Runs the host in mode 2 against the panel stand-in on the far end of a pty pair.
	Private Function CallIn(ByVal sPanelArgs As String, ByVal sHostArgs As String, ByRef sPanelOut As String, Optional ByVal onTick As Func(Of Boolean) = Nothing) As String
		Dim sDir As String = NewWorkDir()
		Dim sModem As String = Path.Combine(sDir, "modem")
		Dim sLine As String = Path.Combine(sDir, "line")
		Using socat As Process = Process.Start("socat", "pty,raw,echo=0,link=" & sModem & " pty,raw,echo=0,link=" & sLine)
			Pump(Function() File.Exists(sModem) And File.Exists(sLine), 10)
			Environment.SetEnvironmentVariable("MSCOMM_COM1", sModem)
			Using panel As New PanelProcess("--serial " & sLine & " " & sPanelArgs)
				CallIn = RunHost("--mode 2 " & sHostArgs, onTick)
				sPanelOut = panel.Output
			End Using
			socat.Kill()
		End Using
	End Function

	<Fact>
	Public Sub PanelCallingInIsAnsweredAndGetsASession()
		Dim sPanel As String = ""
		Dim sOut As String = CallIn("", "--timeout 60 startup unattended:away", sPanel)
		Assert.Contains("DSValidateAccount 123456 5551234F 59", sOut)
		Assert.Contains("DSLockAndLoadPanel 123456 5551234F", sOut)
		Assert.True(sOut.IndexOf("EventConnected") < sOut.IndexOf("DSStartUOMActivity"))
		Assert.Contains("MakeCallback UNOCCUPIED_PROTECTION_ARM", sOut)
		Assert.Contains("EventDisconnected", sOut)
		Assert.Contains("RX Notify", sPanel)
		Assert.Contains("GOODBYE", sPanel)
	End Sub

	' The modem answers every command with ERROR: initialisation fails, is reported, and the
	' timer tries again a minute later.
	<Fact>
	Public Sub ModemThatNeverAnswersOKIsRetriedByTheTimer()
		Dim sPanel As String = ""
		Dim sOut As String = CallIn("--no-modem-ok", "--timeout 100 startup", sPanel,
				Function() Split(HostOutput.ToString(), "DSWriteToActivity -2").Length > 2)
		Assert.Equal(3, Split(sOut, "DSWriteToActivity -2").Length)
		Assert.DoesNotContain("DSValidateAccount", sOut)
	End Sub

	' The modem says ERROR in words: initialisation fails at once, not after its 100 s waits.
	<Fact>
	Public Sub ModemErrorInWordsFailsTheInitialisationAtOnce()
		Dim sPanel As String = ""
		Assert.Contains("DSWriteToActivity -2", CallIn("--no-modem-ok --error-text", "--timeout 30 startup", sPanel,
				Function() HostOutput.ToString().Contains("DSWriteToActivity -2")))
	End Sub

	' The panel refuses the arm: once the retries are spent the session ends with an error, and no
	' arm is reported.
	<Fact>
	Public Sub RefusedArmEndsTheSessionWithAnError()
		Dim sPanel As String = ""
		Dim sOut As String = CallIn("--refuse-arm", "--timeout 100 startup unattended:away", sPanel)
		Assert.DoesNotContain("UNOCCUPIED_PROTECTION_ARM", sOut)
		Assert.Contains("EventDisconnected 49", sOut)
	End Sub

End Class
