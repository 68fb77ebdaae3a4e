<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmHistory
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents optAll As System.Windows.Forms.RadioButton
    Public WithEvents optCurrent As System.Windows.Forms.RadioButton
    Public WithEvents lstEvents As System.Windows.Forms.ListBox
    Public WithEvents cmdOK As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.optAll = New System.Windows.Forms.RadioButton
        Me.optCurrent = New System.Windows.Forms.RadioButton
        Me.lstEvents = New System.Windows.Forms.ListBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'optAll (the choice is made before Display sends the request, so both are display-only)
        '
        Me.optAll.Checked = True
        Me.optAll.Enabled = False
        Me.optAll.Name = "optAll"
        Me.optAll.Location = New System.Drawing.Point(12, 12)
        Me.optAll.Size = New System.Drawing.Size(150, 20)
        Me.optAll.TabIndex = 0
        Me.optAll.Text = "All events"
        '
        'optCurrent
        '
        Me.optCurrent.Enabled = False
        Me.optCurrent.Name = "optCurrent"
        Me.optCurrent.Location = New System.Drawing.Point(170, 12)
        Me.optCurrent.Size = New System.Drawing.Size(180, 20)
        Me.optCurrent.TabIndex = 1
        Me.optCurrent.Text = "Since the last arm"
        '
        'lstEvents
        '
        Me.lstEvents.Name = "lstEvents"
        Me.lstEvents.Location = New System.Drawing.Point(12, 40)
        Me.lstEvents.Size = New System.Drawing.Size(360, 212)
        Me.lstEvents.TabIndex = 2
        '
        'cmdOK
        '
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Location = New System.Drawing.Point(297, 262)
        Me.cmdOK.Size = New System.Drawing.Size(75, 25)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        '
        'frmHistory
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 297)
        Me.Controls.Add(Me.optAll)
        Me.Controls.Add(Me.optCurrent)
        Me.Controls.Add(Me.lstEvents)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmHistory"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Panel History"
        Me.ResumeLayout(False)

    End Sub
End Class
