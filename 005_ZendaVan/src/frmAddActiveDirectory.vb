' Collects directory connection settings, saves all but the password to user settings, and hands
' them to an ADEnumerator that fills the main form's network tree. A disabled OK button marks work
' in progress: OK disables both buttons, FormClosing refuses user closes while OK is off, and
' WaitDone re-enables them and closes the form once the enumerator calls it back. If the settings
' test fails, the buttons come back at once and the form stays open.
Imports System.DirectoryServices
Imports System.Management

Public Class frmAddActiveDirectory

    ''' <summary>
    ''' Matches WaitDone's signature so WaitDone can re-post itself to the UI thread.
    ''' </summary>
    Private Delegate Sub UpdateUIDelegate_void()

    Public Sub New()

        ' Set before InitializeComponent so controls that inherit the form font pick it up as they
        ' are created.
        Me.Font = System.Drawing.SystemFonts.MessageBoxFont

        InitializeComponent()
    End Sub

    Private Sub frmAddActiveDirectory_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub frmAddActiveDirectory_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then

            ' While OK is disabled, user attempts to close are refused.
            If btnOK.Enabled = False Then

                DevComponents.DotNetBar.MessageBoxEx.Show(Me, LanguageResource.GetPhrase("The directory is being enumerated, please wait", Nothing) & vbNewLine & vbNewLine & LanguageResource.GetPhrase("Note: This may take a few minutes to complete", Nothing), "Taltetra - " & LanguageResource.GetPhrase("Remote Deploy MSi", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Information)

                e.Cancel = True
            End If

        End If

    End Sub

    Private Sub frmAddActiveDirectory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'populate default domain name settings

        If System.Environment.UserDomainName <> My.Computer.Name Then
            TXTdomainName.Text = System.Environment.UserDomainName
        End If

        Me.Text = "Taltetra - " & LanguageResource.GetPhrase("Add Directory", Nothing)
        lblDescription.Text = LanguageResource.GetPhrase("Enter your directory settings. Ensure you enter the fully qualified domain name, otherwise the process will most likely fail", Nothing)
        lblDomainServer.Text = LanguageResource.GetPhrase("Domain Server:", Nothing)
        TXTServerName.WatermarkText = LanguageResource.GetPhrase("Domain Server Name (leave empty to use this computer)", Nothing)
        lblDomainName.Text = LanguageResource.GetPhrase("Domain Name", Nothing)
        TXTdomainName.WatermarkText = LanguageResource.GetPhrase("Domain Name (eg. - Test.Local)", Nothing)
        lblUsername.Text = LanguageResource.GetPhrase("Username:", Nothing)
        TXTUsername.WatermarkText = LanguageResource.GetPhrase("Username", Nothing)
        lblPassword.Text = LanguageResource.GetPhrase("Password:", Nothing)
        TXTPassword.WatermarkText = LanguageResource.GetPhrase("Password", Nothing)

        btnOK.Text = LanguageResource.GetPhrase("OK", Nothing)
        btnCancel.Text = LanguageResource.GetPhrase("Cancel", Nothing)

        ' A saved domain name overrides the environment default only when non-empty; the server
        ' and username always take the saved values.
        If My.Settings.DomainName <> "" Then TXTdomainName.Text = My.Settings.DomainName
        TXTServerName.Text = My.Settings.DomainServer
        TXTUsername.Text = My.Settings.DomainUsername

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        btnOK.Enabled = False
        btnCancel.Enabled = False

        Dim ADEnumerator As ADEnumerator

        ' WaitDone is the completion callback that restores and closes this form.
        ADEnumerator = New ADEnumerator(frmMain.AdvTree_networkPCs, New DoneDelegate(AddressOf WaitDone))


        'This is used to remember the users setting after execution
        My.Settings.DomainName = TXTdomainName.Text
        My.Settings.DomainServer = TXTServerName.Text
        My.Settings.DomainUsername = TXTUsername.Text

        Me.Cursor = Cursors.WaitCursor

        ' Settings are saved before this test, so they persist even when it fails.
        If ADEnumerator.TestDirectorySettings(TXTdomainName.Text, TXTServerName.Text, TXTUsername.Text, TXTPassword.Text, Me) = False Then

            ' On failure the controls are restored so the user can correct the input and retry.
            Me.Cursor = Cursors.Default
            btnOK.Enabled = True
            btnCancel.Enabled = True

        Else
            ' The buttons stay disabled until the enumerator invokes WaitDone.
            ADEnumerator.RefreshADTreeView(False, TXTdomainName.Text, TXTServerName.Text, TXTUsername.Text, TXTPassword.Text)

        End If



    End Sub
    Private Sub WaitDone()
        ' The callback may arrive off the UI thread; BeginInvoke queues this same method there
        ' without blocking the caller.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New UpdateUIDelegate_void(AddressOf WaitDone))
        Else
            ' OK must be re-enabled before Close, or FormClosing would cancel it.
            Me.Cursor = Cursors.Default
            btnCancel.Enabled = True
            btnOK.Enabled = True
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub TXTPassword_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TXTPassword.KeyUp
        If e.KeyCode = Keys.Enter AndAlso btnOK.Enabled Then
            ' The Enabled check stops Enter from starting a second run while one is in progress.
            btnOK_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub TXTPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXTPassword.TextChanged

    End Sub
End Class
