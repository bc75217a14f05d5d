Imports System.Net
Imports System.Reflection
Imports DorbeRo

''' <summary>
''' 012 DorbeRo's jobs D1-D6: frmCollectFile as modMain starts it, with the console agent stand-in
''' (stubs/ConsoleAgent) serving the named pipe in this process. The phrase file is the one beside this
''' test's base folder, where clsLanguageResources reads and writes it. Message boxes are noted and answered by a timer.
''' </summary>
Public Class CollectFileTests
    Implements IDisposable

    ' Built as clsLanguageResources builds it (under the test host the base folder has no closing slash).
    Private Shared ReadOnly PhraseFile As String = AppDomain.CurrentDomain.BaseDirectory & "LanguageResources.txt"
    Private ReadOnly temp As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly messages As New List(Of String)
    Private answering As Timer

    Public Sub New()
        Directory.CreateDirectory(temp)
        ' English, example, French, Spanish, German, Portuguese, Chinese; "View Files" is not in it.
        ' Sorted, the phrases starting with "A" and "a" take turns.
        File.WriteAllText(PhraseFile,
            "Ask For Files" & vbTab & vbTab & "Demander les fichiers" & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf &
            "ask me" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf &
            "Asking" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf &
            "Collect Files" & vbTab & vbTab & "Collecter les fichiers" & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf &
            "Received {0} of {1}" & vbTab & vbTab & "Reçu {0} sur {1}" & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf)
        modMain.LanguageResources = New clsLanguageResources With {.Language = clsLanguageResources.Languages.French}
        modMain.myNamedPipe = New clsNamedPipes(Nothing, 1)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If answering IsNot Nothing Then answering.Stop()
        For Each f In Application.OpenForms.OfType(Of frmCollectFile)().ToArray()
            f.Close()
        Next
        Directory.Delete(temp, True)
        File.Delete(PhraseFile)
    End Sub

    <Fact>
    Public Sub D1_OpensOnTodaysFolderWithTranslatedLabels()
        Dim f = Open()
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\TaltetraDownloads\" & Now.ToString("yyyy-MM-dd"), Find(f, "TextBoxX1").Text)
        Assert.Equal("Taltetra Console - Collecter les fichiers", f.Text)
        Assert.Equal("Demander les fichiers", Find(f, "BTNCollect").Text)
        ' No French for it: the English.
        Assert.Equal("View Files", Find(f, "btnViewDownloadsFolder").Text)
    End Sub

    <Fact>
    Public Sub D2_AskForFilesReceivesTheUsersFiles()
        Dim users = Folder("users")
        File.WriteAllBytes(Path.Combine(users, "a.bin"), Enumerable.Range(0, 300000).Select(Function(i) CByte(i Mod 251)).ToArray())
        File.WriteAllText(Path.Combine(users, "b.txt"), "from the second user")
        Dim collected = Path.Combine(temp, "collected")
        Dim f = Open()
        Find(f, "TextBoxX1").Text = collected
        Dim agent = StartAgent(users)
        Click(f, "BTNCollect")
        Assert.False(Find(f, "BTNCollect").Enabled)
        Assert.True(WaitFor(Function() Find(f, "PBGet").Text = "Reçu 2 sur 2"), Find(f, "PBGet").Text)
        Assert.True(agent.Join(10000))
        Assert.Equal(File.ReadAllBytes(Path.Combine(users, "a.bin")), File.ReadAllBytes(Path.Combine(collected, "a.bin")))
        Assert.Equal("from the second user", File.ReadAllText(Path.Combine(collected, "b.txt")))
        Assert.True(Find(f, "BTNCollect").Enabled)
        Assert.Empty(messages)
        ' Asked again with no agent: the bar and its text start again from nothing.
        Click(f, "BTNCollect")
        Assert.True(WaitFor(Function() Find(f, "PBGet").Text = "Reçu 0 sur 0"), Find(f, "PBGet").Text)
    End Sub

    <Fact>
    Public Sub D2_CollectStaysDisabledWhileNoUserHasSentYet()
        Dim f = Open()
        Find(f, "TextBoxX1").Text = Path.Combine(temp, "collected")
        Dim agent = StartAgent(Folder("nobody"))
        Click(f, "BTNCollect")
        Assert.True(agent.Join(10000))
        Pump(1500)
        Assert.False(Find(f, "BTNCollect").Enabled)
    End Sub

    <Fact>
    Public Sub D2_ADestinationThatIsAFileIsReported()
        Dim f = Open()
        Dim notAFolder = Path.Combine(temp, "file")
        File.WriteAllText(notAFolder, "")
        Find(f, "TextBoxX1").Text = notAFolder
        Click(f, "BTNCollect")
        Assert.StartsWith("The files could not be received, reason: System.IO.IOException", Assert.Single(messages))
    End Sub

    <Fact>
    Public Sub D3_ViewFilesBrowseAndTheOneChoice()
        ' explorer.exe on the PATH notes its command line.
        Dim bin = Folder("bin")
        Dim seen = Path.Combine(temp, "explorer.txt")
        File.WriteAllText(Path.Combine(bin, "explorer.exe"), "#!/bin/sh" & vbLf & "echo ""$*"" > '" & seen & "'" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(bin, "explorer.exe") & """").WaitForExit()
        Dim path0 = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", bin & ":" & path0)
        Try
            Dim f = Open()
            CType(Find(f, "CheckBoxX1"), CheckBox).Checked = False
            Assert.True(CType(Find(f, "CheckBoxX2"), CheckBox).Checked)
            Assert.True(Find(f, "TextBoxX2").Enabled And Find(f, "ButtonX1").Enabled And Not Find(f, "TextBoxX1").Enabled)
            ' Browse: the folder chosen in the dialog becomes the other location.
            Dim chosen = Folder("chosen")
            Dim browser = CType(f.GetType().GetProperty("FolderBrowserDialog1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), FolderBrowserDialog)
            browser.SelectedPath = chosen
            Click(f, "ButtonX1")
            Assert.Equal(chosen, Find(f, "TextBoxX2").Text)
            ' View Files opens the chosen location, made first when it isn't there.
            Find(f, "TextBoxX2").Text = Path.Combine(chosen, "new")
            Click(f, "btnViewDownloadsFolder")
            Assert.True(WaitFor(Function() File.Exists(seen)))
            Assert.True(Directory.Exists(Path.Combine(chosen, "new")))
            Assert.Equal("/n," & Path.Combine(chosen, "new"), File.ReadAllText(seen).Trim())
        Finally
            Environment.SetEnvironmentVariable("PATH", path0)
        End Try
    End Sub

    <Fact>
    Public Sub D4_CloseStopsTheServerAndSavesThePhrases()
        Dim f = Open()
        Find(f, "TextBoxX1").Text = Path.Combine(temp, "collected")
        Click(f, "BTNCollect")
        Dim server = CType(f.GetType().GetField("m_FileSvr", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), FileTransferServer.Server)
        Assert.True(server.Listening)
        f.Close()
        Pump(300)
        Assert.False(server.Listening)
        Dim listener As New Sockets.TcpListener(IPAddress.Any, server.Port)
        listener.Start()
        listener.Stop()
        ' The new phrases are added to the file, which loads whole again (CRLF lines, as it is split).
        Dim lines = File.ReadAllText(PhraseFile).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Contains("View Files" & vbTab & New String(CChar(vbTab), 6), lines)
        Assert.Contains("Ask For Files" & vbTab & vbTab & "Demander les fichiers" & vbTab & New String(CChar(vbTab), 4), lines)
        Dim reloaded As New clsLanguageResources With {.Language = clsLanguageResources.Languages.French}
        Assert.Equal("Collecter les fichiers", reloaded.GetPhrase("Collect Files"))
        Assert.Equal("Reçu 1 sur 3", reloaded.GetPhrase("Received {0} of {1}", "1", "3"))
    End Sub

    <Fact>
    Public Sub D5_PipeServerAnswersItsClients()
        Dim name = "DorbeRoTest" & Path.GetRandomFileName().Replace(".", "")
        Dim server As New clsNamedPipes(Nothing, 1)
        server.StartPipe(name)
        Try
            Assert.True(WaitFor(Function() server.PipeThreadAlive))
            Dim client As New clsNamedPipes(Nothing, 1)
            Assert.Equal("yep got it", client.SendMessageToPipeServer(name, "Test", True))
            Assert.Equal("hahaha", client.SendMessageToPipeServer(name, "COLLECTFILE" & Chr(2) & "ASK" & Chr(1) & "1", True))
            ' No one on the other end: no answer.
            Assert.Equal("", client.SendMessageToPipeServer(name & "x", "Test", True))
        Finally
            server.StopPipe()
        End Try
        Assert.False(server.Running)
        Assert.True(WaitFor(Function() Not server.PipeThreadAlive))
    End Sub

    <Fact>
    Public Sub D6_PlugInMatchesBodyAndHeadRules()
        Dim html = "<html><head><title>Latest news</title></head>" & vbLf & "<body class=""p""><div id=""messenger-latestnews"">" & vbLf & "today</div></body></html>"
        Dim plugIn As New clsExtractPlugIn
        Assert.True(plugIn.DoesPlugInMatchRules(html, "messenger-latestnews", "<title>Latest"))
        ' Each expression is tried against its own part of the page.
        Assert.False(plugIn.DoesPlugInMatchRules(html, "<title>", "<title>"))
        Assert.False(plugIn.DoesPlugInMatchRules(html, "messenger-latestnews", "messenger-latestnews"))
    End Sub

    Private Function Open() As frmCollectFile
        If answering Is Nothing Then
            answering = New Timer With {.Interval = 100}
            AddHandler answering.Tick, AddressOf AnswerDialogs
            answering.Start()
        End If
        Dim f As New frmCollectFile
        f.Show()
        Pump(300)
        Return f
    End Function

    ''' <summary>Notes a message box's text and clicks OK, in a message box or the folder browser.</summary>
    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(d) d.Modal).ToArray()
            Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then messages.Add(CStr(text.GetValue(dialog)))
            dialog.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
        Next
    End Sub

    ''' <summary>The agent stand-in answers one request in this process and pushes the folder's files.</summary>
    Private Shared Function StartAgent(users As String) As Threading.Thread
        Dim agent As New Threading.Thread(Sub() Global.ConsoleAgent.Serve(users, 1)) With {.IsBackground = True}
        agent.Start()
        Threading.Thread.Sleep(300)
        Return agent
    End Function

    Private Function Folder(name As String) As String
        Return Directory.CreateDirectory(Path.Combine(temp, name)).FullName
    End Function

    Private Shared Function Find(f As Form, name As String) As Control
        Return f.Controls.Find(name, True).Single()
    End Function

    Private Shared Sub Click(f As Form, button As String)
        CType(Find(f, button), Button).PerformClick()
        Pump(300)
    End Sub

    Private Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim watch = Stopwatch.StartNew()
        While Not condition() AndAlso watch.ElapsedMilliseconds < 30000
            Pump(50)
        End While
        Return condition()
    End Function

    Private Shared Sub Pump(milliseconds As Integer)
        Dim watch = Stopwatch.StartNew()
        While watch.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub
End Class
