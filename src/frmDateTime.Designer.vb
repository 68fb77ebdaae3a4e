Option Strict Off
Option Explicit On
Partial Friend Class frmDateTime
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		FormsCollection.FormsList.Remove(Me) 
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdGetCurrentDateTimeFromPanel As System.Windows.Forms.Button
	Public WithEvents lblCurrentTime As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents lblCurrentDate As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents fraCurrent As System.Windows.Forms.GroupBox
	Public WithEvents Calendar1 As Calendar
	Public WithEvents txtCurrentSystemTime As System.Windows.Forms.TextBox
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents fraSystemDateTime As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDateTime))
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.ToolTip1.Active = True
		Me.Timer1 = New System.Windows.Forms.Timer(components)
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.fraCurrent = New System.Windows.Forms.GroupBox
		Me.cmdGetCurrentDateTimeFromPanel = New System.Windows.Forms.Button
		Me.lblCurrentTime = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.lblCurrentDate = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.fraSystemDateTime = New System.Windows.Forms.GroupBox
		Me.Calendar1 = New Calendar
		Me.txtCurrentSystemTime = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label4 = New System.Windows.Forms.Label
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Text = "Set Panel Date/Time"
		Me.ClientSize = New System.Drawing.Size(532, 302)
		Me.Location = New System.Drawing.Point(242, 172)
		Me.Icon = CType(resources.GetObject("frmDateTime.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.ShowInTaskbar = False
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ControlBox = True
		Me.Enabled = True
		Me.KeyPreview = False
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.HelpButton = False
		Me.WindowState = System.Windows.Forms.FormWindowState.Normal
		Me.Name = "frmDateTime"
		Me.Timer1.Interval = 1000
		Me.Timer1.Enabled = True
		Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.cmdCancel.Text = "Cancel"
		Me.CancelButton = Me.cmdCancel
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.Size = New System.Drawing.Size(121, 25)
		Me.cmdCancel.Location = New System.Drawing.Point(390, 267)
		Me.cmdCancel.TabIndex = 3
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.CausesValidation = True
		Me.cmdCancel.Enabled = True
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.TabStop = True
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.cmdOK.Text = "Update Panel"
		Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.Size = New System.Drawing.Size(121, 25)
		Me.cmdOK.Location = New System.Drawing.Point(390, 234)
		Me.cmdOK.TabIndex = 1
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.CausesValidation = True
		Me.cmdOK.Enabled = True
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.TabStop = True
		Me.cmdOK.Name = "cmdOK"
		Me.fraCurrent.BackColor = System.Drawing.SystemColors.InactiveBorder
		Me.fraCurrent.Text = "Last Requested"
		Me.fraCurrent.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraCurrent.ForeColor = System.Drawing.Color.Black
		Me.fraCurrent.Size = New System.Drawing.Size(177, 137)
		Me.fraCurrent.Location = New System.Drawing.Point(336, 16)
		Me.fraCurrent.TabIndex = 2
		Me.fraCurrent.Enabled = True
		Me.fraCurrent.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraCurrent.Visible = True
		Me.fraCurrent.Name = "fraCurrent"
		Me.cmdGetCurrentDateTimeFromPanel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.cmdGetCurrentDateTimeFromPanel.Text = "Get Current"
		Me.cmdGetCurrentDateTimeFromPanel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdGetCurrentDateTimeFromPanel.Size = New System.Drawing.Size(137, 25)
		Me.cmdGetCurrentDateTimeFromPanel.Location = New System.Drawing.Point(16, 104)
		Me.cmdGetCurrentDateTimeFromPanel.TabIndex = 0
		Me.cmdGetCurrentDateTimeFromPanel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdGetCurrentDateTimeFromPanel.CausesValidation = True
		Me.cmdGetCurrentDateTimeFromPanel.Enabled = True
		Me.cmdGetCurrentDateTimeFromPanel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdGetCurrentDateTimeFromPanel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdGetCurrentDateTimeFromPanel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdGetCurrentDateTimeFromPanel.TabStop = True
		Me.cmdGetCurrentDateTimeFromPanel.Name = "cmdGetCurrentDateTimeFromPanel"
		Me.lblCurrentTime.Text = "current time"
		Me.lblCurrentTime.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCurrentTime.ForeColor = System.Drawing.Color.Blue
		Me.lblCurrentTime.Size = New System.Drawing.Size(73, 17)
		Me.lblCurrentTime.Location = New System.Drawing.Point(88, 72)
		Me.lblCurrentTime.TabIndex = 7
		Me.lblCurrentTime.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.lblCurrentTime.BackColor = System.Drawing.SystemColors.Control
		Me.lblCurrentTime.Enabled = True
		Me.lblCurrentTime.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCurrentTime.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCurrentTime.UseMnemonic = True
		Me.lblCurrentTime.Visible = True
		Me.lblCurrentTime.AutoSize = False
		Me.lblCurrentTime.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.lblCurrentTime.Name = "lblCurrentTime"
		Me.Label3.Text = "Panel Time:"
		Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.Size = New System.Drawing.Size(73, 25)
		Me.Label3.Location = New System.Drawing.Point(16, 72)
		Me.Label3.TabIndex = 6
		Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Enabled = True
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.UseMnemonic = True
		Me.Label3.Visible = True
		Me.Label3.AutoSize = False
		Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.Label3.Name = "Label3"
		Me.lblCurrentDate.Text = "current date"
		Me.lblCurrentDate.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCurrentDate.ForeColor = System.Drawing.Color.Blue
		Me.lblCurrentDate.Size = New System.Drawing.Size(81, 17)
		Me.lblCurrentDate.Location = New System.Drawing.Point(88, 32)
		Me.lblCurrentDate.TabIndex = 5
		Me.lblCurrentDate.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.lblCurrentDate.BackColor = System.Drawing.SystemColors.Control
		Me.lblCurrentDate.Enabled = True
		Me.lblCurrentDate.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCurrentDate.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCurrentDate.UseMnemonic = True
		Me.lblCurrentDate.Visible = True
		Me.lblCurrentDate.AutoSize = False
		Me.lblCurrentDate.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.lblCurrentDate.Name = "lblCurrentDate"
		Me.Label1.Text = "Panel Date:"
		Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.Size = New System.Drawing.Size(65, 33)
		Me.Label1.Location = New System.Drawing.Point(16, 32)
		Me.Label1.TabIndex = 4
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Enabled = True
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.UseMnemonic = True
		Me.Label1.Visible = True
		Me.Label1.AutoSize = False
		Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.Label1.Name = "Label1"
		Me.fraSystemDateTime.Text = "System Date/Time"
		Me.fraSystemDateTime.Size = New System.Drawing.Size(313, 265)
		Me.fraSystemDateTime.Location = New System.Drawing.Point(8, 16)
		Me.fraSystemDateTime.TabIndex = 8
		Me.fraSystemDateTime.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraSystemDateTime.BackColor = System.Drawing.SystemColors.Control
		Me.fraSystemDateTime.Enabled = True
		Me.fraSystemDateTime.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraSystemDateTime.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraSystemDateTime.Visible = True
		Me.fraSystemDateTime.Name = "fraSystemDateTime"
		Me.Calendar1.Size = New System.Drawing.Size(273, 193)
		Me.Calendar1.Location = New System.Drawing.Point(8, 24)
		Me.Calendar1.TabIndex = 11
		Me.Calendar1.Name = "Calendar1"
		Me.txtCurrentSystemTime.AutoSize = False
		Me.txtCurrentSystemTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		Me.txtCurrentSystemTime.Enabled = False
		Me.txtCurrentSystemTime.Size = New System.Drawing.Size(129, 25)
		Me.txtCurrentSystemTime.Location = New System.Drawing.Point(128, 224)
		Me.txtCurrentSystemTime.ReadOnly = True
		Me.txtCurrentSystemTime.TabIndex = 10
		Me.txtCurrentSystemTime.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtCurrentSystemTime.AcceptsReturn = True
		Me.txtCurrentSystemTime.BackColor = System.Drawing.SystemColors.Window
		Me.txtCurrentSystemTime.CausesValidation = True
		Me.txtCurrentSystemTime.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtCurrentSystemTime.HideSelection = True
		Me.txtCurrentSystemTime.MaxLength = 0
		Me.txtCurrentSystemTime.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtCurrentSystemTime.MultiLine = False
		Me.txtCurrentSystemTime.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtCurrentSystemTime.ScrollBars = System.Windows.Forms.ScrollBars.None
		Me.txtCurrentSystemTime.TabStop = True
		Me.txtCurrentSystemTime.Visible = True
		Me.txtCurrentSystemTime.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.txtCurrentSystemTime.Name = "txtCurrentSystemTime"
		Me.Label2.Text = "System Date/Time"
		Me.Label2.Size = New System.Drawing.Size(145, 25)
		Me.Label2.Location = New System.Drawing.Point(8, 0)
		Me.Label2.TabIndex = 12
		Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Enabled = True
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.UseMnemonic = True
		Me.Label2.Visible = True
		Me.Label2.AutoSize = False
		Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.Label2.Name = "Label2"
		Me.Label4.Text = "Current Time:"
		Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label4.Size = New System.Drawing.Size(97, 33)
		Me.Label4.Location = New System.Drawing.Point(24, 224)
		Me.Label4.TabIndex = 9
		Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.Label4.BackColor = System.Drawing.SystemColors.Control
		Me.Label4.Enabled = True
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.UseMnemonic = True
		Me.Label4.Visible = True
		Me.Label4.AutoSize = False
		Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.Label4.Name = "Label4"
		Me.Controls.Add(cmdCancel)
		Me.Controls.Add(cmdOK)
		Me.Controls.Add(fraCurrent)
		Me.Controls.Add(fraSystemDateTime)
		Me.fraCurrent.Controls.Add(cmdGetCurrentDateTimeFromPanel)
		Me.fraCurrent.Controls.Add(lblCurrentTime)
		Me.fraCurrent.Controls.Add(Label3)
		Me.fraCurrent.Controls.Add(lblCurrentDate)
		Me.fraCurrent.Controls.Add(Label1)
		Me.fraSystemDateTime.Controls.Add(Calendar1)
		Me.fraSystemDateTime.Controls.Add(txtCurrentSystemTime)
		Me.fraSystemDateTime.Controls.Add(Label2)
		Me.fraSystemDateTime.Controls.Add(Label4)
	End Sub
#End Region 

End Class
