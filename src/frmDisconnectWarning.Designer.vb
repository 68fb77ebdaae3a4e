Partial Class frmDisconnectWarning
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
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
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents cmdMoreInfo As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents lblMoreInfo As System.Windows.Forms.Label
	Public WithEvents Image1 As System.Windows.Forms.PictureBox
	Public WithEvents lblWarning As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDisconnectWarning))
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.ToolTip1.Active = True
		Me.cmdMoreInfo = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.lblMoreInfo = New System.Windows.Forms.Label()
		Me.Image1 = New System.Windows.Forms.PictureBox()
		Me.lblWarning = New System.Windows.Forms.Label()
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Text = "Warning:"
		Me.ClientSize = New System.Drawing.Size(491, 224)
		Me.Location = New System.Drawing.Point(187, 235)
		Me.ControlBox = False
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.ShowInTaskbar = False
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Enabled = True
		Me.KeyPreview = False
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.HelpButton = False
		Me.WindowState = System.Windows.Forms.FormWindowState.Normal
		Me.Name = "frmDisconnectWarning"
		Me.cmdMoreInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.cmdMoreInfo.Text = "More &Info >>"
		Me.cmdMoreInfo.Enabled = False
		Me.cmdMoreInfo.Size = New System.Drawing.Size(90, 24)
		Me.cmdMoreInfo.Location = New System.Drawing.Point(392, 40)
		Me.cmdMoreInfo.TabIndex = 2
		Me.cmdMoreInfo.Visible = False
		Me.cmdMoreInfo.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdMoreInfo.BackColor = System.Drawing.SystemColors.Control
		Me.cmdMoreInfo.CausesValidation = True
		Me.cmdMoreInfo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdMoreInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdMoreInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdMoreInfo.TabStop = True
		Me.cmdMoreInfo.Name = "cmdMoreInfo"
		Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.Size = New System.Drawing.Size(90, 24)
		Me.cmdOK.Location = New System.Drawing.Point(392, 8)
		Me.cmdOK.TabIndex = 1
		Me.cmdOK.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.CausesValidation = True
		Me.cmdOK.Enabled = True
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.TabStop = True
		Me.cmdOK.Name = "cmdOK"
		Me.lblMoreInfo.Text = "WARNING"
		Me.lblMoreInfo.ForeColor = System.Drawing.Color.Blue
		Me.lblMoreInfo.Size = New System.Drawing.Size(473, 131)
		Me.lblMoreInfo.Location = New System.Drawing.Point(8, 77)
		Me.lblMoreInfo.TabIndex = 3
		Me.lblMoreInfo.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMoreInfo.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.lblMoreInfo.BackColor = System.Drawing.SystemColors.Control
		Me.lblMoreInfo.Enabled = True
		Me.lblMoreInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblMoreInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblMoreInfo.UseMnemonic = True
		Me.lblMoreInfo.Visible = True
		Me.lblMoreInfo.AutoSize = False
		Me.lblMoreInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblMoreInfo.Name = "lblMoreInfo"
		Me.Image1.Size = New System.Drawing.Size(47, 47)
		Me.Image1.Location = New System.Drawing.Point(7, 14)
		Me.Image1.Image = CType(resources.GetObject("Image1.Image"), System.Drawing.Image)
		Me.Image1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.Image1.Enabled = True
		Me.Image1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Image1.Visible = True
		Me.Image1.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.Image1.Name = "Image1"
		Me.lblWarning.Text = "WARNING"
		Me.lblWarning.Size = New System.Drawing.Size(326, 69)
		Me.lblWarning.Location = New System.Drawing.Point(59, 2)
		Me.lblWarning.TabIndex = 0
		Me.lblWarning.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.lblWarning.BackColor = System.Drawing.SystemColors.Control
		Me.lblWarning.Enabled = True
		Me.lblWarning.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblWarning.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblWarning.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblWarning.UseMnemonic = True
		Me.lblWarning.Visible = True
		Me.lblWarning.AutoSize = False
		Me.lblWarning.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.lblWarning.Name = "lblWarning"
		Me.Controls.Add(cmdMoreInfo)
		Me.Controls.Add(cmdOK)
		Me.Controls.Add(lblMoreInfo)
		Me.Controls.Add(Image1)
		Me.Controls.Add(lblWarning)
	End Sub
#End Region
End Class
