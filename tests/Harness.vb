Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the host example in this process, as a user runs it, against the panel stand-in in its
''' own process, and reads what both print.
''' </summary>
Public Module Harness

	Public ReadOnly BinDir As String = AppDomain.CurrentDomain.BaseDirectory
	' What the running host has printed so far.
	Public HostOutput As StringWriter

	' A new empty working folder for one test: the plug-in writes its error log there.
	Public Function NewWorkDir() As String
		NewWorkDir = Path.Combine(Path.GetTempPath(), "comm-test-" & Guid.NewGuid().ToString("N"))
		Directory.CreateDirectory(NewWorkDir)
		Environment.CurrentDirectory = NewWorkDir
	End Function

	Public Function FreeUdpPort() As Integer
		Using c As New Net.Sockets.UdpClient(0)
			Return CType(c.Client.LocalEndPoint, Net.IPEndPoint).Port
		End Using
	End Function

	' Runs the host with these arguments until its session is over (or its --timeout); onTick
	' runs every 200 ms meanwhile, and closes the host by returning True. Returns what the host
	' printed.
	Public Function RunHost(ByVal sArgs As String, Optional ByVal onTick As Func(Of Boolean) = Nothing) As String
		Dim oOut As TextWriter = Console.Out
		Dim sw As New StringWriter
		Dim t As New Timer With {.Interval = 200}
		HostOutput = sw
		Dim host As New Example.Host(sArgs.Split(" "c))
		Console.SetOut(sw)
		Try
			Dim dGiveUp As Date = Now.AddSeconds(90)
			Dim bClosing As Boolean
			Dim oError As Exception = Nothing
			' The host closes when onTick says so, on an error (which would otherwise open a modal
			' error box), or after 90 s: first any dialog still open, then, on a later tick, the host.
			Dim OnError As Threading.ThreadExceptionEventHandler = Sub(sender, e)
																	   oError = e.Exception
																	   bClosing = True
																   End Sub
			AddHandler Application.ThreadException, OnError
			AddHandler t.Tick, Sub()
								   bClosing = bClosing OrElse (Not onTick Is Nothing AndAlso onTick()) OrElse Now > dGiveUp
								   If Not bClosing Then Exit Sub
								   Dim aOpen() As Form = Application.OpenForms.Cast(Of Form).Where(Function(f) Not f Is host).ToArray()
								   If aOpen.Length = 0 Then aOpen = {host}
								   For Each frm As Form In aOpen
									   frm.Enabled = True
									   frm.Close()
								   Next
							   End Sub
			t.Start()
			Application.Run(host)
			RemoveHandler Application.ThreadException, OnError
			If Not oError Is Nothing Then Throw oError
		Finally
			t.Dispose()
			Console.SetOut(oOut)
		End Try
		Return sw.ToString()
	End Function

	' Ends a session that a test left live, as a host does.
	Public Sub Shutdown()
		CreateObject("clsCommunication_NET_LORRATRA.clsCommunication").CommShutdown(True)
	End Sub

	Public Sub Pump(ByVal bDone As Func(Of Boolean), ByVal iSeconds As Integer)
		Dim dEnd As Date = Now.AddSeconds(iSeconds)
		Do Until bDone() OrElse Now > dEnd
			Application.DoEvents()
			Threading.Thread.Sleep(10)
		Loop
	End Sub

	' The panel stand-in's state file as key=value pairs.
	Public Function PanelState(ByVal sFile As String) As Dictionary(Of String, String)
		Dim dState As New Dictionary(Of String, String)
		For Each sLine As String In File.ReadAllLines(sFile)
			dState(sLine.Split("="c)(0)) = Mid(sLine, InStr(sLine, "=") + 1)
		Next
		Return dState
	End Function

	' Clicks a control of an open form, found by their names; False while the form is not shown.
	Public Function ClickOn(ByVal sForm As String, ByVal sControl As String) As Boolean
		Dim frm As Form = Application.OpenForms(sForm)
		If frm Is Nothing OrElse Not frm.Visible Then Return False
		CType(frm.Controls.Find(sControl, True)(0), Object).PerformClick()
		Return True
	End Function

End Module

''' <summary>
''' The panel stand-in (stubs/Panel) in its own process, with the lines it prints.
''' </summary>
Public Class PanelProcess
	Implements IDisposable

	Private mProcess As Process
	Private mLines As New List(Of String)

	' bWait waits until it is ready; a call-home panel is started from a running host without.
	Public Sub New(ByVal sArgs As String, Optional ByVal bWait As Boolean = True)
		mProcess = New Process
		mProcess.StartInfo = New ProcessStartInfo("mono", """" & Path.Combine(BinDir, "Panel.exe") & """ " & sArgs)
		mProcess.StartInfo.UseShellExecute = False
		mProcess.StartInfo.RedirectStandardOutput = True
		AddHandler mProcess.OutputDataReceived, Sub(s, e)
													SyncLock mLines
														If Not e.Data Is Nothing Then mLines.Add(e.Data)
													End SyncLock
												End Sub
		mProcess.Start()
		mProcess.BeginOutputReadLine()
		If bWait Then Assert.True(WaitFor("READY", 20), "the panel stand-in did not start")
	End Sub

	Public ReadOnly Property Output As String
		Get
			SyncLock mLines
				Return String.Join(vbLf, mLines)
			End SyncLock
		End Get
	End Property

	Public Function WaitFor(ByVal sText As String, ByVal iSeconds As Integer) As Boolean
		Pump(Function() Output.Contains(sText), iSeconds)
		Return Output.Contains(sText)
	End Function

	Public Sub Dispose() Implements IDisposable.Dispose
		If Not mProcess.HasExited Then mProcess.Kill()
		mProcess.WaitForExit()
		mProcess.Dispose()
	End Sub

End Class
