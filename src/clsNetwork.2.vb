Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VBA = Microsoft.VisualBasic.Information
Imports VBCore = Microsoft.VisualBasic.Compatibility
Partial Friend Class clsNetwork
	Implements _IControlType

    '-----------------------------------------------------------------------------------
    ' Variables used for Tx->Rx protocol encapsulation
    '-----------------------------------------------------------------------------------

    'Port Initialization --------------------------------------------------------------
    Private Function PortPrep(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.PortPrep
        Dim lRet As Integer

        PortPrep = lRet

    End Function

    Private Function ControlInitialize(Optional ByRef frm As frmCommInterface = Nothing, Optional ByRef bDisplay As Boolean = True) As Integer Implements _IControlType.ControlInitialize
        Dim lRet As Integer


        ControlInitialize = lRet

    End Function

    ReadOnly Property InitStr() As Object
        Get
            ' Fixed value on every call; boxed as Object to match callers that take late-bound
            ' values.
            Return ("LANRAM")
        End Get
    End Property

    ReadOnly Property PingStr() As Object
        Get
            Return ("LOCAL_CONN")
        End Get
    End Property
    Private Property _IControlType_Remote() As Boolean Implements _IControlType.Remote
        Get
            Return (m_bRemote)
        End Get
        Set(ByVal Value As Boolean)
            m_bRemote = Value
        End Set
    End Property
    ''' <summary>
    ''' Only stores the flag; setting it opens or closes nothing on CommControl.
    ''' </summary>
    Private Property _IControlType_Connected() As Boolean Implements _IControlType.Connected
        Get
            Return (m_bConnected)
        End Get
        Set(ByVal Value As Boolean)
            m_bConnected = Value
        End Set
    End Property
    Private Property _IControlType_CallbackSet() As Boolean Implements _IControlType.CallbackSet
        Get
            Return (m_bCallbackSet)
        End Get
        Set(ByVal Value As Boolean)
            m_bCallbackSet = Value
        End Set
    End Property
    ''' <summary>
    ''' Plain flag with no checks; callers set and clear it themselves to request an abort.
    ''' </summary>
    Private Property _IControlType_AbortPending() As Boolean Implements _IControlType.AbortPending
        Get
            Return m_bAbortPending
        End Get
        Set(ByVal Value As Boolean)
            m_bAbortPending = Value
        End Set
    End Property
    Private Property _IControlType_AbortWorkInProgress() As Boolean Implements _IControlType.AbortWorkInProgress
        Get
            Return m_bAbortWorkInProgress
        End Get
        Set(ByVal Value As Boolean)
            m_bAbortWorkInProgress = Value
        End Set
    End Property
    Private Property _IControlType_Name() As String Implements _IControlType.Name
        Get
            ' An empty stored name is never returned; string 1356 from GetMultiString is shown
            ' instead.
            If (m_sName = "") Then
                _IControlType_Name = GetMultiString(1356)
            Else
                _IControlType_Name = m_sName
            End If
        End Get
        Set(ByVal Value As String)
            Name = m_sName
        End Set
    End Property

    Sub New()
        ' All field setup happens in Class_Initialize_Renamed, so every instance is initialized
        ' before any interface member is used.
        Call Class_Initialize_Renamed()
    End Sub

    Function CallFinalizeMethod() As Object Implements _IControlType.CallFinalizeMethod
        ' Finalize runs cleanup now, so the finalizer is suppressed afterward to keep the GC from
        ' running it a second time.
        Call Finalize()
        System.GC.SuppressFinalize(Me)
        Return Nothing
    End Function

End Class
