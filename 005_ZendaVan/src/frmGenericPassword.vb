' Asks the user for a username and password, with every caption looked up through LanguageResource
' when the form loads. Username and Password read and write the two text boxes directly, so the
' caller can prefill them and collect the typed values after the dialog ends. Only OK, or Enter in
' the password box, marks the result as OK.
Imports DevComponents.DotNetBar
Imports ZendaVan.ModMain

Public Class frmGenericPassword

    Public Sub New()

        Font = SystemFonts.MessageBoxFont
        ' T„m kontrollkomponenter kr‰ver detta anrop.
        InitializeComponent()

    End Sub

    Public Property Username As String
        Get
            Return TXTUsername.Text
        End Get

        Set(value As String)
            TXTUsername.Text = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return TXTPassword.Text
        End Get
        Set(value As String)
            TXTPassword.Text = value
        End Set
    End Property

    Private Sub BTNOK_Click(sender As Object, e As EventArgs) Handles BTNOK.Click

        ' The result is set before Close so a caller using ShowDialog sees OK; Cancel closes
        ' without setting it, which a modal dialog reports as Cancel.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click

        Close()
    End Sub

    Private Sub TXTPassword_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TXTPassword.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            ' The OK handler ignores its arguments, so passing Nothing is enough to reuse that
            ' path.
            BTNOK_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub TXTPassword_TextChanged(sender As Object, e As EventArgs) Handles TXTPassword.TextChanged

    End Sub

    Private Sub frmGenericPassword_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Text = "Taltetra - " & LanguageResource.GetPhrase("Enter Password", Nothing)

        lblDescription.Text = LanguageResource.GetPhrase("Please enter a username and password to gain access to the remote computers", Nothing)

        lblUsername.Text = LanguageResource.GetPhrase("Username", Nothing)
        lblPassword.Text = LanguageResource.GetPhrase("Password", Nothing)

        BTNOK.Text = LanguageResource.GetPhrase("OK", Nothing)
        BTNCancel.Text = LanguageResource.GetPhrase("Cancel", Nothing)
    End Sub

End Class
