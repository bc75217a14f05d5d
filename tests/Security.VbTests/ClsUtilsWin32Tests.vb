' W2: clsUtils' Windows lookups (through stubs/win32) give this machine's facts; W1: version of an .msi.
Public Class ClsUtilsWin32Tests

    ' The login session of a process (logind's audit session id); none is session 0, as a Windows service.
    Private Shared Function SessionOf(pid As Integer) As Integer
        Dim id = CLng(File.ReadAllText("/proc/" & pid & "/sessionid").Trim())
        Return If(id >= UInteger.MaxValue, 0, CInt(id))
    End Function

    Private Shared Function SessionFact(id As Integer, key As String) As String
        Dim file = "/run/systemd/sessions/" & id
        If id = 0 OrElse Not IO.File.Exists(file) Then Return ""
        Return IO.File.ReadAllLines(file).Where(Function(l) l.StartsWith(key & "=")).Select(Function(l) l.Substring(key.Length + 1)).FirstOrDefault()
    End Function

    <Fact>
    Public Sub W2_SessionsOfThisProcessAndOfProcessesByName()
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim probe = Path.Combine(folder, "w2probe.exe")
        File.Copy("/bin/sleep", probe)
        Dim child = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo(probe, "30") With {.UseShellExecute = False})
        Try
            Dim mine = SessionOf(Diagnostics.Process.GetCurrentProcess().Id)
            Assert.Equal(mine, clsUtils.GetSessionIDOfApplication())

            Dim found As List(Of Integer) = Nothing
            For i = 1 To 50
                found = clsUtils.GetProcessIDsFromProcessName("w2probe")
                If found.Contains(child.Id) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal({child.Id}, found.ToArray())
            Assert.Equal(mine, clsUtils.GetSessionOfProcessID(child.Id))
            Assert.Empty(clsUtils.GetProcessIDsFromProcessName("no-such-program"))

            child.Kill()
            child.WaitForExit()
            Assert.Equal(-1, clsUtils.GetSessionOfProcessID(child.Id))
        Finally
            If Not child.HasExited Then child.Kill()
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub W2_SessionListAndRemoteClientOfThisSession()
        Dim mine = SessionOf(Diagnostics.Process.GetCurrentProcess().Id)
        Dim active = New List(Of String)
        If Directory.Exists("/run/systemd/sessions") Then
            For Each f In Directory.GetFiles("/run/systemd/sessions")
                Dim id As Integer
                If Integer.TryParse(Path.GetFileName(f), id) AndAlso {"active", "online"}.Contains(SessionFact(id, "STATE")) Then active.Add(id.ToString())
            Next
        End If
        Assert.Equal(active.OrderBy(Function(s) s), clsUtils.GetAllSessionIDs().OrderBy(Function(s) s))

        ' The session of this process, also when no session is on the console.
        Assert.Equal(mine, clsUtils.GetTSClientSessionID)
        Assert.Equal(SessionFact(mine, "USER"), clsUtils.GetTSClientUsername)
        Dim remote = SessionFact(mine, "REMOTE") = "1"
        Assert.Equal(If(remote, 2, 0), clsUtils.GetTSClientType)
        Assert.Equal(If(remote, SessionFact(mine, "REMOTE_HOST"), ""), clsUtils.GetTSClientHostname)
        If Not remote Then Assert.Equal("0.0.0.0", clsUtils.GetTSClientAddress)
    End Sub

    <Fact>
    Public Sub W2_FullNameFromThePasswdComment()
        ' An account whose comment (GECOS) differs from its name, e.g. Debian's "list".
        Dim entry = File.ReadAllLines("/etc/passwd").Select(Function(l) l.Split(":"c)).
            First(Function(p) p(4).Split(","c)(0) <> "" AndAlso p(4).Split(","c)(0) <> p(0))
        Assert.Equal(entry(4).Split(","c)(0), clsUtils.GetFullNameForUsername(Environment.MachineName, entry(0)))
        Assert.Equal("no-such-user", clsUtils.GetFullNameForUsername(Environment.MachineName, "no-such-user"))
        Assert.Equal(entry(0), clsUtils.GetFullNameForUsername("no-such-host.invalid", entry(0)))
    End Sub

    <Fact>
    Public Sub W1_VersionOfAnMsiFromItsPropertyTable()
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Try
            File.WriteAllText(Path.Combine(folder, "Property.idt"),
                "Property" & vbTab & "Value" & vbCrLf & "s72" & vbTab & "l0" & vbCrLf & "Property" & vbTab & "Property" & vbCrLf &
                "ProductName" & vbTab & "Probe" & vbCrLf & "ProductVersion" & vbTab & "3.4.12" & vbCrLf)
            Dim msi = Path.Combine(folder, "probe.msi")
            Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("msibuild", """" & msi & """ -i """ & Path.Combine(folder, "Property.idt") & """") With {.UseShellExecute = False}).WaitForExit()
            Assert.Equal("3412", clsUtils.GetFileVersion(msi))

            Dim notMsi = Path.Combine(folder, "broken.msi")
            File.WriteAllText(notMsi, "not an installer database")
            Assert.Equal("0", clsUtils.GetFileVersion(notMsi))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
