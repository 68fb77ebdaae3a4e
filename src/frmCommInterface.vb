Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Threading
Imports System.Drawing
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmCommInterface
    Inherits System.Windows.Forms.Form

#Region "Form members"

	Private m_IsInitializing As Boolean = True
	Friend WithEvents UOMCOMTimer As System.Windows.Forms.Timer
	Public Property IsInitializing() As Boolean
	  Get
		Return m_IsInitializing
	  End Get
	  Set(ByVal Value As Boolean)
		m_IsInitializing = Value
	  End Set
	End Property

	Private Shared m_vb6FormDefInstance As frmCommInterface
	Private Shared m_InitializingDefInstance As Boolean

	Public Sub New()
	  MyBase.New()
	  ' Only the first instance can become the shared default, and only when the default is being
	  ' built or when this form is the application's start-up type.
	  If m_vb6FormDefInstance Is Nothing Then
		If m_InitializingDefInstance Then
		  m_vb6FormDefInstance = Me
		Else
		  ' Assembly.EntryPoint can be Nothing when there is no entry point, so any failure here
		  ' is swallowed and the instance simply stays non-default.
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
	  DefInstance.IsInitializing = True
	  InitializeComponent()
	  ' The flag is True only while InitializeComponent runs, so handlers raised by designer
	  ' property assignments can be told apart from user edits.
	  DefInstance.IsInitializing = False
	  ' Registration happens before Form_Initialize_Renamed, so that code already finds this form
	  ' in FormsList.
	  FormsCollection.FormsList.Add(Me)
	  Form_Initialize_Renamed()
	End Sub

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
	  FormsCollection.FormsList.Remove(Me)
	  ' Disposing any instance clears the shared default, not just the instance that set it.
	  m_vb6FormDefInstance = Nothing
	  If Disposing Then
		If components IsNot Nothing Then
		  components.Dispose()
		End If
	  End If
	  MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Public WithEvents cmdConnect As System.Windows.Forms.Button
	Public WithEvents lblConnect As System.Windows.Forms.Label
	Public WithEvents lblNetRing As System.Windows.Forms.Label
	Public WithEvents lblStatus As System.Windows.Forms.Label
	'--- Form level (Private) variable declarations --------------------

	Private m_iStatus As Short

	'------- End form level (Private) variable declarations ------------

	'--- Form level (Public) variable declarations ---------------------
	Public szGUID As String
	'------- End form level (Public) variable declarations -------------
#End Region

#Region "Control character memebers"

	''' <summary>
	''' Besides digits, only these symbols and the letters A and T appear.
	''' </summary>
	Private Const STR_PHONE_CHARS As String = "1234567890#*,;ATA"
	''' <summary>
	''' Uppercase hexadecimal digits only; lowercase a to f are not in the set.
	''' </summary>
	Private Const STR_CODE_CHARS As String = "1234567890ABCDEF"
	''' <summary>
	''' Decimal digits only, with no sign, space or separator.
	''' </summary>
	Private Const STR_PORT_CHARS As String = "1234567890"
#End Region
#Region "TextBox changed () event"
	Public WithEvents tmrNetAnswer As System.Windows.Forms.Timer

#End Region
End Class
