Option Strict Off
Option Explicit On

''' <summary>
''' One message through the queue: the request or reply name, its bytes, the clsPanelMsg that
''' built it (ClientGUID) and the form that owns it and gets the reply (OwnerGUID, OwnerName).
''' </summary>
Friend Class clsMessage
	Public Name As String
	Public Data As Object
	Public ClientGUID As String
	Public OwnerGUID As String
	Public OwnerName As String
End Class
