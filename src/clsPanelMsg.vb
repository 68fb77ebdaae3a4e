' Holds one panel message: private fields for the frame's header, length, application id, command,
' reserved bytes and checksum, plus public routing, retry and timing settings that the constructor
' fills with defaults.
Partial Friend Class clsPanelMsg

	Private Const mcMODULE_NAME As String = "clsPanelMsg"

	Private MsgHeader As Byte
	Private MsgLengthLo As Short
	Private MsgLengthHi As Byte
	Private MsgAppId As Byte
	''' <summary>
	''' VB array bounds are inclusive, so (7) gives eight reserved bytes and (3) below gives four.
	''' </summary>
	Private MsgReserve8(7) As Byte
	Private MsgCommand As Byte
	Private MsgReserve4(3) As Byte
	Private MsgChksumHi As Byte
	Private MsgChksumLo As Byte
	Private MsgLength As Byte

	Public MsgParams As Object
	Public szGUID As String
	Public MsgType As modGlobals.eMsgType
	Public Name As String
	Public Timestamp As Date
	Public Description As String
	Public Priority As Short
	Public Abort As Boolean
	Public Auto_Renamed As Boolean
	Public parent As Object
	Public OutputData As Object
	Public CallBackFlag As Boolean
	Public RetryCount As Short
	Public RetryMax As Short
	Public TimeOut As Short
	''' <summary>
	''' The frame as first built, so a retry can send it again unchanged.
	''' </summary>
	Public OutputBuffer As Object

	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub

	Private Sub Class_Initialize_Renamed()
		Timestamp = Now
		Priority = 1
		RetryMax = 3
		TimeOut = 10
		MsgType = modGlobals.eMsgType.mtSDI
		' Upper bound 1 makes a two-slot parameter array, indices 0 and 1.
		MsgParams = New Object(1) {}
	End Sub
End Class
