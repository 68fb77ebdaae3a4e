Option Strict Off
Option Explicit On

Friend Class frmDateTime
	Inherits System.Windows.Forms.Form
	
	Private Shared m_vb6FormDefInstance As frmDateTime
	Private Shared m_InitializingDefInstance As Boolean
	
	Const mcMODULE_NAME As String = "frmDateTime"
	
	Dim mDate As Object
	
	Public szGUID As String
	
	Public Sub New()
		MyBase.New()
		FormsCollection.FormsList.Add(Me)
		If m_vb6FormDefInstance Is Nothing Then
			' Set while DefInstance is constructing, so the default exists before the getter
			' assigns it.
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				' EntryPoint is Nothing in a library; the empty Catch leaves no default instance
				' then.
				Try
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		Form_Initialize_Renamed()
		AddHandler Me.Closed, AddressOf frmDateTime_Closed
		AddHandler Me.Load, AddressOf frmDateTime_Load
		AddHandler Timer1.Tick, AddressOf Timer1_Tick
		AddHandler cmdOK.Click, AddressOf cmdOK_Click
		AddHandler cmdGetCurrentDateTimeFromPanel.Click, AddressOf cmdGetCurrentDateTimeFromPanel_Click
	End Sub
	
	Public Shared Property DefInstance() As frmDateTime
		Get
			' A disposed default instance is replaced, so the first access after the form closes
			' builds a new one.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmDateTime()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmDateTime)
			m_vb6FormDefInstance = Value
		End Set
	End Property
	
	''' <summary>
	''' Hiding keeps the form undisposed, so DefInstance returns this same instance later.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		'Hide current dialog from view
		
		Me.Hide()
		
	End Sub
	
	Private Sub Form_Initialize_Renamed()
		
		AddGUIDObject(Me)
		
	End Sub
End Class
