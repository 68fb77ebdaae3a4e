Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' Receive the panel's blocks, send the file's, auto-sync by time stamps; the
''' no-update case, the sync dialogs, and the rules that pick the blocks and their direction.
''' </summary>
Public Class SyncTests

	' The stand-in's own blocks: block i, byte j = (16 i + j) And &HFF.
	Private Function PanelBlocks() As Byte()
		' 21 blocks of 64 bytes give 1344 bytes, indexes 0 to 1343.
		Dim b(21 * 64 - 1) As Byte
		For k As Integer = 0 To UBound(b)
			' For example, k = 130 lies in block 2 at byte 2, giving 34; block 16, byte 0 gives
			' 256 And &HFF = 0, so the pattern wraps.
			b(k) = ((k \ 64) * 16 + k Mod 64) And &HFF
		Next
		Return b
	End Function

	Private Function Block(ByVal baBlocks() As Byte, ByVal i As Integer) As Byte()
		' Block i is bytes 64 i to 64 i + 63; for i = 5 that is bytes 320 to 383.
		Return baBlocks.Skip(64 * i).Take(64).ToArray()
	End Function

	<Fact>
	Public Sub AttendedSendReceiveShowsTheDialogsAndReceives()
		Dim sDir As String = NewWorkDir()
		Dim iListen As Integer = FreeUdpPort()
		Dim panel As PanelProcess = Nothing
		Dim bProgressShown As Boolean
		Dim sOut As String = RunHost("--timeout 40 --mode 1 --attended --port " & iListen & " --pif " & Path.Combine(sDir, "panel.pif") & " startup sendreceive",
				Function()
					If panel Is Nothing Then panel = New PanelProcess("--callhome 127.0.0.1:" & iListen & " --type 59", False)
					' The progress window may be gone by the next tick, so the flag is OR-ed on
					' each tick instead of being read once at the end.
					If Not Application.OpenForms("frmWorkInProgress") Is Nothing Then bProgressShown = bProgressShown Or Application.OpenForms("frmWorkInProgress").Visible
					' ClickOn returns False while frmPanelSyncro is not shown, so OK is clicked
					' only after the receive option has been picked on the visible dialog.
					If ClickOn("frmPanelSyncro", "optRecvPanel") Then ClickOn("frmPanelSyncro", "cmdOK")
					Return HostOutput.ToString().Contains("RECV_END")
				End Function)
		Shutdown()
		panel.Dispose()
		Assert.Contains("MakeCallback RECV_END", sOut)
		Assert.True(bProgressShown)
		Dim pif As New NET_RpsTLB.IPifDef
		' Received blocks land in tempdat.000 in BinDir, not in the work folder's parameter file.
		pif.LoadPIF(Path.Combine(BinDir, "tempdat.000"))
		Assert.Equal(PanelBlocks(), pif.PifContents)
	End Sub

	<Fact>
	Public Sub UnattendedSendPutsTheFileBlocksIntoThePanel()
		Dim sDir As String = NewWorkDir()
		Dim iPort As Integer = FreeUdpPort()
		Dim pif As New NET_RpsTLB.IPifDef
		pif.PifContents = Enumerable.Repeat(CByte(&H5A), 21 * 64).ToArray()
		pif.SavePIF(Path.Combine(sDir, "panel.pif"))
		Using panel As New PanelProcess("--udp " & iPort & " --state " & Path.Combine(sDir, "panel.state"))
			Dim sOut As String = RunHost("--timeout 40 --port " & iPort & " --pif " & Path.Combine(sDir, "panel.pif") & " unattended:send")
			Assert.Contains("MakeCallback SEND_END", sOut)
		End Using
		Dim dState As Dictionary(Of String, String) = PanelState(Path.Combine(sDir, "panel.state"))
		For i As Integer = 0 To 20
			' Each block is kept as 128 hex characters in the state file.
			Assert.Equal(String.Concat(Enumerable.Repeat("5A", 64)), dState("block" & i))
		Next
	End Sub

	' Block 2 is newer in the file, block 5 newer in the panel: each moves the other way.
	<Fact>
	Public Sub AutoSyncTakesEachBlockFromTheNewerSide()
		Dim sDir As String = NewWorkDir()
		Dim iPort As Integer = FreeUdpPort()
		Dim baPanel() As Byte = PanelBlocks()
		Dim pif As New NET_RpsTLB.IPifDef
		Dim baFile() As Byte = PanelBlocks()
		Dim sState As New Text.StringBuilder("utc=60" & vbLf)
		For i As Integer = 0 To 20
			' The file's stamps equal the panel's (140101000000) except for block 2, whose first
			' byte is higher (1A against 14), and block 5, whose first byte is lower (13 against
			' 14).
			pif.SetParam(60, i, 1, IIf(i = 2, "1A0101000000", IIf(i = 5, "130101000000", "140101000000")))
			sState.Append("block" & i & "=" & BitConverter.ToString(Block(baPanel, i)).Replace("-", "") & vbLf & "blockts" & i & "=140101000000" & vbLf)
		Next
		For k As Integer = 0 To 63
			' Only blocks 2 and 5 differ in content, so only they differ in checksum and are
			' candidates to move.
			baFile(2 * 64 + k) = &HAA : baFile(5 * 64 + k) = &H55
		Next
		pif.PifContents = baFile
		pif.SavePIF(Path.Combine(sDir, "panel.pif"))
		File.WriteAllText(Path.Combine(sDir, "panel.state"), sState.ToString())
		Using panel As New PanelProcess("--udp " & iPort & " --state " & Path.Combine(sDir, "panel.state"))
			Dim sOut As String = RunHost("--timeout 40 --port " & iPort & " --pif " & Path.Combine(sDir, "panel.pif") & " unattended:auto")
			Assert.Contains("MakeCallback AUTOUPDATE_END", sOut)
		End Using
		' The panel took the file's newer block 2.
		Assert.Equal(String.Concat(Enumerable.Repeat("AA", 64)), PanelState(Path.Combine(sDir, "panel.state"))("block2"))
		pif.LoadPIF(Path.Combine(BinDir, "tempdat.000"))
		' The received copy holds the panel's newer block 5 and still holds the file's block 2,
		' which was sent rather than received.
		Assert.Equal(Block(baPanel, 5), Block(pif.PifContents, 5))
		Assert.Equal(Block(baFile, 2), Block(pif.PifContents, 2))
	End Sub

	' The disconnect warning shows the title its caller gives.
	<Fact>
	Public Sub DisconnectWarningShowsTheCallersTitle()
		Dim sTitle As String = Nothing
		' The timer is started before Display and ticks while Display waits; it records the title
		' and clicks OK once the form is visible, which lets Display return.
		Using t As New Timer With {.Interval = 200}
			AddHandler t.Tick, Sub()
								   Dim frm As Form = Application.OpenForms("frmDisconnectWarning")
								   If Not frm Is Nothing AndAlso frm.Visible Then sTitle = frm.Text : ClickOn("frmDisconnectWarning", "cmdOK")
							   End Sub
			t.Start()
			Call New frmDisconnectWarning().Display("Losing the connection", "", "Wireless")
		End Using
		Assert.Equal("Wireless", sTitle)
	End Sub

	<Fact>
	Public Sub NothingMovesWhenPanelAndFileMatch()
		Dim sDir As String = NewWorkDir()
		Dim iPort As Integer = FreeUdpPort()
		Dim pif As New NET_RpsTLB.IPifDef
		pif.PifContents = PanelBlocks()
		pif.SavePIF(Path.Combine(sDir, "panel.pif"))
		Using panel As New PanelProcess("--udp " & iPort)
			' The file already holds the panel's blocks, so "recv" should end with RECV_NOUPDATE
			' and no block requests ("cBlock") in the panel output.
			Dim sOut As String = RunHost("--timeout 40 --port " & iPort & " --pif " & Path.Combine(sDir, "panel.pif") & " unattended:recv")
			Assert.Contains("MakeCallback RECV_NOUPDATE", sOut)
			Assert.DoesNotContain("RECV_END", sOut)
			Assert.True(panel.WaitFor("GOODBYE", 5))
			Assert.DoesNotContain("cBlock", panel.Output)
		End Using
	End Sub

	<Fact>
	Public Sub ChecksumsPickTheBlocksAndTimestampsTheirDirection()
		Dim baBlocks() As Byte = PanelBlocks()
		' The module's globals are set directly, so no host or panel is needed here.
		gPIF = New NET_RpsTLB.IPifDef
		gPIF.PifContents = baBlocks
		For i As Short = 0 To 20
			' The panel's checksums are the CRC16 of each block of the file's own contents, so all
			' of them match before block 3 is altered.
			gCBlockChk_Panel(i) = Calc_crc16(Block(baBlocks, i))
		Next
		' Flipping the low bit of block 3's checksum leaves only index 3 differing.
		gCBlockChk_Panel(3) = gCBlockChk_Panel(3) Xor 1
		CompareCBlockChksums(Nothing, False)
		' The expected value is 21 flags, True only at index 3.
		Assert.Equal(Enumerable.Range(0, 21).Select(Function(i) i = 3).ToArray(), gChkDiff)

		' Panel time stamps arrive as hex text (sync dialog) or as bytes (progress window).
		Dim aPanel() As Object = {"1A", "0C", "0F", "0A", "00", "00"}
		For j As Integer = 0 To 5
			gCBlockTmp_Panel(j) = aPanel(j)
		Next
		gPIF.SetParam(60, 0, 1, "1A0C0F090000")
		Assert.Equal(CInt(CDFD.FLOW_RECV), CompareTimestamps(0))
		gPIF.SetParam(60, 0, 1, "1A0C0F0A0000")
		Assert.Equal(CInt(CDFD.FLOW_RECV), CompareTimestamps(0))
		gPIF.SetParam(60, 0, 1, "1A0C0F0B0000")
		Assert.Equal(CInt(CDFD.FLOW_SEND), CompareTimestamps(0))
		For j As Integer = 0 To 5
			' CByte("&H1A") gives 26, the byte form of the same stamp, which must compare just as
			' the hex text does.
			gCBlockTmp_Panel(j) = CByte("&H" & aPanel(j))
		Next
		Assert.Equal(CInt(CDFD.FLOW_SEND), CompareTimestamps(0))
	End Sub

End Class
