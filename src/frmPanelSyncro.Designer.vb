Option Strict Off
Option Explicit On
Partial Class frmPanelSyncro
#Region "Windows Form Designer generated code "
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents optNoUpdate As System.Windows.Forms.RadioButton
    Public WithEvents txtSyncMessage As System.Windows.Forms.TextBox
    Public WithEvents optRecvPanel As System.Windows.Forms.RadioButton
    Public WithEvents optSendPanel As System.Windows.Forms.RadioButton
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPanelSyncro))
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.ToolTip1.Active = True
        Me.optNoUpdate = New System.Windows.Forms.RadioButton
        Me.txtSyncMessage = New System.Windows.Forms.TextBox
        Me.optRecvPanel = New System.Windows.Forms.RadioButton
        Me.optSendPanel = New System.Windows.Forms.RadioButton
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Text = "Panel Sync"
        Me.ClientSize = New System.Drawing.Size(300, 163)
        Me.Location = New System.Drawing.Point(402, 308)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = True
        Me.Enabled = True
        Me.KeyPreview = False
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Name = "frmPanelSyncro"
        Me.optNoUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optNoUpdate.Text = "&No Update"
        Me.optNoUpdate.Size = New System.Drawing.Size(172, 17)
        Me.optNoUpdate.Location = New System.Drawing.Point(16, 137)
        Me.optNoUpdate.TabIndex = 5
        Me.optNoUpdate.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optNoUpdate.CheckAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optNoUpdate.BackColor = System.Drawing.SystemColors.Control
        Me.optNoUpdate.CausesValidation = True
        Me.optNoUpdate.Enabled = True
        Me.optNoUpdate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optNoUpdate.Cursor = System.Windows.Forms.Cursors.Default
        Me.optNoUpdate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optNoUpdate.Appearance = System.Windows.Forms.Appearance.Normal
        Me.optNoUpdate.TabStop = True
        Me.optNoUpdate.Checked = False
        Me.optNoUpdate.Visible = True
        Me.optNoUpdate.Name = "optNoUpdate"
        Me.txtSyncMessage.AutoSize = False
        Me.txtSyncMessage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtSyncMessage.BackColor = System.Drawing.SystemColors.Menu
        Me.txtSyncMessage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSyncMessage.ForeColor = System.Drawing.Color.Blue
        Me.txtSyncMessage.Size = New System.Drawing.Size(273, 57)
        Me.txtSyncMessage.Location = New System.Drawing.Point(16, 16)
        Me.txtSyncMessage.ReadOnly = True
        Me.txtSyncMessage.Multiline = True
        Me.txtSyncMessage.TabIndex = 4
        Me.txtSyncMessage.Text = """Panel data and RPS are different.  Please " & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "choose fr" & _
            "om the following options.""" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10)
        Me.txtSyncMessage.AcceptsReturn = True
        Me.txtSyncMessage.CausesValidation = True
        Me.txtSyncMessage.Enabled = True
        Me.txtSyncMessage.HideSelection = True
        Me.txtSyncMessage.MaxLength = 0
        Me.txtSyncMessage.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSyncMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSyncMessage.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtSyncMessage.TabStop = True
        Me.txtSyncMessage.Visible = True
        Me.txtSyncMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtSyncMessage.Name = "txtSyncMessage"
        Me.optRecvPanel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optRecvPanel.Text = "&Receive Panel Data"
        Me.optRecvPanel.Size = New System.Drawing.Size(170, 17)
        Me.optRecvPanel.Location = New System.Drawing.Point(16, 87)
        Me.optRecvPanel.TabIndex = 3
        Me.optRecvPanel.Checked = True
        Me.optRecvPanel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optRecvPanel.CheckAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optRecvPanel.BackColor = System.Drawing.SystemColors.Control
        Me.optRecvPanel.CausesValidation = True
        Me.optRecvPanel.Enabled = True
        Me.optRecvPanel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optRecvPanel.Cursor = System.Windows.Forms.Cursors.Default
        Me.optRecvPanel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optRecvPanel.Appearance = System.Windows.Forms.Appearance.Normal
        Me.optRecvPanel.TabStop = True
        Me.optRecvPanel.Visible = True
        Me.optRecvPanel.Name = "optRecvPanel"
        Me.optSendPanel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optSendPanel.Text = "&Send RPS Data to Panel"
        Me.optSendPanel.Size = New System.Drawing.Size(175, 17)
        Me.optSendPanel.Location = New System.Drawing.Point(16, 112)
        Me.optSendPanel.TabIndex = 2
        Me.optSendPanel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSendPanel.CheckAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optSendPanel.BackColor = System.Drawing.SystemColors.Control
        Me.optSendPanel.CausesValidation = True
        Me.optSendPanel.Enabled = True
        Me.optSendPanel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSendPanel.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSendPanel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSendPanel.Appearance = System.Windows.Forms.Appearance.Normal
        Me.optSendPanel.TabStop = True
        Me.optSendPanel.Checked = False
        Me.optSendPanel.Visible = True
        Me.optSendPanel.Name = "optSendPanel"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdOK.Text = "&OK"
        Me.AcceptButton = Me.cmdOK
        Me.cmdOK.Size = New System.Drawing.Size(89, 25)
        Me.cmdOK.Location = New System.Drawing.Point(200, 96)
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
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.Size = New System.Drawing.Size(89, 25)
        Me.cmdCancel.Location = New System.Drawing.Point(200, 128)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.CausesValidation = True
        Me.cmdCancel.Enabled = True
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.TabStop = True
        Me.cmdCancel.Name = "cmdCancel"
        Me.Controls.Add(optNoUpdate)
        Me.Controls.Add(txtSyncMessage)
        Me.Controls.Add(optRecvPanel)
        Me.Controls.Add(optSendPanel)
        Me.Controls.Add(cmdOK)
        Me.Controls.Add(cmdCancel)
    End Sub
#End Region 
End Class
