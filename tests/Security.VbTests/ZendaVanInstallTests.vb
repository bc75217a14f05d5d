Imports System.Management
Imports DevComponents.AdvTree
Imports ZendaVan

''' <summary>
''' 005 ZendaVan's Install Now (Z6) through clsInstallationQueue, fed as frmMain feeds it: one row a
''' computer in the install list, then ping, the admin share (clsConnectToComp2 on the stubs/win32 mpr
''' entries; \\host\c$ lies at /host/c$ under MONO_IOMAP=all), the copy and Win32_Product.Install
''' (stubs/Management). The package is built with msitools' wixl from Data/TaltetraClientSetup.wxs.
''' </summary>
Public Class ZendaVanInstallTests
    Implements IDisposable
    Private Const Unresolvable As String = "no-such-computer.invalid"
    Private Const Success As String = "Installation Successful: OK (Taltetra may take up to 10 minutes to start)"

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "zv-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' The remote machine's C$ share: the folder the stand-ins take for \\127.0.0.1\c$.
        Directory.CreateDirectory("/127.0.0.1/c$")
        Dim lr = GetType(clsInstallationQueue).Assembly.GetType("ZendaVan.ModMain").GetField("LanguageResource")
        If lr.GetValue(Nothing) Is Nothing Then lr.SetValue(Nothing, New clsLanguageResources())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub Z6_InstallNowPutsThePackageOnEachComputer()
        Dim rows = Install({"127.0.0.1", Unresolvable}, Package("TaltetraClientSetup.msi"), "127.0.0.1", "Administrator", "secret")

        Assert.Equal({"Pinging...", "PING Reply, OK", "Copying Installation Files ...", "Installing now ...", Success}, rows("127.0.0.1"))
        Assert.True(File.Exists("/127.0.0.1/c$/TaltetraClientSetup.msi"))
        Dim products = New ManagementObjectSearcher(New ManagementScope("\\127.0.0.1\root\CIMV2"), New SelectQuery("Win32_Product", "Name='Taltetra Client'")).Get()
        Assert.Equal(1, products.Count)

        ' A name that does not resolve stops at the ping, with the reason in the row.
        Dim failed = rows(Unresolvable)
        Assert.Equal(2, failed.Length)
        Assert.Equal("Pinging...", failed(0))
        Assert.NotEmpty(failed(1))
        Assert.DoesNotContain("PING", failed(1))
    End Sub

    <Fact>
    Public Sub Z6_CopyErrorsAreShownInTheRow()
        ' A package that is not there.
        Dim missing = folder & "\TaltetraClientSetup.msi"
        Dim row = Install({"127.0.0.1"}, missing, "")("127.0.0.1")
        Assert.Equal("Copying Installation Files ...", row(row.Length - 2))
        Assert.StartsWith("Copy Error: (Copy Exception) ", row.Last())
        Assert.Contains("TaltetraClientSetup.msi", row.Last())

        ' A computer without the C$ share: clsConnectToComp2's text, nothing copied.
        row = Install({"localhost"}, Package("TaltetraClientSetup.msi"), "")("localhost")
        Assert.Equal("Copy Error: The network name \\localhost\c$ cannot be found", row.Last())
    End Sub

    <Fact>
    Public Sub Z6_InstallErrorCodesAndTheClientReinstall()
        ' Not an installer package: Windows Installer's 1620.
        Dim broken = folder & "\Broken.msi"
        File.WriteAllText(Path.Combine(folder, "Broken.msi"), "not a package")
        Assert.Equal("Install Error: This installation package Broken.msi could not be opened, please verify that it is a valid MSI package.",
                     Install({"127.0.0.1"}, broken, "")("127.0.0.1").Last())

        ' The client package again: 1603 (already installed) is met by an Uninstall and one more try.
        Dim client = Package("TaltetraClientSetup.msi")
        Install({"127.0.0.1"}, client, "")
        Assert.Equal(Success, Install({"127.0.0.1"}, client, "")("127.0.0.1").Last())

        ' The same product under another package name, picked with Browse (a path with slashes under Mono),
        ' is copied by its file name and gets no second try: the code is shown.
        Dim other = Path.Combine(folder, "Package.msi")
        File.Copy(Path.Combine(folder, "TaltetraClientSetup.msi"), Path.Combine(folder, "Package.msi"))
        Assert.Equal("Install Error: Please see <a href='http://www.softwarevendor.example/MsiErrorCodes.asp'>MSDN Error Codes</a> for Error code: 1603",
                     Install({"127.0.0.1"}, other, "")("127.0.0.1").Last())
    End Sub

    ''' <summary>
    ''' Builds the test package with wixl into the test's folder under the given name; the path is joined
    ''' with a backslash, as frmChoosePackage joins its suggestion (CopyMSI keeps what follows the last one).
    ''' </summary>
    Private Function Package(name As String) As String
        Dim msi = Path.Combine(folder, name)
        Dim wxs = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "TaltetraClientSetup.wxs")
        Using p = Process.Start(New ProcessStartInfo("wixl", "-o """ & msi & """ """ & wxs & """") With {.UseShellExecute = False})
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
        Return folder & "\" & name
    End Function

    ''' <summary>
    ''' Runs Install Now's queue on an install list of these computers, as frmMain's rows ("Ready" in the
    ''' status column), and gives each row's status history (its tooltip) line by line. The credentials are
    ''' those typed into frmGenericPassword, which may be left blank.
    ''' </summary>
    Private Shared Function Install(computers As String(), msi As String, serverIP As String, Optional username As String = "", Optional password As String = "") As Dictionary(Of String, String())
        Using f As New Form, tree As New AdvTree, tip As New DevComponents.DotNetBar.SuperTooltip
            tree.Columns.Add(New ColumnHeader())
            tree.Columns.Add(New ColumnHeader())
            For Each c In computers
                Dim n As New Node With {.Text = c}
                n.Cells.Add(New Cell("Ready"))
                tree.Nodes.Add(n)
            Next
            f.Controls.Add(tree)
            f.Show()

            Dim queue As New clsInstallationQueue(tree, tip) With {.NetworkUsername = username, .NetworkPassword = password, .TaltetraServerIP = serverIP}
            For Each c In computers
                queue.AddInstall(c, msi, "/qn")
            Next
            queue.BeginInstallations()
            Dim watch = Stopwatch.StartNew()
            While queue.InstallationsStillRunning AndAlso watch.ElapsedMilliseconds < 60000
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While
            For i = 1 To 20
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Next

            Dim rows As New Dictionary(Of String, String())
            For Each c In computers
                Dim n = tree.FindNodeByText(c)
                Assert.Equal(n.Cells(1).Text, n.ToolTipText.Split({vbNewLine}, StringSplitOptions.None).Last())
                rows(c) = n.DataKeyString.Split({vbNewLine}, StringSplitOptions.None)
            Next
            Return rows
        End Using
    End Function
End Class
