Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Shutting a live session down, and listening for panels that call home.
''' </summary>
Public Class ShutdownListenTests

	' Runs "startup" on a listening host and the given calls once a panel of this type has
	' called home from port iPanelPort; returns what the host printed.
	Private Function CallHome(ByVal iListen As Integer, ByVal iPanelPort As Integer, ByVal iType As Integer, ByVal sCalls As String, ByRef panel As PanelProcess) As String
		Dim p As PanelProcess = Nothing
		CallHome = RunHost("--timeout 20 --mode 1 --port " & iListen & " startup " & sCalls,
				Function()
					If p Is Nothing Then p = New PanelProcess("--callhome 127.0.0.1:" & iListen & " --type " & iType & " --udp " & iPanelPort, False)
					Return iType <> 59 And p.Output.Contains("HOST DATA") And HostOutput.ToString().Contains("ReceiveData")
				End Function)
		panel = p
	End Function

	<Fact>
	Public Sub ShutdownForcedOrWithTheDialogSaysGoodbyeAndClosesThePort()
		NewWorkDir()
		For Each sCall As String In {"shutdown:force", "shutdown"}
			Dim iListen As Integer = FreeUdpPort()
			Dim panel As PanelProcess = Nothing
			Dim sOut As String = CallHome(iListen, FreeUdpPort(), 59, sCall, panel)
			Assert.True(panel.WaitFor("GOODBYE", 5), sCall)
			panel.Dispose()
			Assert.Contains("DSCommEvent EventDisconnected", sOut)
			Using c As New UdpClient(New IPEndPoint(IPAddress.Any, iListen))
			End Using
		Next
	End Sub

	<Fact>
	Public Sub PanelType59CallingHomeGetsASession()
		NewWorkDir()
		Dim panel As PanelProcess = Nothing
		Dim sOut As String = CallHome(FreeUdpPort(), FreeUdpPort(), 59, "unattended:away", panel)
		panel.Dispose()
		Assert.Contains("DSValidateAccountUON 123456 5551234F 127.0.0.1 59", sOut)
		Assert.Contains("DSLockAndLoadPanelUON 123456 5551234F", sOut)
		Assert.True(sOut.IndexOf("EventConnected") < sOut.IndexOf("DSStartUONActivity"))
		Assert.Contains("MakeCallback UNOCCUPIED_PROTECTION_ARM", sOut)
		Assert.Contains("EventDisconnected", sOut)
	End Sub

	' The account, phone, IP and port offsets of both GV layouts, the type table, and the type 74
	' that a LOCAL_CONN answer turns into 79.
	<Fact>
	Public Sub GVPanelCallingHomeIsHandedToTheHost()
		NewWorkDir()
		For Each iType As Integer In {66, 74}
			Dim iPanelPort As Integer = FreeUdpPort()
			Dim panel As PanelProcess = Nothing
			Dim sOut As String = CallHome(FreeUdpPort(), iPanelPort, iType, "dataarrival:0A0B0C", panel)
			panel.Dispose()
			If iType = 66 Then
				Assert.Contains("DSValidateAccountUON 0000123456 5551234,7F000001," & Hex(iPanelPort).PadLeft(4, "0"c) & " 127.0.0.1 66", sOut)
			Else
				Assert.Contains("DSValidateAccountUON 0000123456 5551234,00127001," & Hex(Calc_crc16({0, 0, 1, 2, 7, 0, 0, 1})) & "," & Hex(iPanelPort).PadLeft(4, "0"c) & " 127.0.0.1 79", sOut)
			End If
			Assert.Contains("StartPIUONGV3 127.0.0.1 " & iPanelPort, sOut)
			Assert.Contains("ReceiveData 50-41-4E-45-4C-20-44-41-54-41-20-31", sOut)
			Assert.Contains("HOST DATA 0A0B0C", panel.Output)
		Next
	End Sub

End Class
