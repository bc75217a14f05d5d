<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEnterServerIP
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
        Me.lblNotes = New DevComponents.DotNetBar.LabelX()
        Me.lblDescription = New DevComponents.DotNetBar.LabelX()
        Me.txtIPAddress = New DevComponents.Editors.IpAddressInput()
        Me.BTNOK = New DevComponents.DotNetBar.ButtonX()
        Me.PanelEx1.SuspendLayout()
        CType(Me.txtIPAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelEx1
        '
        Me.PanelEx1.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.PanelEx1.Controls.Add(Me.lblNotes)
        Me.PanelEx1.Controls.Add(Me.lblDescription)
        Me.PanelEx1.Controls.Add(Me.txtIPAddress)
        Me.PanelEx1.Controls.Add(Me.BTNOK)
        Me.PanelEx1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelEx1.Location = New System.Drawing.Point(0, 0)
        Me.PanelEx1.Name = "PanelEx1"
        Me.PanelEx1.Size = New System.Drawing.Size(306, 150)
        Me.PanelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.PanelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.PanelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.PanelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PanelEx1.Style.GradientAngle = 90
        Me.PanelEx1.TabIndex = 1
        '
        'lblNotes
        '
        Me.lblNotes.BackgroundStyle.Class = ""
        Me.lblNotes.Location = New System.Drawing.Point(11, 104)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(283, 34)
        Me.lblNotes.TabIndex = 3
        Me.lblNotes.Text = "If you are unsure what the Taltetra Server IP is, leave it blank."
        Me.lblNotes.TextLineAlignment = System.Drawing.StringAlignment.Near
        Me.lblNotes.WordWrap = True
        '
        'lblDescription
        '
        Me.lblDescription.BackgroundStyle.Class = ""
        Me.lblDescription.Location = New System.Drawing.Point(12, 12)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(283, 43)
        Me.lblDescription.TabIndex = 2
        Me.lblDescription.Text = "Taltetra Client will automatically try and find Taltetra server. To make this proces" & _
            "s faster, you can enter the IP address of the Taltetra Server now."
        Me.lblDescription.TextLineAlignment = System.Drawing.StringAlignment.Near
        Me.lblDescription.WordWrap = True
        '
        'txtIPAddress
        '
        Me.txtIPAddress.AutoOverwrite = True
        '
        '
        '
        Me.txtIPAddress.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.txtIPAddress.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.txtIPAddress.ButtonFreeText.Visible = True
        Me.txtIPAddress.Location = New System.Drawing.Point(53, 68)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(126, 20)
        Me.txtIPAddress.TabIndex = 1
        '
        'BTNOK
        '
        Me.BTNOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.BTNOK.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.BTNOK.Location = New System.Drawing.Point(185, 68)
        Me.BTNOK.Name = "BTNOK"
        Me.BTNOK.Size = New System.Drawing.Size(75, 20)
        Me.BTNOK.TabIndex = 0
        Me.BTNOK.Text = "OK"
        '
        'frmEnterServerIP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(306, 150)
        Me.Controls.Add(Me.PanelEx1)
        Me.DoubleBuffered = True
        Me.EnableGlass = False
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEnterServerIP"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Taltetra - Enter Taltetra Server IP"
        Me.PanelEx1.ResumeLayout(False)
        CType(Me.txtIPAddress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelEx1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents lblDescription As DevComponents.DotNetBar.LabelX
    Friend WithEvents txtIPAddress As DevComponents.Editors.IpAddressInput
    Friend WithEvents BTNOK As DevComponents.DotNetBar.ButtonX
    Friend WithEvents lblNotes As DevComponents.DotNetBar.LabelX
End Class
