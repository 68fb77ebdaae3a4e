Option Explicit On


''' <summary>
''' Holds the connection state flags of one control. Each property only stores or returns its
''' backing field, with no checks or side effects.
''' </summary>
Friend Class IControlType
	Implements _IControlType
	'
	' Interface from FC_COMM module
	'
	
	Private Name_MemberVariable As String
	''' <summary>
	''' Boolean flags start False and Name starts Nothing until a caller sets them.
	''' </summary>
	Private Remote_MemberVariable As Boolean
	Private CallbackSet_MemberVariable As Boolean
	Private Connected_MemberVariable As Boolean
	Private AbortPending_MemberVariable As Boolean
	Private AbortWorkInProgress_MemberVariable As Boolean
	
	Public Property Name() As String Implements _IControlType.Name
		Get
			Name = Name_MemberVariable
		End Get
		Set(ByVal Value As String)
			Name_MemberVariable = Value
		End Set
	End Property
	
	Public Property Remote() As Boolean Implements _IControlType.Remote
		Get
			Remote = Remote_MemberVariable
		End Get
		Set(ByVal Value As Boolean)
			Remote_MemberVariable = Value
		End Set
	End Property
	
	Public Property CallbackSet() As Boolean Implements _IControlType.CallbackSet
		Get
			CallbackSet = CallbackSet_MemberVariable
		End Get
		Set(ByVal Value As Boolean)
			CallbackSet_MemberVariable = Value
		End Set
	End Property
	
	Public Property Connected() As Boolean Implements _IControlType.Connected
		Get
			Connected = Connected_MemberVariable
		End Get
		Set(ByVal Value As Boolean)
			Connected_MemberVariable = Value
		End Set
	End Property
	
	Public Property AbortPending() As Boolean Implements _IControlType.AbortPending
		Get
			AbortPending = AbortPending_MemberVariable
		End Get
		Set(ByVal Value As Boolean)
			AbortPending_MemberVariable = Value
		End Set
	End Property
	
	Public Property AbortWorkInProgress() As Boolean Implements _IControlType.AbortWorkInProgress
		Get
			AbortWorkInProgress = AbortWorkInProgress_MemberVariable
		End Get
		Set(ByVal Value As Boolean)
			AbortWorkInProgress_MemberVariable = Value
		End Set
	End Property
	
	''' <summary>
	''' The connection hooks share one signature. frm is Nothing and bDisplay is True when omitted.
	''' Both are ByRef, so any assignment to them changes the caller's variables.
	''' </summary>
	Public Function ControlInitialize(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlInitialize
		
	End Function
	
	Public Function ControlDisconnect(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlDisconnect
		
	End Function
	
	Public Function ControlRinging(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlRinging
		
	End Function
	
	Public Function PortPrep(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.PortPrep
		
	End Function
	
	Public Function Connect(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.Connect
		
	End Function
	
	Public Function Answer(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.Answer
		
	End Function
	
	''' <summary>
	''' msg is ByRef, so replacing it here replaces the caller's reference.
	''' </summary>
	Public Function SendData(ByRef msg As clsMessage) As Integer Implements _IControlType.SendData
		
	End Function
	
	Public Function DataReceived(ByRef msg As clsMessage) As Integer Implements _IControlType.DataReceived
		
	End Function
	
	''' <summary>
	''' Returns Object rather than Integer, unlike the other hooks.
	''' </summary>
	Public Function CallFinalizeMethod() As Object Implements _IControlType.CallFinalizeMethod
		
	End Function
End Class
