Imports System.Reflection
Imports System.Runtime.CompilerServices

''' <summary>
''' 008 reads and writes LanguageResources.txt in Application.StartupPath, the folder of the process's
''' exe. Under dotnet test that is the test platform's own folder, so each editor test runs itself again
''' in a child mono process started from a fresh temp folder holding a copy of this exe, of
''' LanguageResourceEditor.exe and the test's LanguageResources.txt, as the README starts 008.
''' </summary>
Public Module EditorHost
    Private Const TestVariable As String = "LRE_TEST"

    ''' <summary>The child: runs the test named in LRE_TEST; exit code 1 and the fault on stderr when it fails.</summary>
    <STAThread>
    Public Function Main() As Integer
        Dim name As String = Environment.GetEnvironmentVariable(TestVariable)
        Try
            GetType(LanguageResourceEditorTests).GetMethod(name).Invoke(New LanguageResourceEditorTests(), Nothing)
            Return 0
        Catch ex As TargetInvocationException
            Console.Error.WriteLine(ex.InnerException.ToString())
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' True in the child, where the test goes on. In the test run it writes the folder (no
    ''' LanguageResources.txt when phraseFile is Nothing), runs the calling test there with the command
    ''' line "admin" when asked, fails with the child's output when the child fails, and returns False.
    ''' </summary>
    Public Function InEditorFolder(phraseFile As String, admin As Boolean, <CallerMemberName> Optional test As String = "") As Boolean
        If Environment.GetEnvironmentVariable(TestVariable) IsNot Nothing Then Return True
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Try
            For Each f In {"Security.VbTests.exe", "LanguageResourceEditor.exe", "xunit.assert.dll", "xunit.core.dll", "xunit.abstractions.dll"}
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), Path.Combine(folder, f))
            Next
            If phraseFile IsNot Nothing Then File.WriteAllText(Path.Combine(folder, "LanguageResources.txt"), phraseFile)
            Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(folder, "Security.VbTests.exe") & """" & If(admin, " admin", "")) With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
            psi.EnvironmentVariables(TestVariable) = test
            psi.EnvironmentVariables("MONO_IOMAP") = "all"
            ' A home of its own: Mono's file dialog opens on the last folder it noted in ~/.mono, and one
            ' that is gone makes it stop on a message box.
            psi.EnvironmentVariables("HOME") = folder
            Using p As Process = Process.Start(psi)
                Dim errors = p.StandardError.ReadToEndAsync()
                Dim output As String = p.StandardOutput.ReadToEnd()
                Assert.True(p.WaitForExit(60000), test & " did not end")
                Assert.True(p.ExitCode = 0, test & " failed in its folder:" & vbLf & output & errors.Result)
            End Using
        Finally
            Directory.Delete(folder, True)
        End Try
        Return False
    End Function
End Module
