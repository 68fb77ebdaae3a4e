Option Strict Off
Option Explicit On

''' <summary>
''' Command codes of the panel protocol: byte 14 of a request names the command, byte 14 of a
''' reply is cmdAck or cmdNAK.
''' </summary>
Module modFunctions

	Public Enum ECommands As Byte
		cmdGetChallenge = &H10
		cmdEstablishConnection = &H11
		cmdPasscode = &H12
		cmdGetVerInfo = &H13
		cmdAuthenticated = &H14
		cmdDSTStatus = &H15
		cmdGetPanelMinUTC = &H16
		cmdPutPanelMinUTC = &H17
		cmdReqPanelDate = &H18
		cmdChangePanelDate = &H19
		cmdReqTotalCRC = &H1A
		cmdGetChksmsTmp = &H1B
		cmdGetWirelessData = &H1C
		cmdReqCBlock = &H1D
		cmdWriteCBlock = &H1E
		cmdArm = &H1F
		cmdReqHistory = &H20
		cmdReqStatus = &H21
		cmdTestComm = &H22
		cmdWait = &H23
		cmdNull = &H24
		cmdNotify = &H25
		cmdEndSession = &H26
		cmdAck = &H41
		cmdNAK = &H4E
	End Enum

End Module
