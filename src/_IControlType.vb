Option Strict Off
Option Explicit On
''' <summary>
''' Friend, so only code in this assembly can implement or call this contract.
''' </summary>
Friend Interface _IControlType
	
	Property Name() As String
	
	Property Remote() As Boolean
	
	Property CallbackSet() As Boolean
	
	Property Connected() As Boolean
	'/* If communication is handled across multiple host command strings, then */
	'/* the send and receive messages are passed between the host computer    */
	'/* and device in chunks. These chunks are broken on command boundaries, */
	'/* therefore when a cancel is received the send and/or receive loop must */
	'/* be terminated.  A count of the number of complete commands transfers */
	'/* is displayed on the progress bar.  If a communication is aborted, the */
	'/* communications data members MultiStringComplete, MultiStringLastSend, */
	'/* MultiStringTotal and NumberOfBytesReceived indicate where the        */
	'/* transfer ended.                                                       */
	
	Property AbortPending() As Boolean
	
	Property AbortWorkInProgress() As Boolean
	
	''' <summary>
	''' The form and display flag are passed ByRef, so an implementation may change the caller's own
	''' variables. Callers that omit the form pass Nothing, and implementations must allow that.
	''' </summary>
	Function ControlInitialize(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer
	
	Function ControlDisconnect(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer
	
	Function ControlRinging(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer
	
	Function PortPrep(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer
	
	Function Connect(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer
	
	Function Answer(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer
	
	''' <summary>
	''' ByRef lets an implementation replace the caller's message object, not only change its
	''' contents.
	''' </summary>
	Function SendData(ByRef msg As clsMessage) As Integer
	
	Function DataReceived(ByRef msg As clsMessage) As Integer
	'/* These functions are used to send and receive data.  In addition to    */
	'/* being dependent on the device, Send and Receive logic is dependent   */
	'/* on other user initiated communications.                              */
	
	Function CallFinalizeMethod() As Object
	
End Interface
