Option Strict Off
Option Explicit On

Imports NET_RpsTLB.IDSComm.eUnattendedActions
Imports NET_RpsTLB.IDSComm.eCommTypes
Imports NET_RpsTLB
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Exposed to COM under this ProgId so the host can create it by name. Session state lives in
''' shared globals such as gSettings, gPIF and gCommControl, not in instance fields.
''' </summary>
<System.Runtime.InteropServices.ProgId("clsCommunication_NET_LORRATRA.clsCommunication")> Public Class clsCommunication
	Inherits IDSComm

	' --------------------------------------------------------------------
	' Comments : Implementation of IDSComm
	'
	' Parameters : N/A
	' Returns : N/A
	'
	' Modification history:
	'
	' Date      Reason
	' 06/24/05	Commented out all debugging message boxes that we forgot to take out previously.
	' 04-04-2006 Jira 720 Configuration via TWAIN does not work in some cases.
	' 04/11/2007 RPS Jira 236: DataNetworkGetRingCount and access defined in makefile.nt 
	' --------------------------------------------------------------------

	Private Const mcMODULE_NAME As String = "clsCommunication"

#Region "Initialize/Terminate Methods"

	' --------------------------------------------------------------------
	' Comments : Class constructor
	'
	' Parameters : N/A
	' Returns : Nothing
	'
	' Modification history:
	'
	' Date      Reason
	' 01-10-02  Code simplification to accomodate 64-bit queuing
	' --------------------------------------------------------------------
	Private Sub Class_Initialize_Renamed()

		modGlobals.InitApplicationVariables()

	End Sub
	Public Sub New()
		MyBase.New()
		' InitApplicationVariables is called again for every new instance, not once per process.
		Class_Initialize_Renamed()
	End Sub

#End Region

	' --------------------------------------------------------------------
	' Comments : Class destructor
	'
	' Parameters : N/A
	' Returns : N/A
	' --------------------------------------------------------------------
	Private Sub Class_Terminate_Renamed()

		On Error Resume Next

	End Sub
	Protected Overrides Sub Finalize()
		Class_Terminate_Renamed()
		MyBase.Finalize()
	End Sub

	' --------------------------------------------------------------------
	' Comments : CommControl property
	'
	' Parameters :
	' Returns : N/A
	' --------------------------------------------------------------------
	Public Overrides Property CommControl() As Object

		Get

			Return Nothing

			' Property not implemented

		End Get
		Set(ByVal Value As Object)

			' Property not implemented

		End Set

	End Property

	' --------------------------------------------------------------------
	' Comments : Description property
	'
	' Parameters :
	' Returns : N/A
	' --------------------------------------------------------------------
	Public Overrides Property Description() As String

		Get

			Return Nothing

			' Property not yet implemented

		End Get
		Set(ByVal Value As String)

			' Property not implemented

		End Set

	End Property

	' --------------------------------------------------------------------
	' Comments : Name property
	'
	' Parameters :
	' Returns : N/A
	' --------------------------------------------------------------------
	Public Overrides Property Name() As String

		Get

			' dll name (also used in properties/description)
			' don't modify this line

			Return VB6.GetEXEName() 'name

		End Get
		Set(ByVal Value As String)

			' Property not implemented

		End Set

	End Property


#Region "PIF Objectives"

	' --------------------------------------------------------------------
	' Comments : PIF property
	'
	' Parameters :
	' Returns : N/A
	' --------------------------------------------------------------------
	Public Overrides Property Pif() As IPifDef

		Get
			' Errors are logged through gErrObj and control resumes at ExitProc, so the getter
			' never throws; on error it returns Nothing.
			On Error GoTo ErrHandler

			' method code

			Pif = gPIF

			' Single point of exit for the method.

ExitProc:
			' Resume Next here keeps an error raised during exit from re-entering the handler in a
			' loop.
			On Error Resume Next
			Exit Property

			' Entry point for error processing
ErrHandler:
			With gErrObj
				.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Pif[Get]", "", 0, "", "", gWarningLevel, "")
				.AddlText = ""
				.LogError()
				.Clear()
			End With
			' Resume, not a plain jump, clears the active error before leaving.
			Resume ExitProc
		End Get

		Set(ByVal Value As IPifDef)
			On Error GoTo ErrHandler


			gPIF = Value


ExitProc:
			On Error Resume Next
			Exit Property

ErrHandler:
			With gErrObj
				.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Pif[Set]", "", 0, "", "", gWarningLevel, "")
				.AddlText = ""
				.LogError()
				.Clear()
			End With
			Resume ExitProc
		End Set

	End Property
