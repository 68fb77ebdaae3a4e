<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmCommInterface
#Region "Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Friend WithEvents UComm As AxMSCommLib.AxMSComm
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCommInterface))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtPassCode = New System.Windows.Forms.TextBox
        Me.cmdModemdial = New System.Windows.Forms.Button
        Me.cmdTestPanel = New System.Windows.Forms.Button
        Me.cmdTestNetwork = New System.Windows.Forms.Button
        Me.txtRemotePort = New System.Windows.Forms.TextBox
        Me.cmbBaudRate = New System.Windows.Forms.ComboBox
        Me.cmbConnect = New System.Windows.Forms.ComboBox
        Me.txtInitString = New System.Windows.Forms.TextBox
        Me.txtRemoteHost = New System.Windows.Forms.TextBox
        Me.cmdAnswer = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdConnect = New System.Windows.Forms.Button
        Me.txtDataPhone = New System.Windows.Forms.TextBox
        Me.txtComPort = New System.Windows.Forms.TextBox
        Me.txtVoicePhone = New System.Windows.Forms.TextBox
        Me.txtPad = New System.Windows.Forms.TextBox
        Me.lblPassCode = New System.Windows.Forms.Label
        Me.lblRemotePort = New System.Windows.Forms.Label
        Me.lblComPort = New System.Windows.Forms.Label
        Me.lblBaudRate = New System.Windows.Forms.Label
        Me.lblConnect = New System.Windows.Forms.Label
        Me.lblNetRing = New System.Windows.Forms.Label
        Me.lblInitString = New System.Windows.Forms.Label
        Me.lblRemoteHost = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblPanelPhone = New System.Windows.Forms.Label
        Me.lblVoicePhone = New System.Windows.Forms.Label
        Me.tmrNetAnswer = New System.Windows.Forms.Timer(Me.components)
        Me.UOMCOMTimer = New System.Windows.Forms.Timer(Me.components)
        Me.UComm = New AxMSCommLib.AxMSComm
        CType(Me.UComm, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtPassCode
        '
        Me.txtPassCode.AcceptsReturn = True
        Me.txtPassCode.BackColor = System.Drawing.SystemColors.Window
        Me.txtPassCode.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPassCode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPassCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPassCode.Location = New System.Drawing.Point(104, 42)
        Me.txtPassCode.MaxLength = 6
        Me.txtPassCode.Name = "txtPassCode"
        Me.txtPassCode.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPassCode.Size = New System.Drawing.Size(110, 20)
        Me.txtPassCode.TabIndex = 25
        '
        'cmdModemdial
        '
        Me.cmdModemdial.BackColor = System.Drawing.SystemColors.Control
        Me.cmdModemdial.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdModemdial.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdModemdial.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdModemdial.Location = New System.Drawing.Point(266, 264)
        Me.cmdModemdial.Name = "cmdModemdial"
        Me.cmdModemdial.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdModemdial.Size = New System.Drawing.Size(87, 25)
        Me.cmdModemdial.TabIndex = 24
        Me.cmdModemdial.Text = "Modem"
        Me.cmdModemdial.UseVisualStyleBackColor = False
        '
        'cmdTestPanel
        '
        Me.cmdTestPanel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdTestPanel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdTestPanel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTestPanel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdTestPanel.Location = New System.Drawing.Point(266, 72)
        Me.cmdTestPanel.Name = "cmdTestPanel"
        Me.cmdTestPanel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdTestPanel.Size = New System.Drawing.Size(87, 25)
        Me.cmdTestPanel.TabIndex = 23
        Me.cmdTestPanel.Text = "&Panel Test"
        Me.cmdTestPanel.UseVisualStyleBackColor = False
        '
        'cmdTestNetwork
        '
        Me.cmdTestNetwork.BackColor = System.Drawing.SystemColors.Control
        Me.cmdTestNetwork.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdTestNetwork.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTestNetwork.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdTestNetwork.Location = New System.Drawing.Point(266, 40)
        Me.cmdTestNetwork.Name = "cmdTestNetwork"
        Me.cmdTestNetwork.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdTestNetwork.Size = New System.Drawing.Size(87, 25)
        Me.cmdTestNetwork.TabIndex = 22
        Me.cmdTestNetwork.Text = "&Network Test"
        Me.cmdTestNetwork.UseVisualStyleBackColor = False
        Me.cmdTestNetwork.Visible = False
        '
        'txtRemotePort
        '
        Me.txtRemotePort.AcceptsReturn = True
        Me.txtRemotePort.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.txtRemotePort.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRemotePort.Enabled = False
        Me.txtRemotePort.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRemotePort.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRemotePort.Location = New System.Drawing.Point(104, 106)
        Me.txtRemotePort.MaxLength = 0
        Me.txtRemotePort.Name = "txtRemotePort"
        Me.txtRemotePort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRemotePort.Size = New System.Drawing.Size(40, 20)
        Me.txtRemotePort.TabIndex = 9
        Me.txtRemotePort.Visible = False
        '
        'cmbBaudRate
        '
        Me.cmbBaudRate.BackColor = System.Drawing.SystemColors.Window
        Me.cmbBaudRate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBaudRate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbBaudRate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbBaudRate.Location = New System.Drawing.Point(291, 107)
        Me.cmbBaudRate.Name = "cmbBaudRate"
        Me.cmbBaudRate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbBaudRate.Size = New System.Drawing.Size(62, 22)
        Me.cmbBaudRate.TabIndex = 13
        Me.cmbBaudRate.Visible = False
        '
        'cmbConnect
        '
        Me.cmbConnect.BackColor = System.Drawing.SystemColors.Window
        Me.cmbConnect.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbConnect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbConnect.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbConnect.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbConnect.Location = New System.Drawing.Point(104, 8)
        Me.cmbConnect.Name = "cmbConnect"
        Me.cmbConnect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbConnect.Size = New System.Drawing.Size(182, 22)
        Me.cmbConnect.TabIndex = 1
        '
        'txtInitString
        '
        Me.txtInitString.AcceptsReturn = True
        Me.txtInitString.BackColor = System.Drawing.SystemColors.Window
        Me.txtInitString.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtInitString.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInitString.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtInitString.Location = New System.Drawing.Point(104, 138)
        Me.txtInitString.MaxLength = 0
        Me.txtInitString.Name = "txtInitString"
        Me.txtInitString.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtInitString.Size = New System.Drawing.Size(250, 20)
        Me.txtInitString.TabIndex = 15
        Me.txtInitString.Visible = False
        '
        'txtRemoteHost
        '
        Me.txtRemoteHost.AcceptsReturn = True
        Me.txtRemoteHost.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.txtRemoteHost.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRemoteHost.Enabled = False
        Me.txtRemoteHost.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRemoteHost.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRemoteHost.Location = New System.Drawing.Point(104, 74)
        Me.txtRemoteHost.MaxLength = 0
        Me.txtRemoteHost.Name = "txtRemoteHost"
        Me.txtRemoteHost.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRemoteHost.Size = New System.Drawing.Size(110, 20)
        Me.txtRemoteHost.TabIndex = 3
        Me.txtRemoteHost.Visible = False
        '
        'cmdAnswer
        '
        Me.cmdAnswer.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAnswer.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAnswer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAnswer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAnswer.Location = New System.Drawing.Point(266, 240)
        Me.cmdAnswer.Name = "cmdAnswer"
        Me.cmdAnswer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAnswer.Size = New System.Drawing.Size(87, 25)
        Me.cmdAnswer.TabIndex = 20
        Me.cmdAnswer.Text = "Answer P&hone"
        Me.cmdAnswer.UseVisualStyleBackColor = False
        Me.cmdAnswer.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(266, 210)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(87, 25)
        Me.cmdCancel.TabIndex = 21
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdConnect
        '
        Me.cmdConnect.BackColor = System.Drawing.SystemColors.Control
        Me.cmdConnect.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdConnect.Enabled = False
        Me.cmdConnect.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdConnect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConnect.Location = New System.Drawing.Point(266, 173)
        Me.cmdConnect.Name = "cmdConnect"
        Me.cmdConnect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdConnect.Size = New System.Drawing.Size(87, 25)
        Me.cmdConnect.TabIndex = 19
        Me.cmdConnect.Text = "C&onnect"
        Me.cmdConnect.UseVisualStyleBackColor = False
        '
        'txtDataPhone
        '
        Me.txtDataPhone.AcceptsReturn = True
        Me.txtDataPhone.BackColor = System.Drawing.SystemColors.Window
        Me.txtDataPhone.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDataPhone.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataPhone.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDataPhone.Location = New System.Drawing.Point(104, 75)
        Me.txtDataPhone.MaxLength = 0
        Me.txtDataPhone.Name = "txtDataPhone"
        Me.txtDataPhone.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDataPhone.Size = New System.Drawing.Size(110, 20)
        Me.txtDataPhone.TabIndex = 5
        Me.txtDataPhone.Visible = False
        '
        'txtComPort
        '
        Me.txtComPort.AcceptsReturn = True
        Me.txtComPort.BackColor = System.Drawing.SystemColors.Window
        Me.txtComPort.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtComPort.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComPort.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtComPort.Location = New System.Drawing.Point(104, 106)
        Me.txtComPort.MaxLength = 2
        Me.txtComPort.Name = "txtComPort"
        Me.txtComPort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtComPort.Size = New System.Drawing.Size(40, 20)
        Me.txtComPort.TabIndex = 11
        Me.txtComPort.Visible = False
        '
        'txtVoicePhone
        '
        Me.txtVoicePhone.AcceptsReturn = True
        Me.txtVoicePhone.BackColor = System.Drawing.SystemColors.Window
        Me.txtVoicePhone.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtVoicePhone.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVoicePhone.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtVoicePhone.Location = New System.Drawing.Point(104, 75)
        Me.txtVoicePhone.MaxLength = 0
        Me.txtVoicePhone.Name = "txtVoicePhone"
        Me.txtVoicePhone.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtVoicePhone.Size = New System.Drawing.Size(110, 20)
        Me.txtVoicePhone.TabIndex = 7
        Me.txtVoicePhone.Visible = False
        '
        'txtPad
        '
        Me.txtPad.AcceptsReturn = True
        Me.txtPad.BackColor = System.Drawing.SystemColors.Menu
        Me.txtPad.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPad.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPad.ForeColor = System.Drawing.Color.Blue
        Me.txtPad.Location = New System.Drawing.Point(15, 173)
        Me.txtPad.MaxLength = 0
        Me.txtPad.Multiline = True
        Me.txtPad.Name = "txtPad"
        Me.txtPad.ReadOnly = True
        Me.txtPad.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPad.Size = New System.Drawing.Size(240, 81)
        Me.txtPad.TabIndex = 17
        Me.txtPad.TabStop = False
        '
        'lblPassCode
        '
        Me.lblPassCode.BackColor = System.Drawing.SystemColors.Control
        Me.lblPassCode.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassCode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassCode.Location = New System.Drawing.Point(6, 42)
        Me.lblPassCode.Name = "lblPassCode"
        Me.lblPassCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPassCode.Size = New System.Drawing.Size(96, 33)
        Me.lblPassCode.TabIndex = 26
        Me.lblPassCode.Text = "Codice di accesso &RPS"
        Me.lblPassCode.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblRemotePort
        '
        Me.lblRemotePort.BackColor = System.Drawing.SystemColors.Control
        Me.lblRemotePort.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRemotePort.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRemotePort.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRemotePort.Location = New System.Drawing.Point(-2, 106)
        Me.lblRemotePort.Name = "lblRemotePort"
        Me.lblRemotePort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRemotePort.Size = New System.Drawing.Size(104, 35)
        Me.lblRemotePort.TabIndex = 8
        Me.lblRemotePort.Text = "Pane&l Port Number:"
        Me.lblRemotePort.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblRemotePort.Visible = False
        '
        'lblComPort
        '
        Me.lblComPort.BackColor = System.Drawing.SystemColors.Control
        Me.lblComPort.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblComPort.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComPort.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblComPort.Location = New System.Drawing.Point(5, 106)
        Me.lblComPort.Name = "lblComPort"
        Me.lblComPort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblComPort.Size = New System.Drawing.Size(97, 32)
        Me.lblComPort.TabIndex = 10
        Me.lblComPort.Text = "Co&m Port:"
        Me.lblComPort.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblComPort.Visible = False
        '
        'lblBaudRate
        '
        Me.lblBaudRate.BackColor = System.Drawing.SystemColors.Control
        Me.lblBaudRate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBaudRate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBaudRate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBaudRate.Location = New System.Drawing.Point(188, 107)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBaudRate.Size = New System.Drawing.Size(97, 19)
        Me.lblBaudRate.TabIndex = 12
        Me.lblBaudRate.Text = "&Baud Rate:"
        Me.lblBaudRate.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblBaudRate.Visible = False
        '
        'lblConnect
        '
        Me.lblConnect.BackColor = System.Drawing.SystemColors.Control
        Me.lblConnect.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblConnect.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConnect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblConnect.Location = New System.Drawing.Point(5, 8)
        Me.lblConnect.Name = "lblConnect"
        Me.lblConnect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblConnect.Size = New System.Drawing.Size(97, 19)
        Me.lblConnect.TabIndex = 0
        Me.lblConnect.Text = "Connect &Via:"
        Me.lblConnect.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblNetRing
        '
        Me.lblNetRing.BackColor = System.Drawing.SystemColors.Control
        Me.lblNetRing.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNetRing.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNetRing.ForeColor = System.Drawing.Color.Red
        Me.lblNetRing.Location = New System.Drawing.Point(15, 265)
        Me.lblNetRing.Name = "lblNetRing"
        Me.lblNetRing.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNetRing.Size = New System.Drawing.Size(121, 17)
        Me.lblNetRing.TabIndex = 18
        Me.lblNetRing.Text = "Incoming Net-Ring"
        Me.lblNetRing.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblNetRing.UseMnemonic = False
        Me.lblNetRing.Visible = False
        '
        'lblInitString
        '
        Me.lblInitString.BackColor = System.Drawing.SystemColors.Control
        Me.lblInitString.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInitString.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInitString.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInitString.Location = New System.Drawing.Point(5, 138)
        Me.lblInitString.Name = "lblInitString"
        Me.lblInitString.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInitString.Size = New System.Drawing.Size(97, 19)
        Me.lblInitString.TabIndex = 14
        Me.lblInitString.Text = "Ini&t String:"
        Me.lblInitString.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblInitString.Visible = False
        '
        'lblRemoteHost
        '
        Me.lblRemoteHost.BackColor = System.Drawing.SystemColors.Control
        Me.lblRemoteHost.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRemoteHost.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRemoteHost.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRemoteHost.Location = New System.Drawing.Point(5, 74)
        Me.lblRemoteHost.Name = "lblRemoteHost"
        Me.lblRemoteHost.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRemoteHost.Size = New System.Drawing.Size(97, 29)
        Me.lblRemoteHost.TabIndex = 2
        Me.lblRemoteHost.Text = "Panel &IP Address:"
        Me.lblRemoteHost.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblRemoteHost.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStatus.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStatus.Location = New System.Drawing.Point(15, 158)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStatus.Size = New System.Drawing.Size(80, 17)
        Me.lblStatus.TabIndex = 16
        Me.lblStatus.Text = "Status"
        '
        'lblPanelPhone
        '
        Me.lblPanelPhone.BackColor = System.Drawing.SystemColors.Control
        Me.lblPanelPhone.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPanelPhone.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanelPhone.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPanelPhone.Location = New System.Drawing.Point(5, 78)
        Me.lblPanelPhone.Name = "lblPanelPhone"
        Me.lblPanelPhone.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPanelPhone.Size = New System.Drawing.Size(97, 19)
        Me.lblPanelPhone.TabIndex = 4
        Me.lblPanelPhone.Text = "Pan&el Phone:"
        Me.lblPanelPhone.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblPanelPhone.Visible = False
        '
        'lblVoicePhone
        '
        Me.lblVoicePhone.BackColor = System.Drawing.SystemColors.Control
        Me.lblVoicePhone.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVoicePhone.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVoicePhone.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVoicePhone.Location = New System.Drawing.Point(5, 85)
        Me.lblVoicePhone.Name = "lblVoicePhone"
        Me.lblVoicePhone.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVoicePhone.Size = New System.Drawing.Size(97, 19)
        Me.lblVoicePhone.TabIndex = 6
        Me.lblVoicePhone.Text = "Vo&ice Phone:"
        Me.lblVoicePhone.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblVoicePhone.Visible = False
        '
        'tmrNetAnswer
        '
        Me.tmrNetAnswer.Interval = 20000
        '
        'UOMCOMTimer
        '
        Me.UOMCOMTimer.Interval = 60000
        '
        'UComm
        '
        Me.UComm.Enabled = True
        Me.UComm.Location = New System.Drawing.Point(18, 13)
        Me.UComm.Name = "UComm"
        Me.UComm.OcxState = CType(resources.GetObject("UComm.OcxState"), System.Windows.Forms.AxHost.State)
        Me.UComm.Size = New System.Drawing.Size(38, 38)
        Me.UComm.TabIndex = 27
        '
        'frmCommInterface
        '
        Me.AcceptButton = Me.cmdConnect
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(389, 306)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(363, 290)
        Me.ControlBox = False
        Me.Controls.Add(Me.UComm)
        Me.Controls.Add(Me.txtPassCode)
        Me.Controls.Add(Me.txtRemotePort)
        Me.Controls.Add(Me.txtInitString)
        Me.Controls.Add(Me.txtRemoteHost)
        Me.Controls.Add(Me.txtDataPhone)
        Me.Controls.Add(Me.txtComPort)
        Me.Controls.Add(Me.txtVoicePhone)
        Me.Controls.Add(Me.txtPad)
        Me.Controls.Add(Me.lblPassCode)
        Me.Controls.Add(Me.cmdModemdial)
        Me.Controls.Add(Me.cmdTestPanel)
        Me.Controls.Add(Me.cmdTestNetwork)
        Me.Controls.Add(Me.cmbBaudRate)
        Me.Controls.Add(Me.cmbConnect)
        Me.Controls.Add(Me.cmdAnswer)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdConnect)
        Me.Controls.Add(Me.lblRemotePort)
        Me.Controls.Add(Me.lblComPort)
        Me.Controls.Add(Me.lblBaudRate)
        Me.Controls.Add(Me.lblConnect)
        Me.Controls.Add(Me.lblNetRing)
        Me.Controls.Add(Me.lblInitString)
        Me.Controls.Add(Me.lblRemoteHost)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblPanelPhone)
        Me.Controls.Add(Me.lblVoicePhone)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(322, 167)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCommInterface"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Panel Communication"
        CType(Me.UComm, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region 
End Class
