Option Strict Off
Option Explicit On

Imports NET_RpsTLB

''' <summary>
''' A host program that does the host's part and no more. It builds the settings and
''' the parameter file from its command line, creates the plug-in by its ProgId, hands it this
''' form as the callback object (a form, so it can own the plug-in's dialogs), makes the first call
''' its arguments name and keeps a message loop. The further calls run once a session is live.
''' Every callback is printed; the run ends when the session is over (or after --timeout seconds).
''' </summary>
Module Program
	Public Sub Main(ByVal args() As String)
		Application.Run(New Host(args))
	End Sub
End Module

Public Class Host
	Inherits Form

	Private mOptions As New Dictionary(Of String, String) From {
		{"--host", "127.0.0.1"}, {"--port", "4001"}, {"--mode", "0"}, {"--passcode", "123456"},
		{"--pif", "panel.pif"}, {"--comport", "1"}, {"--product", "21"}, {"--type", "59"}, {"--timeout", "60"}}
	Private mActions As New Dictionary(Of String, IDSComm.eUnattendedActions) From {
		{"recv", IDSComm.eUnattendedActions.eUACPANELRECV}, {"send", IDSComm.eUnattendedActions.eUACPANELSEND},
		{"auto", IDSComm.eUnattendedActions.eUACAUTOSYNC}, {"histall", IDSComm.eUnattendedActions.eUACHISTORYALL},
		{"histarm", IDSComm.eUnattendedActions.eUACHISTORYLASTARM}, {"away", IDSComm.eUnattendedActions.eUACUOMARM},
		{"stay", IDSComm.eUnattendedActions.eUACUOMPASSIVEARM}, {"off", IDSComm.eUnattendedActions.eUACUOMPARTIALARM}}
	Private mCalls As New List(Of String)
	Private mAttended As Boolean
	Private mSettings As New ICommSettings
	Private mPif As New IPifDef
	Private mPlugin As Object
	Private WithEvents mTimer As New Timer

	Public Sub New(ByVal args() As String)
		Dim i As Integer
		Do While i < args.Length
			If args(i) = "--attended" Then
				mAttended = True
			ElseIf args(i).StartsWith("--") Then
				i += 1
				mOptions(args(i - 1)) = args(i)
			Else
				mCalls.Add(args(i))
			End If
			i += 1
		Loop
		With mSettings
			.sRemoteHost = mOptions("--host")
			.sRemotePort = mOptions("--port")
			.iUnattended = CInt(mOptions("--mode"))
			.sTempPasscode = mOptions("--passcode")
			.CommPort = CShort(mOptions("--comport"))
			.ProductID = CInt(mOptions("--product"))
			.lPanelType = CInt(mOptions("--type"))
			.szPanelGUID = "panel"
			.sPanelName = "Panel"
			.sOneTimeCode = "5"
			.Remote = True
			.BaudRate = "2400"
			.DataBits = 8
			.Parity = "N"
			.ResetString = "ATZ"
			.InitString = "AT&F"
		End With
		mPif.Datfile = mOptions("--pif")
		If IO.File.Exists(mPif.Datfile) Then mPif.LoadPIF(mPif.Datfile)
		Text = "Host"
	End Sub

	Protected Overrides Sub OnLoad(ByVal e As EventArgs)
		MyBase.OnLoad(e)
		mTimer.Interval = CInt(mOptions("--timeout")) * 1000
		mTimer.Start()
		mPlugin = NewPlugin()
		If mCalls.Count > 0 Then
			RunCall(mCalls(0))
			mCalls.RemoveAt(0)
		End If
	End Sub

	Private Function NewPlugin() As Object
		NewPlugin = CreateObject("clsCommunication_NET_LORRATRA.clsCommunication")
		NewPlugin.Pif = mPif
		NewPlugin.Settings = mSettings
		NewPlugin.SetCallBack(Me)
	End Function

	' A call is NAME or NAME:ARGUMENT, e.g. unattended:recv+histall, shutdown:force, dataarrival:0A0B.
	Private Sub RunCall(ByVal sCall As String)
		Dim sName As String = sCall.Split(":"c)(0)
		Dim sArg As String = Mid(sCall, Len(sName) + 2)
		Dim eActions As IDSComm.eUnattendedActions
		Dim sAction As String
		Dim iResult As Integer
		Print("call " & sCall)
		Select Case sName
			Case "startup"
				iResult = mPlugin.CommStartup()
			Case "unattended"
				For Each sAction In sArg.Split(New Char() {"+"c}, StringSplitOptions.RemoveEmptyEntries)
					eActions = eActions Or mActions(sAction)
				Next
				iResult = mPlugin.DoUnattended(eActions)
			Case "sendreceive"
				iResult = mPlugin.CommSendReceive()
			Case "history"
				iResult = mPlugin.HistoryStartup()
			Case "diag"
				iResult = mPlugin.DiagStartup()
			Case "shutdown"
				iResult = mPlugin.CommShutdown(sArg = "force")
			Case "dataarrival"
				Dim baData(Len(sArg) \ 2 - 1) As Byte
				For i As Integer = 0 To UBound(baData)
					baData(i) = CByte("&H" & Mid(sArg, 2 * i + 1, 2))
				Next
				mPlugin.DataArrival(baData)
		End Select
		Print(sName & " returned " & iResult)
	End Sub

	' Runs once a session is live, after the callback that says so has returned. With --attended
	' each call goes to a new instance of the plug-in, which starts attended and shows its dialogs.
	Private Sub RunLaterCalls()
		Dim sCall As String
		For Each sCall In mCalls.ToArray()
			mCalls.Remove(sCall)
			If mAttended Then mPlugin = NewPlugin()
			RunCall(sCall)
		Next
	End Sub

	Private Sub Print(ByVal sText As String)
		Console.WriteLine(sText)
	End Sub

	Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
		Print("timeout")
		EndRun()
	End Sub

	' ---- The callbacks the plug-in makes ----

	Public Sub DSWriteToActivity(ByVal iCode As Integer, ByVal sText As String)
		Print("DSWriteToActivity " & iCode & " " & sText)
	End Sub

	Public Function DSValidateAccountUON(ByVal sAccount As String, ByVal sIP As String, ByVal sPanelIP As String, ByVal sType As String) As Integer
		Print("DSValidateAccountUON " & sAccount & " " & sIP & " " & sPanelIP & " " & sType)
		Return 0
	End Function

	Public Function DSValidateAccount(ByVal sAccount As String, ByVal sPhone As String, ByVal sType As String) As Integer
		Print("DSValidateAccount " & sAccount & " " & sPhone & " " & sType)
		Return 0
	End Function

	Public Function DSLockAndLoadPanelUON(ByVal sAccount As String, ByVal sIP As String) As Integer
		Print("DSLockAndLoadPanelUON " & sAccount & " " & sIP)
		Return 0
	End Function

	Public Function DSLockAndLoadPanel(ByVal sAccount As String, ByVal sPhone As String) As Integer
		Print("DSLockAndLoadPanel " & sAccount & " " & sPhone)
		Return 0
	End Function

	Public Sub DSStartUONActivity()
		Print("DSStartUONActivity")
		BeginInvoke(New MethodInvoker(AddressOf RunLaterCalls))
	End Sub

	Public Sub DSStartUOMActivity()
		Print("DSStartUOMActivity")
		BeginInvoke(New MethodInvoker(AddressOf RunLaterCalls))
	End Sub

	Public Sub StartPIUONGV3(ByVal oSocket As Object, ByVal sIP As String, ByVal sPort As String)
		Print("StartPIUONGV3 " & sIP & " " & sPort)
		BeginInvoke(New MethodInvoker(AddressOf RunLaterCalls))
	End Sub

	Public Sub ReceiveData(ByVal Buffer() As Byte)
		Print("ReceiveData " & BitConverter.ToString(Buffer))
	End Sub

	Public Sub MakeCallback(ByVal sName As String, ByVal vParam1 As Object, ByVal vParam2 As Object)
		Print("MakeCallback " & sName & " " & CStr(vParam1) & " " & CStr(vParam2))
	End Sub

	Public Sub DSCommEvent(ByVal eCode As IDSComm.eEventCodes, ByVal vData As Object, ByVal sText As String)
		Print("DSCommEvent " & eCode.ToString() & " " & CStr(vData) & " " & sText)
		If eCode = IDSComm.eEventCodes.EventConnected And mSettings.iUnattended = 0 Then BeginInvoke(New MethodInvoker(AddressOf RunLaterCalls))
		If eCode = IDSComm.eEventCodes.EventDisconnected Then BeginInvoke(New MethodInvoker(AddressOf EndRun))
	End Sub

	' Mono leaves the other forms disabled after a dialog that ends by hiding itself, and a
	' disabled form does not close.
	Private Sub EndRun()
		Enabled = True
		Close()
	End Sub

End Class