#End Region


	' --------------------------------------------------------------------
	' Comments : Settings property
	'
	' Parameters :
	' Returns : N/A
	' --------------------------------------------------------------------
	Public Overrides Property Settings() As ICommSettings

		Get
			On Error GoTo ErrHandler

			' method code

			Settings = gSettings

			' Single point of exit for the method.

ExitProc:
			On Error Resume Next
			Exit Property

			' Entry point for error processing
ErrHandler:
			With gErrObj
				.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Settings[Get]", "", 0, "", "", gWarningLevel, "")
				.AddlText = ""
				.LogError()
				.Clear()
			End With
			Resume ExitProc
		End Get

		Set(ByVal Value As ICommSettings)
			On Error GoTo ErrHandler

			' method code

			gSettings = Value

			' Assigning Nothing stores it but leaves gPanelGUID and the encryption flag as they
			' were.
			If gSettings Is Nothing = False Then
				gPanelGUID = gSettings.szPanelGUID
				If gTwoFish = True Then gTwoFish = (Len(gSettings.sEncryptionKey) = 32)
				If gTwoFish = True Then gTwoFish = (gSettings.EncryptionType <> 1)
				' Under .NET the task of encyption is handled by the Common framework.
				gTwoFish = False

				' Runs last, so if the host lookup fails the new settings and panel GUID are
				' already in place and the error is only logged.
				ConvertDNSToIP(gSettings.sRemoteHost)
			End If

			' Single point of exit for the method.

ExitProc:
			On Error Resume Next
			Exit Property

			' Entry point for error processing
ErrHandler:
			With gErrObj
				.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "Settings[Set]", "", 0, "", "", gWarningLevel, "")
				.AddlText = ""
				.LogError()
				.Clear()
			End With
			Resume ExitProc
		End Set

	End Property

#Region "Banks Objectives"

	' --------------------------------------------------------------------
	' Comments : CommSendReceive method
	'
	' Parameters : N/A
	' Returns : ReturnCode
	' --------------------------------------------------------------------
	Public Overrides Function CommSendReceive() As Integer

		On Error GoTo ErrHandler

		Fsync = New frmPanelSyncro

		Dim lReturn As Integer

		' Any nonzero result is replaced by one fixed error code, which the handler logs and
		' returns; the original result is not kept.
		lReturn = CheckPanelSyncronization(Fsync)
		If lReturn Then
			Err.Raise(vbObjectError + 5001)
		End If

		CommSendReceive = 0

		' Single point of exit for the function.

ExitProc:
		On Error Resume Next
		Exit Function

		' Entry point for error processing
ErrHandler:
		' Callers get 0 for success or the raised error number.
		CommSendReceive = Err.Number
		With gErrObj
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "CommSendReceive()", "", 0, "", "", gWarningLevel, "")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		Resume ExitProc
	End Function

	' --------------------------------------------------------------------
	' Comments : CommShutdown method
	'
	' Parameters : N/A
	' Returns : ReturnCode
	' --------------------------------------------------------------------
	Public Overrides Function CommShutdown(Optional ByRef Force As Boolean _
	 = False) As Integer

		On Error GoTo ErrHandler

		Dim FDisconnect As frmDisconnect

		' Both abort flags are set only when a comm control exists. Disconnect runs either way,
		' with AbortWorkInProgress set before it and AbortPending after it.
		If Force = True Then
			If gCommControl Is Nothing = False Then
				gCommControl.AbortWorkInProgress = True
			End If

			Disconnect(0, 48, 5)

			If gCommControl Is Nothing = False Then
				gCommControl.AbortPending = True
			End If
		Else
			FDisconnect = New frmDisconnect
			FDisconnect.Display()
		End If

		CommShutdown = 0

		' Single point of exit for the function.

ExitProc:
		' Reached on success and on error, so both logs are always closed; clearing the globals
		' stops a later call from closing them twice.
		On Error Resume Next
		FDisconnect = Nothing

		If gLog Is Nothing = False Then
			gLog.CloseLog()
			gLog = Nothing
		End If

		If gIntDiagsLog Is Nothing = False Then
			gIntDiagsLog.CloseInternalDiagsLog()
			gIntDiagsLog = Nothing
		End If
		Exit Function

		' Entry point for error processing
