<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChoosePackage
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
        Me.lblInformation = New DevComponents.DotNetBar.LabelX
        Me.BTNBrowse = New DevComponents.DotNetBar.ButtonX
        Me.TXTParameters = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.TXTPackage = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.PanelEx1 = New DevComponents.DotNetBar.PanelEx
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX
        Me.lblEnterLocation = New DevComponents.DotNetBar.LabelX
        Me.btnOK = New DevComponents.DotNetBar.ButtonX
        Me.btnCancel = New DevComponents.DotNetBar.ButtonX
        Me.PanelEx1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblInformation
        '
        Me.lblInformation.BackColor = System.Drawing.Color.Transparent
        '
        '
        '
        Me.lblInformation.BackgroundStyle.Class = ""
        Me.lblInformation.ForeColor = System.Drawing.Color.DimGray
        Me.lblInformation.Location = New System.Drawing.Point(12, 127)
        Me.lblInformation.Name = "lblInformation"
        Me.lblInformation.Size = New System.Drawing.Size(346, 40)
        Me.lblInformation.TabIndex = 42
        Me.lblInformation.Text = "Note: The remote computer must have the c$ share enabled in order to copy the in" & _
            "stallation file, this could be blocked by the Windows Firewall."
        Me.lblInformation.TextLineAlignment = System.Drawing.StringAlignment.Near
        Me.lblInformation.WordWrap = True
        '
        'BTNBrowse
        '
        Me.BTNBrowse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.BTNBrowse.AntiAlias = True
        Me.BTNBrowse.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueOrb
        Me.BTNBrowse.Location = New System.Drawing.Point(263, 50)
        Me.BTNBrowse.Name = "BTNBrowse"
        Me.BTNBrowse.Size = New System.Drawing.Size(95, 20)
        Me.BTNBrowse.TabIndex = 39
        Me.BTNBrowse.Text = "Browse"
        '
        'TXTParameters
        '
        '
        '
        '
        Me.TXTParameters.Border.Class = "TextBoxBorder"
        Me.TXTParameters.Location = New System.Drawing.Point(12, 101)
        Me.TXTParameters.Name = "TXTParameters"
        Me.TXTParameters.Size = New System.Drawing.Size(346, 20)
        Me.TXTParameters.TabIndex = 40
        Me.TXTParameters.WatermarkText = "Parameters must be in format: PROPERTY=""setting"""
        '
        'TXTPackage
        '
        '
        '
        '
        Me.TXTPackage.Border.Class = "TextBoxBorder"
        Me.TXTPackage.Location = New System.Drawing.Point(12, 50)
        Me.TXTPackage.Name = "TXTPackage"
        Me.TXTPackage.ReadOnly = True
        Me.TXTPackage.Size = New System.Drawing.Size(245, 20)
        Me.TXTPackage.TabIndex = 38
        Me.TXTPackage.WatermarkText = "Software Package"
        '
        'PanelEx1
        '
        Me.PanelEx1.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.PanelEx1.Controls.Add(Me.LabelX1)
        Me.PanelEx1.Controls.Add(Me.lblEnterLocation)
        Me.PanelEx1.Controls.Add(Me.btnOK)
        Me.PanelEx1.Controls.Add(Me.btnCancel)
        Me.PanelEx1.Controls.Add(Me.lblInformation)
        Me.PanelEx1.Controls.Add(Me.TXTPackage)
        Me.PanelEx1.Controls.Add(Me.TXTParameters)
        Me.PanelEx1.Controls.Add(Me.BTNBrowse)
        Me.PanelEx1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelEx1.Location = New System.Drawing.Point(0, 0)
        Me.PanelEx1.Name = "PanelEx1"
        Me.PanelEx1.Size = New System.Drawing.Size(372, 222)
        Me.PanelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.PanelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.PanelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.PanelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PanelEx1.Style.GradientAngle = 90
        Me.PanelEx1.TabIndex = 43
        '
        'LabelX1
        '
        '
        '
        '
        Me.LabelX1.BackgroundStyle.Class = ""
        Me.LabelX1.Location = New System.Drawing.Point(12, 76)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(206, 23)
        Me.LabelX1.TabIndex = 56
        Me.LabelX1.Text = "Enter MSI Parameters:"
        '
        'lblEnterLocation
        '
        '
        '
        '
        Me.lblEnterLocation.BackgroundStyle.Class = ""
        Me.lblEnterLocation.Location = New System.Drawing.Point(12, 21)
        Me.lblEnterLocation.Name = "lblEnterLocation"
        Me.lblEnterLocation.Size = New System.Drawing.Size(206, 23)
        Me.lblEnterLocation.TabIndex = 55
        Me.lblEnterLocation.Text = "Enter the location of the .msi package"
        '
        'btnOK
        '
        Me.btnOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnOK.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueOrb
        Me.btnOK.Location = New System.Drawing.Point(162, 182)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(95, 25)
        Me.btnOK.TabIndex = 54
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueOrb
        Me.btnCancel.Location = New System.Drawing.Point(264, 182)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(95, 25)
        Me.btnCancel.TabIndex = 53
        Me.btnCancel.Text = "Cancel"
        '
        'frmChoosePackage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(372, 222)
        Me.Controls.Add(Me.PanelEx1)
        Me.DoubleBuffered = True
        Me.EnableGlass = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChoosePackage"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Taltetra - Choose MSi"
        Me.PanelEx1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblInformation As DevComponents.DotNetBar.LabelX
    Friend WithEvents BTNBrowse As DevComponents.DotNetBar.ButtonX
    Friend WithEvents TXTParameters As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents TXTPackage As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents PanelEx1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents btnOK As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnCancel As DevComponents.DotNetBar.ButtonX
    Friend WithEvents lblEnterLocation As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
End Class
