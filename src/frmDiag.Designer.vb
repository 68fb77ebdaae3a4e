<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmDiag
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
    Public WithEvents lvwStatus As System.Windows.Forms.ListView
    Public WithEvents cmdOK As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lvwStatus = New System.Windows.Forms.ListView
        Me.cmdOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lvwStatus (columns: page, parameter, value)
        '
        Me.lvwStatus.Columns.Add("Page", 80)
        Me.lvwStatus.Columns.Add("Name", 140)
        Me.lvwStatus.Columns.Add("Value", 110)
        Me.lvwStatus.FullRowSelect = True
        Me.lvwStatus.Name = "lvwStatus"
        Me.lvwStatus.Location = New System.Drawing.Point(12, 12)
        Me.lvwStatus.Size = New System.Drawing.Size(360, 280)
        Me.lvwStatus.TabIndex = 0
        Me.lvwStatus.View = System.Windows.Forms.View.Details
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(297, 302)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 25)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "Close"
        '
        'frmDiag
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 337)
        Me.Controls.Add(Me.lvwStatus)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDiag"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Panel Status"
        Me.ResumeLayout(False)

    End Sub
End Class