ErrHandler:
		CommShutdown = Err.Number
		With gErrObj
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "CommShutdown()", "", 0, "", "", gWarningLevel, "")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		Resume ExitProc
	End Function

	' --------------------------------------------------------------------
	' Comments : CommStartup method
	'
	' Parameters : N/A
	' Returns : ReturnCode
	' --------------------------------------------------------------------
	Public Overrides Function CommStartup() As Integer

		On Error GoTo ErrHandler

		gUnattendedMode = True

		InitQueue()

		'Init Immediate interface variables
		InitImmediate()

		gAutoSync = False

		gAck1 = 8
		gAck2 = 8
		gRingCount = 3

		' Overrides the 3 above. A missing value gives 0; a non-numeric value or one above 32767
		' makes CShort fail, and startup returns that error.
		gRingCount = CShort(ReadFromRegistry("RPS", "UOM", "Ringcount", "0")) ' RPS Jira 236

		gPassCode = "123456"

		' Invoke the communication interface form,
		FComm = New frmCommInterface
		' Only 1 and 2 start a session; any other value initialises nothing and still returns 0.
		If gSettings.iUnattended = 1 Then
			FComm.UInitilize_Network()
		Else
			If gSettings.iUnattended = 2 Then FComm.UInitilize()
		End If

		CommStartup = 0

		' Single point of exit for the function.

ExitProc:
		On Error Resume Next

		' Runs on every exit. Finalize is called directly, and SuppressFinalize stops the garbage
		' collector from calling it a second time.
		FComm = Nothing
		Finalize()
		GC.SuppressFinalize(Me)
		Exit Function

ErrHandler:
		CommStartup = Err.Number
		With gErrObj
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "CommStartup()", "", 0, "", "", gWarningLevel, "")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		Resume ExitProc
	End Function

	Public Overloads Overrides Sub DataArrival(ByRef Data() As Byte)
		Dim objNetwork As clsNetwork
		' gCommControl must be a clsNetwork; with no error handler here, a failed cast or send
		' throws to the caller.
		objNetwork = gCommControl
		' Forwards the bytes unchanged over UDP to the panel, with the port passed as a decimal
		' string.
		objNetwork.PI_CommControl.Send(Data, UPanelIP, CStr(CInt(UPortIP)), 0, True)

	End Sub
	' --------------------------------------------------------------------
	' Comments : DiagStartup method
	'
	' Parameters : N/A
	' Returns : ReturnCode
	' --------------------------------------------------------------------
	Public Overrides Function DiagStartup() As Integer

		On Error GoTo ErrHandler

		' Invoke the diagnotsics form,
		FDiag = New frmDiag

		FDiag.Display()

		DiagStartup = 0

		' Single point of exit for the function.

ExitProc:
		On Error Resume Next

		FDiag = Nothing
		Exit Function

		' Entry point for error processing
ErrHandler:
		DiagStartup = Err.Number
		With gErrObj
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "DiagStartup()", "", 0, "", "", gWarningLevel, "")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		Resume ExitProc

	End Function

	''' <summary>
	''' Same setup as CommStartup, but always takes the network path and leaves the ring count and
	''' immediate interface untouched.
	''' </summary>
	Private Function DoConnection() As Integer

		On Error GoTo ErrHandler

		gUnattendedMode = True

		InitQueue()

		gAutoSync = False

		gAck1 = 8
		gAck2 = 8

		gPassCode = "123456"

		' Invoke the communication interface form,
		FComm = New frmCommInterface
		FComm.UInitilize_Network()
		DoConnection = 0

		' Single point of exit for the function.

ExitProc:
		On Error Resume Next

		FComm = Nothing
		Finalize()
		GC.SuppressFinalize(Me)
		Exit Function

