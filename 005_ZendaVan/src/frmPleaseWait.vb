''' <summary>
''' Shown by frmMain while the network is enumerated.
''' </summary>
Public Class frmPleaseWait

    Private Sub frmPleaseWait_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Taltetra - " & LanguageResource.GetPhrase("Remote Deploy MSi")
        Me.lblWait.Text = LanguageResource.GetPhrase("Searching the network for computers, please wait...")
    End Sub

End Class
