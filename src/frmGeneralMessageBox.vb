' A dialog that stores the index of the clicked button in vUserResponse and closes, centring
' itself on the primary screen when it loads. DefInstance gives callers one shared form, building
' a fresh one when none exists or the last was disposed. The constructor adopts itself as that
' default only while DefInstance is building it, or when its type declares the assembly's entry
' point.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class frmGeneralMessageBox
	Inherits System.Windows.Forms.Form
	Private Shared m_vb6FormDefInstance As frmGeneralMessageBox
	Private Shared m_InitializingDefInstance As Boolean
	
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			' Set only by DefInstance around its own New call, so this branch adopts exactly the
			' form DefInstance creates.
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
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
	End Sub
	
	Public Shared Property DefInstance() As frmGeneralMessageBox
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmGeneralMessageBox()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmGeneralMessageBox)
			m_vb6FormDefInstance = Value
		End Set
	End Property
	
	Private Sub cmdButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdButton.Click
		' Position of the clicked control in the cmdButton array, e.g. the third button gives 2.
		Dim Index As Short = cmdButton.GetIndex(eventSender)
		vUserResponse = Index
		Me.Close()
	End Sub
	
	Private Sub frmGeneralMessageBox_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		VBLM_SetProperties()
		' Only X and Y are applied, so the zero width and height are ignored; e.g. a 1920-pixel
		' screen and a 400-pixel form give X = 760.
		Me.SetBounds(CInt(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - VB6.PixelsToTwipsX(Me.Width)) / 2)), CInt(VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - VB6.PixelsToTwipsY(Me.Height)) / 2)), 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
	End Sub
	
	Private Sub VBLM_SetProperties()
		' If the string lookup fails, the button keeps its designer caption.
		On Error Resume Next
		cmdButton(0).text = GetMultiString(109)
		On Error GoTo 0
	End Sub
End Class
