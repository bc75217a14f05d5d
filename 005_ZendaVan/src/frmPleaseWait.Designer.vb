<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPleaseWait
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblWait = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblWait
        '
        Me.lblWait.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWait.Location = New System.Drawing.Point(0, 0)
        Me.lblWait.Name = "lblWait"
        Me.lblWait.Size = New System.Drawing.Size(320, 80)
        Me.lblWait.TabIndex = 0
        Me.lblWait.Text = "Please wait..."
        Me.lblWait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmPleaseWait
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(320, 80)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblWait)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmPleaseWait"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.Text = "Please wait"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblWait As System.Windows.Forms.Label
End Class
