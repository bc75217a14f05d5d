' Shows a small dialog where the user can type a server address, with its captions translated
' through LanguageResource when the form loads. The caller reads the entered value through
' IPAddress once the OK button has set the dialog result, which also closes the form when it was
' opened with ShowDialog.
Imports DevComponents.DotNetBar
Imports ZendaVan.ModMain

Public Class frmEnterServerIP

    Public Sub New()

        ' Set before InitializeComponent so the controls created there pick up the message-box
        ' font.
        Font = SystemFonts.MessageBoxFont
        ' T„m kontrollkomponenter kr‰ver detta anrop.
        InitializeComponent()

    End Sub
    Public Property IPAddress As Object
        Get
            Return txtIPAddress.Value
        End Get
        Set(value As Object)
            txtIPAddress.Value = CStr(value)
        End Set
    End Property

    Private Sub FRMEnterIP_Shown(sender As Object, e As EventArgs) Handles Me.Shown

    End Sub

    Private Sub BTNOK_Click(sender As Object, e As EventArgs) Handles BTNOK.Click

        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub


    Private Sub txtIPAddress_Click(sender As Object, e As EventArgs) Handles txtIPAddress.Click

    End Sub

    Private Sub frmEnterServerIP_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Text = "Taltetra - " & LanguageResource.GetPhrase("Enter Server IP", Nothing)

        lblDescription.Text = LanguageResource.GetPhrase("Taltetra Client will automatically try and find Taltetra server. To make this process faster, you can enter the IP address of the Taltetra Server now.", Nothing)
        lblNotes.Text = LanguageResource.GetPhrase("If you are unsure what the Taltetra Server IP is, leave it blank.", Nothing)

        BTNOK.Text = LanguageResource.GetPhrase("OK", Nothing)
    End Sub
End Class
