<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManualAdd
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
        Me.lblTo = New DevComponents.DotNetBar.LabelX
        Me.TXTIP2 = New DevComponents.Editors.IpAddressInput
        Me.txtIP1 = New DevComponents.Editors.IpAddressInput
        Me.lblOR = New DevComponents.DotNetBar.LabelX
        Me.lblIPAddress = New DevComponents.DotNetBar.LabelX
        Me.TXTComputerName = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.btnOK = New DevComponents.DotNetBar.ButtonX
        Me.btnCancel = New DevComponents.DotNetBar.ButtonX
        Me.PanelEx1 = New DevComponents.DotNetBar.PanelEx
        Me.lblIPRange = New DevComponents.DotNetBar.LabelX
        CType(Me.TXTIP2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIP1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelEx1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTo
        '
        Me.lblTo.BackColor = System.Drawing.Color.Transparent
        Me.lblTo.BackgroundStyle.Class = ""
        Me.lblTo.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTo.Location = New System.Drawing.Point(160, 123)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(32, 20)
        Me.lblTo.TabIndex = 48
        Me.lblTo.Text = "to"
        Me.lblTo.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'TXTIP2
        '
        Me.TXTIP2.AutoOverwrite = True
        '
        '
        '
        Me.TXTIP2.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.TXTIP2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.TXTIP2.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.TXTIP2.ButtonFreeText.Visible = True
        Me.TXTIP2.Location = New System.Drawing.Point(198, 124)
        Me.TXTIP2.Name = "TXTIP2"
        Me.TXTIP2.Size = New System.Drawing.Size(144, 20)
        Me.TXTIP2.TabIndex = 47
        '
        'txtIP1
        '
        Me.txtIP1.AutoOverwrite = True
        '
        '
        '
        Me.txtIP1.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.txtIP1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtIP1.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.txtIP1.ButtonFreeText.Visible = True
        Me.txtIP1.Location = New System.Drawing.Point(12, 124)
        Me.txtIP1.Name = "txtIP1"
        Me.txtIP1.Size = New System.Drawing.Size(142, 20)
        Me.txtIP1.TabIndex = 46
        '
        'lblOR
        '
        Me.lblOR.BackColor = System.Drawing.Color.Transparent
        Me.lblOR.BackgroundStyle.Class = ""
        Me.lblOR.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblOR.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOR.Location = New System.Drawing.Point(26, 68)
        Me.lblOR.Name = "lblOR"
        Me.lblOR.Size = New System.Drawing.Size(41, 23)
        Me.lblOR.TabIndex = 45
        Me.lblOR.Text = "or"
        '
        'lblIPAddress
        '
        Me.lblIPAddress.BackColor = System.Drawing.Color.Transparent
        Me.lblIPAddress.BackgroundStyle.Class = ""
        Me.lblIPAddress.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblIPAddress.Location = New System.Drawing.Point(12, 12)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.Size = New System.Drawing.Size(296, 23)
        Me.lblIPAddress.TabIndex = 44
        Me.lblIPAddress.Text = "Enter a computer name or IP Address:"
        '
        'TXTComputerName
        '
        '
        '
        '
        Me.TXTComputerName.Border.Class = "TextBoxBorder"
        Me.TXTComputerName.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.TXTComputerName.Location = New System.Drawing.Point(12, 41)
        Me.TXTComputerName.MaxLength = 5000000
        Me.TXTComputerName.Name = "TXTComputerName"
        Me.TXTComputerName.Size = New System.Drawing.Size(330, 20)
        Me.TXTComputerName.TabIndex = 43
        '
        'btnOK
        '
        Me.btnOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnOK.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnOK.Location = New System.Drawing.Point(145, 163)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 25)
        Me.btnOK.TabIndex = 52
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnCancel.Location = New System.Drawing.Point(247, 163)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 25)
        Me.btnCancel.TabIndex = 51
        Me.btnCancel.Text = "Cancel"
        '
        'PanelEx1
        '
        Me.PanelEx1.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.PanelEx1.Controls.Add(Me.lblIPRange)
        Me.PanelEx1.Controls.Add(Me.btnOK)
        Me.PanelEx1.Controls.Add(Me.lblIPAddress)
        Me.PanelEx1.Controls.Add(Me.btnCancel)
        Me.PanelEx1.Controls.Add(Me.TXTComputerName)
        Me.PanelEx1.Controls.Add(Me.lblTo)
        Me.PanelEx1.Controls.Add(Me.lblOR)
        Me.PanelEx1.Controls.Add(Me.TXTIP2)
        Me.PanelEx1.Controls.Add(Me.txtIP1)
        Me.PanelEx1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelEx1.Location = New System.Drawing.Point(0, 0)
        Me.PanelEx1.Name = "PanelEx1"
        Me.PanelEx1.Size = New System.Drawing.Size(356, 203)
        Me.PanelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.PanelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2
        Me.PanelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.None
        Me.PanelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder
        Me.PanelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarText
        Me.PanelEx1.Style.GradientAngle = 90
        Me.PanelEx1.TabIndex = 53
        '
        'lblIPRange
        '
        Me.lblIPRange.BackColor = System.Drawing.Color.Transparent
        Me.lblIPRange.BackgroundStyle.Class = ""
        Me.lblIPRange.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblIPRange.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIPRange.Location = New System.Drawing.Point(12, 95)
        Me.lblIPRange.Name = "lblIPRange"
        Me.lblIPRange.Size = New System.Drawing.Size(296, 23)
        Me.lblIPRange.TabIndex = 53
        Me.lblIPRange.Text = "Enter an IP Address Range:"
        '
        'frmManualAdd
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(356, 203)
        Me.Controls.Add(Me.PanelEx1)
        Me.EnableGlass = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmManualAdd"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Taltetra - Manually Add Computers"
        CType(Me.TXTIP2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIP1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEx1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTo As DevComponents.DotNetBar.LabelX
    Friend WithEvents TXTIP2 As DevComponents.Editors.IpAddressInput
    Friend WithEvents txtIP1 As DevComponents.Editors.IpAddressInput
    Friend WithEvents lblOR As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblIPAddress As DevComponents.DotNetBar.LabelX
    Friend WithEvents TXTComputerName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents btnOK As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnCancel As DevComponents.DotNetBar.ButtonX
    Friend WithEvents PanelEx1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents lblIPRange As DevComponents.DotNetBar.LabelX
End Class
