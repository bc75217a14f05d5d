<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGenericPassword
    Inherits DevComponents.DotNetBar.Office2007Form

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelEx1 = New DevComponents.DotNetBar.PanelEx()
        Me.lblDescription = New DevComponents.DotNetBar.LabelX()
        Me.BTNCancel = New DevComponents.DotNetBar.ButtonX()
        Me.BTNOK = New DevComponents.DotNetBar.ButtonX()
        Me.lblPassword = New DevComponents.DotNetBar.LabelX()
        Me.TXTPassword = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.lblUsername = New DevComponents.DotNetBar.LabelX()
        Me.TXTUsername = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.PanelEx1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelEx1
        '
        Me.PanelEx1.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.PanelEx1.Controls.Add(Me.lblDescription)
        Me.PanelEx1.Controls.Add(Me.BTNCancel)
        Me.PanelEx1.Controls.Add(Me.BTNOK)
        Me.PanelEx1.Controls.Add(Me.lblPassword)
        Me.PanelEx1.Controls.Add(Me.TXTPassword)
        Me.PanelEx1.Controls.Add(Me.lblUsername)
        Me.PanelEx1.Controls.Add(Me.TXTUsername)
        Me.PanelEx1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelEx1.Location = New System.Drawing.Point(0, 0)
        Me.PanelEx1.Name = "PanelEx1"
        Me.PanelEx1.Size = New System.Drawing.Size(261, 166)
        Me.PanelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.PanelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.PanelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.PanelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PanelEx1.Style.GradientAngle = 90
        Me.PanelEx1.TabIndex = 3
        '
        'lblDescription
        '
        Me.lblDescription.BackgroundStyle.Class = ""
        Me.lblDescription.Location = New System.Drawing.Point(12, 12)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(237, 43)
        Me.lblDescription.TabIndex = 6
        Me.lblDescription.Text = "Please enter a username and password to gain access to the remote computers"
        Me.lblDescription.WordWrap = True
        '
        'BTNCancel
        '
        Me.BTNCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.BTNCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.BTNCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BTNCancel.Location = New System.Drawing.Point(174, 130)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 23)
        Me.BTNCancel.TabIndex = 5
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOK
        '
        Me.BTNOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.BTNOK.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.BTNOK.Location = New System.Drawing.Point(93, 130)
        Me.BTNOK.Name = "BTNOK"
        Me.BTNOK.Size = New System.Drawing.Size(75, 23)
        Me.BTNOK.TabIndex = 4
        Me.BTNOK.Text = "OK"
        '
        'lblPassword
        '
        Me.lblPassword.BackgroundStyle.Class = ""
        Me.lblPassword.Location = New System.Drawing.Point(12, 90)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(75, 23)
        Me.lblPassword.TabIndex = 3
        Me.lblPassword.Text = "Password"
        Me.lblPassword.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'TXTPassword
        '
        Me.TXTPassword.Border.Class = "TextBoxBorder"
        Me.TXTPassword.Location = New System.Drawing.Point(93, 93)
        Me.TXTPassword.Name = "TXTPassword"
        Me.TXTPassword.Size = New System.Drawing.Size(156, 20)
        Me.TXTPassword.TabIndex = 2
        Me.TXTPassword.UseSystemPasswordChar = True
        '
        'lblUsername
        '
        Me.lblUsername.BackgroundStyle.Class = ""
        Me.lblUsername.Location = New System.Drawing.Point(12, 61)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(75, 23)
        Me.lblUsername.TabIndex = 1
        Me.lblUsername.Text = "Username"
        Me.lblUsername.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'TXTUsername
        '
        Me.TXTUsername.Border.Class = "TextBoxBorder"
        Me.TXTUsername.Location = New System.Drawing.Point(93, 64)
        Me.TXTUsername.Name = "TXTUsername"
        Me.TXTUsername.Size = New System.Drawing.Size(156, 20)
        Me.TXTUsername.TabIndex = 0
        '
        'frmGenericPassword
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(261, 166)
        Me.Controls.Add(Me.PanelEx1)
        Me.DoubleBuffered = True
        Me.EnableGlass = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGenericPassword"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Taltetra - Enter Password"
        Me.PanelEx1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelEx1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents lblDescription As DevComponents.DotNetBar.LabelX
    Friend WithEvents BTNCancel As DevComponents.DotNetBar.ButtonX
    Friend WithEvents BTNOK As DevComponents.DotNetBar.ButtonX
    Friend WithEvents lblPassword As DevComponents.DotNetBar.LabelX
    Friend WithEvents TXTPassword As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblUsername As DevComponents.DotNetBar.LabelX
    Friend WithEvents TXTUsername As DevComponents.DotNetBar.Controls.TextBoxX
End Class
