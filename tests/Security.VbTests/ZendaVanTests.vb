Imports System.Reflection
Imports System.Runtime.InteropServices
Imports DevComponents.AdvTree

''' <summary>
''' 005 ZendaVan's jobs Z1-Z5. Z1 starts the exe as the README does (its language comes from the command
''' line); the others use the running main window as the program's other forms find it (frmMain's
''' default instance). Message boxes are noted and answered by a timer; the directory is stubs/ldap.
''' </summary>
Public Class ZendaVanTests

    Private ReadOnly messages As New List(Of String)
    Private answering As Timer
    Private main As ZendaVan.frmMain

    <Fact>
    Public Sub Z1_StartsInTheLanguageOfTheCommandLineWithThePhrasesBesideTheExe()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim child As Process = Nothing
        Try
            For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll").Concat({Beside("ZendaVan.exe")})
                File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
            Next
            ' No netapi32 here: browsing the network fails, and the please-wait form must close all the same.
            File.WriteAllText(Path.Combine(folder, "LanguageResources.txt"),
                "Remote Deploy MSi" & vbTab & vbTab & "Déploiement MSi" & vbTab & "Implementación MSi" & vbTab & "MSi-Fernverteilung" & vbTab & vbTab & vbTab & vbCrLf &
                "Install Now" & vbTab & vbTab & "Installer" & vbTab & "Instalar" & vbTab & "Jetzt installieren" & vbTab & vbTab & vbTab & vbCrLf)
            child = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(folder, "ZendaVan.exe") & """ /5") With {.UseShellExecute = False})
            Dim names As List(Of String) = Nothing
            Dim watch = Stopwatch.StartNew()
            Do
                Threading.Thread.Sleep(500)
                names = WindowNames()
            Loop Until (names.Contains("Jetzt installieren") AndAlso Not names.Contains("Searching the network for computers, please wait...")) OrElse watch.ElapsedMilliseconds > 40000
            Assert.Contains("Taltetra - MSi-Fernverteilung", names)
            Assert.Contains("Jetzt installieren", names)
            ' A phrase the file has no German for stays English.
            Assert.Contains("Manual Add", names)
            Assert.DoesNotContain("Searching the network for computers, please wait...", names)
        Finally
            If child IsNot Nothing Then
                If Not child.HasExited Then child.Kill()
                child.WaitForExit()
            End If
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub Z2_OnShownTheNetworkGroupListsTheComputersNetServerEnumGives()
        OnOwnThread(Sub()
            OpenMain()
            ' The Windows API stand-in answers NetServerEnum from /etc/hosts, which always names localhost.
            Dim network As Node = Tree("AdvTree_networkPCs").FindNodeByName("Network")
            Assert.Contains("localhost", network.Nodes.Select(Function(n) n.Name))
            Assert.All(network.Nodes, Sub(n) Assert.Equal("PC", n.TagString))
            Assert.Empty(Application.OpenForms.OfType(Of ZendaVan.frmPleaseWait)())
        End Sub)
    End Sub

    <Fact>
    Public Sub Z3_ManualAddPutsNamesAndAnAddressRangeTickedUnderManuallyAdded()
        OnOwnThread(Sub()
            OpenMain()
            Dim add As New ZendaVan.frmManualAdd
            add.Show()
            Pump()
            Find(add, "TXTComputerName").Text = "LAB-PC1,LAB-PC2"
            Find(add, "txtIP1").Text = "10.0.0.254"
            Find(add, "TXTIP2").Text = "10.0.1.2"
            Click(add, "btnOK")
            ' .255 and .0 are skipped where the range crosses into the next third octet.
            Dim added = {"LAB-PC1", "LAB-PC2", "10.0.0.254", "10.0.1.1", "10.0.1.2"}
            Dim group As Node = Tree("AdvTree_networkPCs").FindNodeByName("ManuallyAdded")
            Assert.Equal(added, group.Nodes.Select(Function(n) n.Text))
            Assert.All(group.Nodes, Sub(n) Assert.True(n.Checked))
            Assert.Equal(added, Rows())
            Assert.Equal("5 computers selected", Find(main, "LBLPCCount").Text)

            ' Nothing entered adds nothing; a name already in the tree is not added twice.
            add = New ZendaVan.frmManualAdd
            add.Show()
            Pump()
            Click(add, "btnOK")
            main.AddComputersManually(New List(Of String) From {"LAB-PC2"})
            Assert.Equal(added, group.Nodes.Select(Function(n) n.Text))
            Assert.Equal(added, Rows())

            ' A range with no end keeps the typed names in their box; names after ", " are added without the space.
            add = New ZendaVan.frmManualAdd
            add.Show()
            Pump()
            Find(add, "TXTComputerName").Text = "LAB-PC3, LAB-PC4"
            Find(add, "txtIP1").Text = "10.0.0.1"
            Click(add, "btnOK")
            Assert.Equal("LAB-PC3, LAB-PC4", Find(add, "TXTComputerName").Text)
            Find(add, "txtIP1").Text = ""
            Click(add, "btnOK")
            Assert.Equal(added.Concat({"LAB-PC3", "LAB-PC4"}), group.Nodes.Select(Function(n) n.Text))
        End Sub)
    End Sub

    <Fact>
    Public Sub Z4_AddDomainFillsTheTreeWithTheDirectorysComputers()
        Dim data As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim port As String = Slapd("start", data)
        Try
            OnOwnThread(Sub()
                OpenMain()
                Dim ad = OpenDirectoryForm(port, "Passw0rd")
                Click(ad, "btnOK")
                Dim watch = Stopwatch.StartNew()
                While Not ad.IsDisposed AndAlso watch.ElapsedMilliseconds < 30000
                    Pump()
                End While
                Assert.True(ad.IsDisposed, "the form closes when the enumeration is done")
                Assert.Empty(messages)
                Dim domain As Node = Tree("AdvTree_networkPCs").FindNodeByText("test.local")
                Assert.Equal({"COMPUTERS/OFFICE-PC01", "LABS/LAB1/LAB1-PC01", "LABS/LAB1/LAB1-PC02", "LABS/LAB1/LAB1-PC03", "LABS/LIBRARY/LIB-PC01"},
                             Leaves(domain, "").OrderBy(Function(s) s, StringComparer.Ordinal))
                ' The computers tick into the install list like any other.
                domain.Checked = True
                Pump()
                Assert.Equal({"LAB1-PC01", "LAB1-PC02", "LAB1-PC03", "LIB-PC01", "OFFICE-PC01"}, Rows().OrderBy(Function(s) s, StringComparer.Ordinal))
            End Sub)
        Finally
            Slapd("stop", data)
            Directory.Delete(data, True)
        End Try
    End Sub

    <Fact>
    Public Sub Z4_WrongPasswordOrNoServerGiveAMessageAndTheFormStaysOpen()
        Dim data As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim port As String = Slapd("start", data)
        Try
            OnOwnThread(Sub()
                OpenMain()
                Dim ad = OpenDirectoryForm(port, "wrong")
                Click(ad, "btnOK")
                Find(ad, "TXTServerName").Text = "127.0.0.1:1"
                Click(ad, "btnOK")
                Const Unable As String = "Unable to connect to the directory, please check the settings you have entered" & vbCrLf & vbCrLf
                Assert.Equal({Unable & "Invalid Credentials", Unable & "Connect Error"}, messages.Select(Function(m) m.Replace(vbLf, vbCrLf).Replace(vbCr & vbCrLf, vbCrLf)))
                Assert.False(ad.IsDisposed)
                Assert.True(Find(ad, "btnOK").Enabled)
                Assert.Null(Tree("AdvTree_networkPCs").FindNodeByText("test.local"))
                ad.Close()
            End Sub)
        Finally
            Slapd("stop", data)
            Directory.Delete(data, True)
        End Try
    End Sub

    <Fact>
    Public Sub Z5_TheInstallListFollowsTheTicksRemoveAndClear()
        OnOwnThread(Sub()
            OpenMain()
            main.AddComputersManually(New List(Of String) From {"A", "B", "C"})
            Dim group As Node = Tree("AdvTree_networkPCs").FindNodeByName("ManuallyAdded")
            Dim pc = Function(name As String) Tree("AdvTree_networkPCs").FindNodeByName(name)
            pc("B").Checked = False
            Assert.Equal({"A", "C"}, Rows())
            ' Ticking the group brings its computers in once each.
            group.Checked = True
            Assert.Equal({"A", "C", "B"}, Rows())
            Assert.Equal("3 computers selected", Find(main, "LBLPCCount").Text)
            ' A double click removes the selected row by unticking its computer.
            Dim install = Tree("AdvTree_InstallPCs")
            Dim view = install.Controls.OfType(Of TreeView)().First()
            Dim rowA = install.Nodes(0)
            Mouse(view, "OnMouseDown", rowA)
            Mouse(view, "OnMouseDoubleClick", rowA)
            Assert.Equal({"C", "B"}, Rows())
            Assert.False(pc("A").Checked)
            Assert.False(group.Checked)
            Click(main, "BTNClear")
            Assert.Empty(Rows())
            Assert.All(group.Nodes, Sub(n) Assert.False(n.Checked))
            Assert.Equal("0 computers selected", Find(main, "LBLPCCount").Text)
        End Sub)
    End Sub

    <Fact>
    Public Sub ClearAlsoDropsARowWithNoComputerInTheTreeBehindIt()
        OnOwnThread(Sub()
            OpenMain()
            main.AddComputersManually(New List(Of String) From {"A"})
            Tree("AdvTree_InstallPCs").Nodes.Add(New Node With {.Text = "ORPHAN"})
            Click(main, "BTNClear")
            Assert.Empty(Rows())
        End Sub)
    End Sub

    ' ---- helpers ----

    ''' <summary>The main window as the other forms reach it: frmMain's default instance, shown.</summary>
    Private Sub OpenMain()
        If answering Is Nothing Then
            answering = New Timer With {.Interval = 100}
            AddHandler answering.Tick, AddressOf AnswerMessages
            answering.Start()
        End If
        Dim project As Type = GetType(ZendaVan.frmMain).Assembly.GetType("ZendaVan.My.MyProject")
        Dim forms As Object = project.GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        main = CType(forms.GetType().GetProperty("frmMain").GetValue(forms), ZendaVan.frmMain)
        main.Show()
        Pump()
    End Sub

    Private Function OpenDirectoryForm(port As String, password As String) As Form
        Dim ad As New ZendaVan.frmAddActiveDirectory
        ad.Show()
        Pump()
        Find(ad, "TXTdomainName").Text = "test.local"
        Find(ad, "TXTServerName").Text = "127.0.0.1:" & port
        Find(ad, "TXTUsername").Text = "CN=ADMINISTRATOR,CN=USERS,DC=TEST,DC=LOCAL"
        Find(ad, "TXTPassword").Text = password
        Return ad
    End Function

    ''' <summary>Notes a message box's text and clicks its OK.</summary>
    Private Sub AnswerMessages(sender As Object, e As EventArgs)
        For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(d) d.Modal).ToArray()
            Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text Is Nothing Then Continue For
            messages.Add(CStr(text.GetValue(dialog)))
            dialog.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
        Next
    End Sub

    Private Shared Function Slapd(action As String, data As String) As String
        Dim script As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "ldap", "slapd.sh"))
        Dim psi As New ProcessStartInfo("bash", """" & script & """ " & action & " """ & data & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p As Process = Process.Start(psi)
            Dim errors = p.StandardError.ReadToEndAsync()
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.True(p.ExitCode = 0, "slapd.sh " & action & ": " & errors.Result)
            Return output.Trim()
        End Using
    End Function

    Private Shared Function Leaves(node As Node, path As String) As IEnumerable(Of String)
        If node.Nodes.Count = 0 Then Return {path.TrimStart("/"c)}
        Return node.Nodes.SelectMany(Function(n) Leaves(n, path & "/" & n.Text))
    End Function

    Private Function Rows() As String()
        Return Tree("AdvTree_InstallPCs").Nodes.Select(Function(n) n.Text).ToArray()
    End Function

    Private Function Tree(name As String) As AdvTree
        Return CType(Find(main, name), AdvTree)
    End Function

    Private Shared Function Find(f As Form, name As String) As Control
        Return f.Controls.Find(name, True).First()
    End Function

    Private Shared Sub Click(f As Form, button As String)
        CType(Find(f, button), Button).PerformClick()
        Pump()
    End Sub

    Private Shared Sub Mouse(view As TreeView, method As String, node As Node)
        Dim args As New MouseEventArgs(MouseButtons.Left, If(method = "OnMouseDown", 1, 2), node.Bounds.X + 2, node.Bounds.Y + 2, 0)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {args})
        Pump()
    End Sub

    Private Shared Sub Pump()
        Dim watch = Stopwatch.StartNew()
        While watch.ElapsedMilliseconds < 300
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Private Shared Function Beside(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name)
    End Function

    ' The names of the X windows on the display (Mono gives each form and control one, named by its text).
    Private Shared Function WindowNames() As List(Of String)
        Dim names As New List(Of String)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Try
            AddNames(display, XDefaultRootWindow(display), names)
        Finally
            XCloseDisplay(display)
        End Try
        Return names
    End Function

    Private Shared Sub AddNames(display As IntPtr, w As IntPtr, names As List(Of String))
        Dim name As IntPtr
        If XFetchName(display, w, name) <> 0 AndAlso name <> IntPtr.Zero Then
            names.Add(Marshal.PtrToStringAnsi(name))
            XFree(name)
        End If
        Dim root, parent, children As IntPtr
        Dim count As Integer
        If XQueryTree(display, w, root, parent, children, count) = 0 Then Return
        For i As Integer = 0 To count - 1
            AddNames(display, Marshal.ReadIntPtr(children, i * IntPtr.Size), names)
        Next
        If children <> IntPtr.Zero Then XFree(children)
    End Sub

    ''' <summary>
    ''' Runs a test's steps on a thread of their own that owns the windows they open and closes them at the
    ''' end, so no window outlives its test or is touched from another thread.
    ''' </summary>
    Private Sub OnOwnThread(steps As Action)
        Dim fault As Exception = Nothing
        Dim t As New Threading.Thread(
            Sub()
                Try
                    steps()
                Catch ex As Exception
                    fault = ex
                Finally
                    If main IsNot Nothing Then
                        main.Close()
                        main.Dispose()
                    End If
                    If answering IsNot Nothing Then answering.Dispose()
                    Pump()
                End Try
            End Sub)
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        t.Join()
        If fault IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(fault).Throw()
    End Sub
End Class
