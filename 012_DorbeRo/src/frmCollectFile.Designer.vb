<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCollectFile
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCollectFile))
        Me.tmrCheckProgress = New System.Windows.Forms.Timer(Me.components)
        Me.lblDownloadLocation = New DevComponents.DotNetBar.LabelX()
        Me.lblDescription = New DevComponents.DotNetBar.LabelX()
        Me.HeaderPanel = New DevComponents.DotNetBar.PanelEx()
        Me.PICDescription = New System.Windows.Forms.PictureBox()
        Me.btnViewDownloadsFolder = New DevComponents.DotNetBar.ButtonX()
        Me.PBGet = New DevComponents.DotNetBar.Controls.ProgressBarX()
        Me.PanelEx1 = New DevComponents.DotNetBar.PanelEx()
        Me.ButtonX1 = New DevComponents.DotNetBar.ButtonX()
        Me.TextBoxX2 = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.CheckBoxX2 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.TextBoxX1 = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.CheckBoxX1 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.BTNCollect = New DevComponents.DotNetBar.ButtonX()
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.StyleManager1 = New DevComponents.DotNetBar.StyleManager(Me.components)
        Me.HeaderPanel.SuspendLayout()
        CType(Me.PICDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelEx1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrCheckProgress
        '
        Me.tmrCheckProgress.Interval = 500
        '
        'lblDownloadLocation
        '
        Me.lblDownloadLocation.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblDownloadLocation.Location = New System.Drawing.Point(12, 74)
        Me.lblDownloadLocation.Name = "lblDownloadLocation"
        Me.lblDownloadLocation.Size = New System.Drawing.Size(391, 28)
        Me.lblDownloadLocation.TabIndex = 7
        Me.lblDownloadLocation.Text = "Save collected files to:"
        Me.lblDownloadLocation.WordWrap = True
        '
        'lblDescription
        '
        Me.lblDescription.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDescription.Location = New System.Drawing.Point(44, 0)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.PaddingBottom = 3
        Me.lblDescription.PaddingLeft = 3
        Me.lblDescription.PaddingRight = 3
        Me.lblDescription.PaddingTop = 3
        Me.lblDescription.Size = New System.Drawing.Size(426, 69)
        Me.lblDescription.TabIndex = 4
        Me.lblDescription.Text = "Collected files can be found in your My Documents area under the folder 'TaltetraDow" & _
            "nloads'. Collected files will be in date order."
        Me.lblDescription.WordWrap = True
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.HeaderPanel.CanvasColor = System.Drawing.SystemColors.Control
        Me.HeaderPanel.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.HeaderPanel.Controls.Add(Me.lblDescription)
        Me.HeaderPanel.Controls.Add(Me.PICDescription)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "HeaderPanel"
        Me.HeaderPanel.Size = New System.Drawing.Size(470, 69)
        Me.HeaderPanel.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.HeaderPanel.Style.BackColor1.Color = System.Drawing.Color.White
        Me.HeaderPanel.Style.BackColor2.Color = System.Drawing.Color.White
        Me.HeaderPanel.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Left
        Me.HeaderPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.HeaderPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.HeaderPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.HeaderPanel.Style.GradientAngle = 90
        Me.HeaderPanel.TabIndex = 28
        '
        'PICDescription
        '
        Me.PICDescription.BackColor = System.Drawing.Color.Transparent
        Me.PICDescription.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PICDescription.Dock = System.Windows.Forms.DockStyle.Left
        Me.PICDescription.Image = CType(resources.GetObject("PICDescription.Image"), System.Drawing.Image)
        Me.PICDescription.Location = New System.Drawing.Point(0, 0)
        Me.PICDescription.Name = "PICDescription"
        Me.PICDescription.Size = New System.Drawing.Size(44, 69)
        Me.PICDescription.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PICDescription.TabIndex = 1
        Me.PICDescription.TabStop = False
        '
        'btnViewDownloadsFolder
        '
        Me.btnViewDownloadsFolder.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnViewDownloadsFolder.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnViewDownloadsFolder.Location = New System.Drawing.Point(140, 259)
        Me.btnViewDownloadsFolder.Name = "btnViewDownloadsFolder"
        Me.btnViewDownloadsFolder.Size = New System.Drawing.Size(187, 23)
        Me.btnViewDownloadsFolder.TabIndex = 8
        Me.btnViewDownloadsFolder.Text = "View Received Files"
        '
        'PBGet
        '
        Me.PBGet.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.PBGet.Location = New System.Drawing.Point(12, 224)
        Me.PBGet.Name = "PBGet"
        Me.PBGet.Size = New System.Drawing.Size(443, 23)
        Me.PBGet.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.PBGet.TabIndex = 6
        Me.PBGet.TextVisible = True
        '
        'PanelEx1
        '
        Me.PanelEx1.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.PanelEx1.Controls.Add(Me.ButtonX1)
        Me.PanelEx1.Controls.Add(Me.TextBoxX2)
        Me.PanelEx1.Controls.Add(Me.CheckBoxX2)
        Me.PanelEx1.Controls.Add(Me.TextBoxX1)
        Me.PanelEx1.Controls.Add(Me.CheckBoxX1)
        Me.PanelEx1.Controls.Add(Me.btnViewDownloadsFolder)
        Me.PanelEx1.Controls.Add(Me.lblDownloadLocation)
        Me.PanelEx1.Controls.Add(Me.PBGet)
        Me.PanelEx1.Controls.Add(Me.BTNCollect)
        Me.PanelEx1.Controls.Add(Me.LabelX1)
        Me.PanelEx1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelEx1.Location = New System.Drawing.Point(0, 0)
        Me.PanelEx1.Name = "PanelEx1"
        Me.PanelEx1.Size = New System.Drawing.Size(470, 297)
        Me.PanelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.PanelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.PanelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.PanelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PanelEx1.Style.GradientAngle = 90
        Me.PanelEx1.TabIndex = 29
        '
        'ButtonX1
        '
        Me.ButtonX1.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ButtonX1.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.ButtonX1.Enabled = False
        Me.ButtonX1.Location = New System.Drawing.Point(383, 182)
        Me.ButtonX1.Name = "ButtonX1"
        Me.ButtonX1.Size = New System.Drawing.Size(72, 23)
        Me.ButtonX1.TabIndex = 13
        Me.ButtonX1.Text = "Browse"
        '
        'TextBoxX2
        '
        '
        '
        '
        Me.TextBoxX2.Border.Class = "TextBoxBorder"
        Me.TextBoxX2.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.TextBoxX2.Enabled = False
        Me.TextBoxX2.Location = New System.Drawing.Point(36, 182)
        Me.TextBoxX2.Name = "TextBoxX2"
        Me.TextBoxX2.Size = New System.Drawing.Size(337, 20)
        Me.TextBoxX2.TabIndex = 12
        '
        'CheckBoxX2
        '
        Me.CheckBoxX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CheckBoxX2.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton
        Me.CheckBoxX2.Location = New System.Drawing.Point(12, 158)
        Me.CheckBoxX2.Name = "CheckBoxX2"
        Me.CheckBoxX2.Size = New System.Drawing.Size(443, 18)
        Me.CheckBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        Me.CheckBoxX2.TabIndex = 11
        Me.CheckBoxX2.Text = "Your home drive or other location"
        '
        'TextBoxX1
        '
        '
        '
        '
        Me.TextBoxX1.Border.Class = "TextBoxBorder"
        Me.TextBoxX1.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.TextBoxX1.Location = New System.Drawing.Point(36, 132)
        Me.TextBoxX1.Name = "TextBoxX1"
        Me.TextBoxX1.ReadOnly = True
        Me.TextBoxX1.Size = New System.Drawing.Size(419, 20)
        Me.TextBoxX1.TabIndex = 10
        '
        'CheckBoxX1
        '
        Me.CheckBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CheckBoxX1.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton
        Me.CheckBoxX1.Checked = True
        Me.CheckBoxX1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxX1.CheckValue = "Y"
        Me.CheckBoxX1.Location = New System.Drawing.Point(12, 108)
        Me.CheckBoxX1.Name = "CheckBoxX1"
        Me.CheckBoxX1.Size = New System.Drawing.Size(443, 18)
        Me.CheckBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        Me.CheckBoxX1.TabIndex = 9
        Me.CheckBoxX1.Text = "'My Documents' area"
        '
        'BTNCollect
        '
        Me.BTNCollect.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.BTNCollect.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.BTNCollect.Location = New System.Drawing.Point(336, 259)
        Me.BTNCollect.Name = "BTNCollect"
        Me.BTNCollect.Size = New System.Drawing.Size(117, 23)
        Me.BTNCollect.TabIndex = 5
        Me.BTNCollect.Text = "Ask For Files"
        '
        'LabelX1
        '
        Me.LabelX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX1.Location = New System.Drawing.Point(12, 6)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(391, 35)
        Me.LabelX1.TabIndex = 3
        Me.LabelX1.Text = "Press collect when you are ready. The ticked users will have 1 minutes to respond" & _
            " to the collection request."
        Me.LabelX1.WordWrap = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'StyleManager1
        '
        Me.StyleManager1.ManagerStyle = DevComponents.DotNetBar.eStyle.Office2010Black
        Me.StyleManager1.MetroColorParameters = New DevComponents.DotNetBar.Metro.ColorTables.MetroColorGeneratorParameters(System.Drawing.Color.White, System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(163, Byte), Integer), CType(CType(26, Byte), Integer)))
        '
        'frmCollectFile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(470, 297)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Controls.Add(Me.PanelEx1)
        Me.DoubleBuffered = True
        Me.EnableGlass = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmCollectFile"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Taltetra Console - Collect Files"
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.PICDescription, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEx1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmrCheckProgress As System.Windows.Forms.Timer
    Friend WithEvents lblDownloadLocation As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblDescription As DevComponents.DotNetBar.LabelX
    Friend WithEvents HeaderPanel As DevComponents.DotNetBar.PanelEx
    Friend WithEvents PICDescription As System.Windows.Forms.PictureBox
    Friend WithEvents btnViewDownloadsFolder As DevComponents.DotNetBar.ButtonX
    Friend WithEvents PBGet As DevComponents.DotNetBar.Controls.ProgressBarX
    Friend WithEvents PanelEx1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents BTNCollect As DevComponents.DotNetBar.ButtonX
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TextBoxX2 As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents CheckBoxX2 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents TextBoxX1 As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents CheckBoxX1 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents ButtonX1 As DevComponents.DotNetBar.ButtonX
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents StyleManager1 As DevComponents.DotNetBar.StyleManager
End Class
