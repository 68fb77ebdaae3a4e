Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmPanelSyncro
	Inherits System.Windows.Forms.Form
	
	'===============================================================================
	' frmPanelSyncro.frm - compares PIU file and RPS info
	'===============================================================================
	
	Public Sub New()
		MyBase.New()
		' Only an instance built by DefInstance, or the entry point form, becomes the shared
		' default.
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				' EntryPoint is Nothing for an assembly without one; the empty Catch absorbs that.
				Try
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		InitializeComponent()
		Form_Initialize_Renamed()
		AddHandler MyBase.Closed, AddressOf frmPanelSyncro_Closed
		AddHandler cmdOK.Click, AddressOf cmdOK_Click
		AddHandler cmdCancel.Click, AddressOf cmdCancel_Click
	End Sub

#Region "Upgrade Support"
	Public Shared Property DefInstance() As frmPanelSyncro
		Get
			' A closed form is disposed and cannot be shown again, so a fresh one replaces it.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = true
				m_vb6FormDefInstance = New frmPanelSyncro()
				m_InitializingDefInstance = false
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
	
	Private Sub Form_Initialize_Renamed()
		AddGUIDObject(Me)
	End Sub
	
	Private Sub frmPanelSyncro_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim new_font As New RPSFont.clsFont
        new_font.SetFont(Me.Controls)

		
		VBLM_SetProperties()
		
		Me.Icon = New System.Drawing.Icon(App_Icon)

		' Centres on the primary screen, replacing the designer location; only X and Y apply, so
		' the zero sizes are ignored. A 1920-pixel screen and 320-pixel form give X = 800.
		Me.SetBounds(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - VB6.PixelsToTwipsX(Me.Width)) / 2), VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - VB6.PixelsToTwipsY(Me.Height)) / 2), 0, 0, System.Windows.Forms.BoundsSpecified.X Or System.Windows.Forms.BoundsSpecified.Y)
		
		m_iStatus = 1
		
	End Sub
End Class
