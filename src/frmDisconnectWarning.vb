' A modal warning dialog that shows a prompt and keeps optional detail text behind a toggle
' button. Display fills the labels and title, collapses the form, then blocks in ShowDialog until
' OK hides the dialog. Load localizes the captions and centers the form before it appears.
' DefInstance supplies one shared instance and builds a new one after disposal.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmDisconnectWarning
	Inherits System.Windows.Forms.Form
	Private Const mcMODULE_NAME As String = "frmDisconnectWarning"

	Public Sub Display(ByVal Prompt As String, Optional ByRef MoreInfo As String = "", Optional ByRef Title As String = "Warning:")
		On Error GoTo HandlerForDisplay
		lblWarning.Text = Prompt
		lblMoreInfo.Text = MoreInfo
		Text = Title
		
		' Each call opens collapsed, with the detail label hidden and the form at its short
		' height.
		lblMoreInfo.Visible = False
		Height = VB6.TwipsToPixelsY(1500)
		
		ShowDialog()
		
		' Errors from Close are ignored so that Display returns normally once the dialog is
		' dismissed.
		On Error Resume Next
		Close()
		Exit Sub
		
HandlerForDisplay: 
		With gErrObj
			.Add(Err.Number.ToString, , , , Today, TimeOfDay, -1, mcMODULE_NAME, "Display", , 0, , , gWarningLevel)
			.AddlText = ""
			.LogError()
			.Clear()
		End With
		' The error is logged and execution resumes at the next statement, so a failed step does
		' not stop the dialog from showing.
		Resume Next
		Resume
		
	End Sub
	
	Private Sub cmdMoreInfo_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdMoreInfo.Click
		On Error Resume Next
		' The 3739-twip height makes room for the detail label, and 1500 twips matches the
		' collapsed size that Display sets.
		lblMoreInfo.Visible = Not lblMoreInfo.Visible
		
		If lblMoreInfo.Visible Then
			Height = VB6.TwipsToPixelsY(3739)
			cmdMoreInfo.Text = GetMultiString(266)
		Else
			Height = VB6.TwipsToPixelsY(1500)
			cmdMoreInfo.Text = GetMultiString(264)
		End If
		
	End Sub
	
	
	Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click
		' Hiding ends ShowDialog and leaves closing to Display.
		Me.Hide()
	End Sub
	
	
	''' <summary>
	''' Centering sets only X and Y: a 1024-pixel screen and a 300-pixel form give x = 362.
	''' </summary>
	Private Sub frmDisconnectWarning_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
		' Replaces the designer captions, and the default title, with localized strings. A failed
		' lookup keeps the designer text.
		VBLM_SetProperties()
		'Center the form
		Me.SetBounds(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - VB6.PixelsToTwipsX(Me.Width)) / 2), VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - VB6.PixelsToTwipsY(Me.Height)) / 2), 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
	End Sub
	
	
	Private Sub VBLM_SetProperties()
		On Error Resume Next
		
		' Only the default title is localized; a title passed to Display stays.
		If Me.Text = "Warning:" Then Me.Text = GetMultiString(263)
		cmdMoreInfo.Text = GetMultiString(264)
		cmdOK.Text = GetMultiString(124)
		On Error GoTo 0
		
	End Sub
	
#Region "Windows Form Designer generated code "
	Private Shared m_vb6FormDefInstance As frmDisconnectWarning
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As frmDisconnectWarning
		Get
			' A disposed instance is replaced rather than reused.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmDisconnectWarning()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmDisconnectWarning)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
End Class
