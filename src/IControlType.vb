' Provides an _IControlType implementation whose call operations hold no logic and whose
' properties only store state. Every Function body is empty, so each Integer method returns 0 and
' CallFinalizeMethod returns Nothing, whatever frm, bDisplay or msg contains. Each of the six
' properties wraps one private field with no checks. Any caller sharing the same instance reads
' back exactly the last value set. No call order is required between the operations and the
' properties.
Imports NET_UCommEz200_LORRATRA.clsCommunication

Friend Class IControlType
    Implements _IControlType
    '
    ' Interface from FC_COMM module
    '

#Region "UDPControl"


    ''' <summary>
    ''' Returns 0 at once; the optional ByRef frm and bDisplay are neither read nor reassigned, so
    ''' callers get them back unchanged.
    ''' </summary>
    Public Function ControlInitialize(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlInitialize

    End Function 'ControlInitialize


    Public Function ControlDisconnect(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlDisconnect

    End Function 'ControlDisconnect

    Public Function ControlRinging(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlRinging

    End Function 'ControlRinging

    ''' <summary>
    ''' Like ControlInitialize, ControlDisconnect and ControlRinging above, PortPrep ends with the
    ''' Integer default of 0.
    ''' </summary>
    Public Function PortPrep(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.PortPrep

    End Function 'PortPrep


#End Region

    ''' <summary>
    ''' Connect and Answer also yield 0 regardless of arguments, so a result check against 0 always
    ''' matches.
    ''' </summary>
    Public Function Connect(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.Connect

    End Function 'Connect

    Public Function Answer(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.Answer


    End Function

    ''' <summary>
    ''' SendData and DataReceived take msg ByRef but leave it untouched and return 0.
    ''' </summary>
    Public Function SendData(ByRef msg As clsMessage) As Integer Implements _IControlType.SendData

    End Function 'SendData

    Public Function DataReceived(ByRef msg As clsMessage) As Integer Implements _IControlType.DataReceived


    End Function 'DataReceived

    ''' <summary>
    ''' Declared As Object with no Return, so callers receive Nothing.
    ''' </summary>
    Public Function CallFinalizeMethod() As Object Implements _IControlType.CallFinalizeMethod


    End Function

    ''' <summary>
    ''' Holds Nothing until Name is first assigned.
    ''' </summary>
    Private Name_MemberVariable As String ' Name
    Public Property Name() As String Implements _IControlType.Name
        Get
            Return Name_MemberVariable
        End Get
        Set(ByVal Value As String)
            ' Property code to validate and set value of property.
            Name_MemberVariable = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts False and holds whatever Remote is last set to.
    ''' </summary>
    Private Remote_MemberVariable As Boolean ' Remote
    Public Property Remote() As Boolean Implements _IControlType.Remote
        Get
            Return Remote_MemberVariable
        End Get
        Set(ByVal Value As Boolean)
            ' Property code to validate and set value of property.
            Remote_MemberVariable = Value
        End Set
    End Property


    Private CallbackSet_MemberVariable As Boolean ' CallBackSet
    Public Property CallbackSet() As Boolean Implements _IControlType.CallbackSet
        Get
            Return CallbackSet_MemberVariable
        End Get
        Set(ByVal Value As Boolean)
            ' Property code to validate and set value of property.
            CallbackSet_MemberVariable = Value
        End Set
    End Property


    ''' <summary>
    ''' Starts False and changes only through the Connected setter; nothing in this class assigns
    ''' it.
    ''' </summary>
    Private Connected_MemberVariable As Boolean ' Connected
    Public Property Connected() As Boolean Implements _IControlType.Connected
        Get
            Return Connected_MemberVariable
        End Get
        Set(ByVal Value As Boolean)
            ' Property code to validate and set value of property.
            Connected_MemberVariable = Value
        End Set
    End Property

    ''' <summary>
    ''' AbortPending and AbortWorkInProgress start False and are independent flags, so setting one
    ''' leaves the other as it was.
    ''' </summary>
    Private AbortPending_MemberVariable As Boolean ' AbortPending
    Public Property AbortPending() As Boolean Implements _IControlType.AbortPending
        Get
            Return AbortPending_MemberVariable
        End Get
        Set(ByVal Value As Boolean)
            ' Property code to validate and set value of property.
            AbortPending_MemberVariable = Value
        End Set
    End Property

    Private AbortWorkInProgress_MemberVariable As Boolean ' AbortWorkInProgress
    Public Property AbortWorkInProgress() As Boolean Implements _IControlType.AbortWorkInProgress
        Get
            Return AbortWorkInProgress_MemberVariable
        End Get
        Set(ByVal Value As Boolean)
            ' Property code to validate and set value of property.
            AbortWorkInProgress_MemberVariable = Value
        End Set
    End Property

End Class
