' Shows a dialog for choosing an .msi package and optional installer parameters, and hands both
' back through read-only properties. On load it fills in the package path if a setup file sits
' next to the application, and it sets the captions through LanguageResource. The caller should
' show the form modally, check for DialogResult.OK, and then read MSiLocation and MSiParameters.
Imports DevComponents.DotNetBar
Imports System.IO

Public Class frmChoosePackage
    Public Sub New()

        ' Setting the font before InitializeComponent lets child controls without their own font
        ' inherit the system message-box font.
        Font = System.Drawing.SystemFonts.MessageBoxFont

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Returns the text box as typed, so a hand-entered path is not checked for existence here.
    ''' </summary>
    ReadOnly Property MSiLocation() As String
        Get
            Return Me.TXTPackage.Text
        End Get
    End Property

    ''' <summary>
    ''' Raw text, not parsed here; the watermark asks for PROPERTY="setting" pairs.
    ''' </summary>
    ReadOnly Property MSiParameters() As String
        Get
            Return Me.TXTParameters.Text
        End Get
    End Property

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub BTNBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNBrowse.Click
        Try
            ' CheckFileExists applies only to browsing, and Using disposes the dialog after each
            ' pick.
            Using dlg As New OpenFileDialog()
            dlg.CheckFileExists = True
            dlg.CheckPathExists = True
            dlg.DereferenceLinks = True
            dlg.ValidateNames = True
            dlg.Filter = "Microsoft Installer (*.msi)|*.msi|Microsoft Installer (*.msi)|*.msi"
            dlg.Title = LanguageResource.GetPhrase("Choose Setup File", Nothing)
            ' The path is replaced only on OK, so cancelling the browse keeps the earlier text.
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Me.TXTPackage.Text = dlg.FileName
            End If
            End Using
        Catch ex As Exception
            ' Errors go to a log file instead of being shown, and the form stays open.
            clsUtils.LogToFile(ex.ToString(), "C:" & "\ZendaVanErrors.txt")
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub RADCustom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.TXTPackage.Enabled = True
        Me.TXTParameters.Enabled = True
        Me.BTNBrowse.Enabled = True
    End Sub

    Private Sub frmChoosePackage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The path is pre-filled only if the file exists; otherwise the box stays empty and shows
        ' its watermark.
        If File.Exists(Application.StartupPath & "\TaltetraClientSetup.msi") Then
            Me.TXTPackage.Text = Application.StartupPath & "\TaltetraClientSetup.msi"
        End If

        Me.lblEnterLocation.Text = LanguageResource.GetPhrase("Enter the location of the .msi package", Nothing)
        Me.TXTPackage.WatermarkText = LanguageResource.GetPhrase("Software Package", Nothing)
        Me.BTNBrowse.Text = LanguageResource.GetPhrase("Browse", Nothing)
        Me.TXTParameters.WatermarkText = LanguageResource.GetPhrase("Parameters must be in format: PROPERTY=""setting""", Nothing)
        Me.lblInformation.Text = LanguageResource.GetPhrase("Note: The remote computer must have the c$ share enabled in order to copy the installation file, this could be blocked by the Windows Firewall.", Nothing)

        Me.btnOK.Text = LanguageResource.GetPhrase("OK", Nothing)
        Me.btnCancel.Text = LanguageResource.GetPhrase("Cancel", Nothing)

        Me.Text = "Taltetra - " + LanguageResource.GetPhrase("Choose MSi", Nothing)
    End Sub
End Class
