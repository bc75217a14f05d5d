''' <summary>
''' Dialog that asks the users' machines to send files back, then receives them into a dated
''' TaltetraDownloads folder and shows the progress.
''' </summary>
Public Class frmCollectFile
    Inherits DevComponents.DotNetBar.Office2007Form
    'Initialise the form
    Public Sub New()
        'set the font of the form
        Font = SystemFonts.MessageBoxFont
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Created on the first collect, reused by later ones, and stopped and cleared when the form
    ''' closes.
    ''' </summary>
    Dim m_FileSvr As FileTransferServer.Server
    ''' <summary>
    ''' Set on load to the Documents path plus \TaltetraDownloads\ and today's date as yyyy-MM-dd.
    ''' </summary>
    Dim m_DownloadsLocation As String = "" 'Set in Load, without a slash at the end
    Dim m_DownloadsLocationOther As String = ""

#Region " Main functions "

    Private Sub BTNCollect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNCollect.Click
        Try
            If CheckBoxX1.Checked = True Then
                ' CreateDirectory leaves an existing folder as it is, so this can run on every
                ' click.
                If System.IO.Directory.Exists(TextBoxX1.Text) = False Then
                    System.IO.Directory.CreateDirectory(TextBoxX1.Text)
                End If
            Else
                If System.IO.Directory.Exists(TextBoxX2.Text) = False Then
                    System.IO.Directory.CreateDirectory(TextBoxX2.Text)
                End If
            End If

            ' The tick handler exits while m_FileSvr is Nothing, so starting the timer before the
            ' server exists is harmless.
            tmrCheckProgress.Start()
            ' The previous listen is stopped before the same server is set up and listens again.
            If m_FileSvr IsNot Nothing Then
                m_FileSvr.Stop()
            Else
                m_FileSvr = New FileTransferServer.Server
            End If
            ' Both counters start at zero, so the progress bar starts fresh for each request.
            m_FileSvr.NumClientsDone = 0
            m_FileSvr.NumClientsTotal = 0

            m_FileSvr.Direction = FileTransferDll.FileDirection.RECV

            'Set up the port, folder and file name which we will want to collect on the other end
            m_FileSvr.Port = GetSparePort(30020)
            m_FileSvr.FileName = ""
            Dim ResponseFromClient As String
            Dim ToSend As String
            Dim DestFolder As String = ""

            'Set up the recv folder, make sure it ends with a slash
            If CheckBoxX1.Checked = True Then
                DestFolder = TextBoxX1.Text
                ' An empty path has already thrown at CreateDirectory above, and the Catch below
                ' reports it.
                If DestFolder.Substring(DestFolder.Length - 1, 1) <> "\" Then
                    ' For example, D:\Files becomes D:\Files\.
                    m_FileSvr.RecvFolder = DestFolder & "\"
                Else
                    m_FileSvr.RecvFolder = DestFolder
                End If

            Else
                DestFolder = TextBoxX2.Text
                If DestFolder.Substring(DestFolder.Length - 1, 1) <> "\" Then
                    m_FileSvr.RecvFolder = DestFolder & "\"
                Else
                    m_FileSvr.RecvFolder = DestFolder
                End If

            End If

            'No status or progress delegates, as we dont want to send a message to the console here
            m_FileSvr.TheStatusDelegate = Nothing
            m_FileSvr.TheProgressDelegate = Nothing

            'Set up the listener
            m_FileSvr.Listen("TaltetraFileTransfer")

            'Send instruction to client as to what the port is.

            ToSend = "COLLECTFILE" & Chr(2) & "ASK" & Chr(1) & m_FileSvr.Port
            ' The message is COLLECTFILE, Chr(2), ASK, Chr(1), then the port, for example the port
            ' 30020. The pipe name is IMPERONPC followed by this session's ID.
            ResponseFromClient = myNamedPipe.SendMessageToPipeServer("IMPERONPC" & clsUtils.GetSessionIDOfApplication(), ToSend, True)
            ' An empty reply keeps Collect enabled. Any other reply disables it until the tick
            ' sees every client done.
            If ResponseFromClient = "" Then
                BTNCollect.Enabled = True
            Else
                BTNCollect.Enabled = False
                Exit Sub

            End If

        Catch ex As Exception
            DevComponents.DotNetBar.MessageBoxEx.Show(Me, "The files could not be received, reason: " & ex.ToString, "Taltetra - Collect Files", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, True)
        End Try

    End Sub

#End Region

    Private Sub frmCollectFile_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error Resume Next
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' The timer is stopped before the server is cleared, so no tick reads a server that is being
    ''' stopped.
    ''' </summary>
    Private Sub FRMCollectFile_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        LanguageResources.SaveChanges(False)
        tmrCheckProgress.Stop()
        If m_FileSvr IsNot Nothing Then
            m_FileSvr.Stop()
            m_FileSvr = Nothing
        End If
    End Sub


#Region " Form Load "
    Private Sub FRMCollectFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try


            If gbl_IsCorporateVersion = True Then
                Me.StyleManager1.ManagerStyle = DevComponents.DotNetBar.eStyle.VisualStudio2010Blue
                Me.StyleManager1.ManagerColorTint = System.Drawing.Color.FromArgb(CType(CType(50, Byte), Integer), CType(CType(50, Byte), Integer), CType(CType(50, Byte), Integer))
            End If
            Me.Icon = System.Drawing.Icon.FromHandle(My.Resources.send_file.GetHicon)
            DevComponents.DotNetBar.MessageBoxEx.EnableGlass = False
            DevComponents.DotNetBar.MessageBoxEx.UseSystemLocalizedString = True
            m_DownloadsLocation = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            ' Drops a trailing backslash so the appended \TaltetraDownloads\ does not double it. An
            ' empty path throws here, and the empty Catch then skips the rest of the setup.
            If m_DownloadsLocation.Substring(m_DownloadsLocation.Length - 1, 1) = "\" Then m_DownloadsLocation = m_DownloadsLocation.Substring(0, m_DownloadsLocation.Length - 1)
            m_DownloadsLocation = m_DownloadsLocation & "\TaltetraDownloads\" & Now.ToString("yyyy-MM-dd")
            ' Replace collapses the doubled slash when HOMEPATH ends in one. For example, C: plus
            ' \ gives C:\\TaltetraDownloads, which becomes C:\TaltetraDownloads.
            m_DownloadsLocationOther = (Environment.GetEnvironmentVariable("HOMEDRIVE") & Environment.GetEnvironmentVariable("HOMEPATH") & "\TaltetraDownloads" & "\" & Now.ToString("yyyy-MM-dd")).Replace("\\", "\")
            TextBoxX1.Text = m_DownloadsLocation
            TextBoxX2.Text = m_DownloadsLocationOther
            Me.Text = "Taltetra Console - " & LanguageResources.GetPhrase("Collect Files", Nothing)
            Me.lblDescription.Text = LanguageResources.GetPhrase("Collected files can be found in your My Documents area under the folder 'TaltetraDownloads'. Collected files will be in date order.", Nothing)
            Me.BTNCollect.Text = LanguageResources.GetPhrase("Ask For Files", Nothing)
            Me.btnViewDownloadsFolder.Text = LanguageResources.GetPhrase("View Files", Nothing)
            Me.lblDownloadLocation.Text = LanguageResources.GetPhrase("Save collected files to", Nothing) & ":"
            Me.CheckBoxX1.Text = LanguageResources.GetPhrase("'My Documents' area", Nothing)
            Me.CheckBoxX2.Text = LanguageResources.GetPhrase("Your home drive or other location", Nothing)
            Me.ButtonX1.Text = LanguageResources.GetPhrase("Browse", Nothing)
        Catch ex As Exception

        End Try
    End Sub
#End Region


    Private Sub btnViewDownloadsFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewDownloadsFolder.Click
        Dim DestFolder As String = ""
        Try
            If CheckBoxX1.Checked = True Then
                If System.IO.Directory.Exists(TextBoxX1.Text) = False Then
                    System.IO.Directory.CreateDirectory(TextBoxX1.Text)
                End If
                DestFolder = TextBoxX1.Text
            Else
                If System.IO.Directory.Exists(TextBoxX2.Text) = False Then
                    System.IO.Directory.CreateDirectory(TextBoxX2.Text)
                End If
                DestFolder = TextBoxX2.Text
            End If

        Catch ex As Exception
        End Try

        Try
            ' Quotes are stripped so the path stays one quoted argument. Wait is False, so this
            ' returns at once.
            Shell("explorer.exe /n,""" & DestFolder.Replace("""", "") & """", AppWinStyle.NormalFocus, False, -1)
        Catch ex As Exception
            DevComponents.DotNetBar.MessageBoxEx.Show(Me, LanguageResources.GetPhrase("The downloads folder could not be accessed", Nothing), "Taltetra Console -" & LanguageResources.GetPhrase("View Downloads Folder", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub tmrCheckProgress_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrCheckProgress.Tick
        If m_FileSvr Is Nothing Then Exit Sub
        Dim NumClientsTotal As Integer = m_FileSvr.NumClientsTotal
        Dim NumClientsDone As Integer = m_FileSvr.NumClientsDone

        ' Maximum is set before Value so a new count is never set above the old maximum. A new maximum
        ' rewrites the text too, as it may pull Value down to the new count itself.
        Dim TotalChanged As Boolean = Me.PBGet.Maximum <> NumClientsTotal
        If TotalChanged Then Me.PBGet.Maximum = NumClientsTotal
        If TotalChanged OrElse Me.PBGet.Value <> NumClientsDone Then
            Me.PBGet.Value = NumClientsDone
            Me.PBGet.TextVisible = True
            Me.PBGet.Text = LanguageResources.GetPhrase("Received {0} of {1}", CStr(NumClientsDone), CStr(NumClientsTotal))
            Me.PBGet.Refresh()
            Application.DoEvents()
        End If

        'Add ability to ask for more files
        If NumClientsTotal = NumClientsDone Then
            ' Not while no client is counted yet, for example right after the counters are reset.
            If NumClientsTotal > 0 AndAlso Me.BTNCollect.Enabled = False Then Me.BTNCollect.Enabled = True
        Else
            If Me.BTNCollect.Enabled = True Then Me.BTNCollect.Enabled = False
        End If
    End Sub

    Private Sub CheckBoxX1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxX1.CheckedChanged
        ' These act as radio buttons. Unticking the Documents option ticks the other one, and
        ' Browse is available only for the other location.
        TextBoxX1.Enabled = CheckBoxX1.Checked
        CheckBoxX2.Checked = Not CheckBoxX1.Checked
        ButtonX1.Enabled = Not CheckBoxX1.Checked
    End Sub

    Private Sub CheckBoxX2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxX2.CheckedChanged
        TextBoxX2.Enabled = CheckBoxX2.Checked
    End Sub

    Private Sub FolderBrowserDialog1_HelpRequest(ByVal sender As Object, ByVal e As System.EventArgs) Handles FolderBrowserDialog1.HelpRequest

    End Sub

    Private Sub ButtonX1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonX1.Click
        Try
            FolderBrowserDialog1.ShowDialog()
            ' Only a non-empty path replaces the text.
            If FolderBrowserDialog1.SelectedPath.Length > 0 Then TextBoxX2.Text = FolderBrowserDialog1.SelectedPath
        Catch ex As Exception
        End Try
    End Sub

End Class