ErrHandler:
		DoConnection = Err.Number
		With gErrObj
			' Errors here are logged under the CommStartup() name.
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "CommStartup()", "", 0, "", "", gWarningLevel, "")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		Resume ExitProc


	End Function
	' --------------------------------------------------------------------
	' Comments : DoUnattended method
	'
	' Parameters : N/A
	' Returns : ReturnCode
	' ------------------------------------------------------------------------------------------------
	Public Overrides Function DoUnattended(ByRef Actions As NET_RpsTLB.IDSComm.eUnattendedActions) As Integer

		' DoUnattended always returns 0; errors are logged, not returned.
		On Error GoTo ErrHandler

		Dim lReturn As Integer
		' False compares as 0 here, so iUnattended = 0 only opens the network connection and
		' stores the actions; none of them run in this call.
		If gSettings.iUnattended = False Then
			Call DoConnection()
			LORRATRAActions = Actions
			Exit Function
		End If


		' Values from the panel parameters replace the startup defaults for auto-sync and both ack
		' settings.
		lReturn = gPIF.GetParam(55, 0, 2, gAutoSync)
		lReturn = gPIF.GetParam(55, 0, 3, gAck1)
		lReturn = gPIF.GetParam(55, 0, 4, gAck2)

		' With no actions the rest still runs: the forms are created and the date/time form is
		' shown.
		If Actions = eUACNONE Then

			MakeCallback("UOM_NO_ACTIVITY", Nothing, Nothing)

		End If

		Fsync = New frmPanelSyncro
		FHistory = New frmHistory
		FUOMArm = New frmUOMArm

		' Date time intialization

		FDateTime = New frmDateTime
		FDateTime.Display()

		' Each group acts on at most one flag, checked in order. Example: Actions with both
		' PANELRECV and PANELSEND set only receives; UOMARM likewise wins over PASSIVEARM and
		' PARTIALARM.
		If (Actions And eUACPANELRECV) = eUACPANELRECV Then

			Fsync.optRecvPanel.Checked = True
			CheckPanelSyncronization(Fsync)

		ElseIf (Actions And eUACPANELSEND) = eUACPANELSEND Then

			Fsync.optSendPanel.Checked = True
			CheckPanelSyncronization(Fsync)

		ElseIf (Actions And eUACAUTOSYNC) = eUACAUTOSYNC Then

			gAutoSync = True
			CheckPanelSyncronization(Fsync)

		Else

		End If

		If (Actions And eUACHISTORYALL) = eUACHISTORYALL Then

			FHistory.optAll.Checked = True
			FHistory.Display()

		ElseIf (Actions And eUACHISTORYLASTARM) = eUACHISTORYLASTARM Then
			FHistory.optCurrent.Checked = True
			FHistory.Display()
		End If

		If (Actions And eUACUOMARM) = eUACUOMARM Then

			FUOMArm.bArmState = 1
			UnattendedArmStartup(FUOMArm, 1, 10)
		ElseIf (Actions And eUACUOMPASSIVEARM) = eUACUOMPASSIVEARM Then

			FUOMArm.bArmState = 2
			UnattendedArmStartup(FUOMArm, 2, 10)
		ElseIf (Actions And eUACUOMPARTIALARM) = eUACUOMPARTIALARM Then
			FUOMArm.bArmState = 3
			UnattendedArmStartup(FUOMArm, 3, 10)
		End If

		'Give a last chance to all messages to be sent before ending session
		SMEndSession(0, 0, FQueue, 0, False)

		' Single point of exit for the function.

ExitProc:
		On Error Resume Next

		Fsync = Nothing
		FHistory = Nothing
		FUOMArm = Nothing
		FDateTime = Nothing
		Exit Function

		' Entry point for error processing
ErrHandler:
		With gErrObj
			.Add(Err.Number, "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "DoUnattended()", "", 0, "", "", gWarningLevel, "")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		Resume ExitProc
	End Function

#End Region

#Region "History Objectives"

	' --------------------------------------------------------------------
	' Comments : HistoryStartup method
	'
	' Parameters : N/A
	' Returns : ReturnCode
	' --------------------------------------------------------------------
	Public Overrides Function HistoryStartup() As Integer

		On Error GoTo ErrHandler

		' Invoke the History form,
		Dim FHistory As New frmHistory

		FHistory.Display()

		HistoryStartup = 0

		' Single point of exit for the function.

ExitProc:
		On Error Resume Next

		FHistory = Nothing
		Exit Function

		' Entry point for error processing
ErrHandler:
		HistoryStartup = Err.Number
		With gErrObj
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "HistoryStartup()", "", 0, "", "", gWarningLevel, "")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		Resume ExitProc
	End Function

	' --------------------------------------------------------------------
	' Comments : SetCallBack method
	'
	' Parameters : callback object
	' Returns : N/A
	' --------------------------------------------------------------------
	Public Overrides Sub SetCallBack(ByRef Obj As Object)

		On Error GoTo ErrHandler

		' Replaces any earlier callback object.
		ClientCallback = Obj

		' Single point of exit for the method.

ExitProc:
		On Error Resume Next
		Exit Sub

		' Entry point for error processing
ErrHandler:
		With gErrObj
			.Add(Err.Number.ToString(), "", "", 0, Today, TimeOfDay, -1, mcMODULE_NAME, "SetCallBack()", "", 0, "", "", gWarningLevel, "")
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		Resume ExitProc
	End Sub

#End Region


End Class
