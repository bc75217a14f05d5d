Imports Xunit.Abstractions
Imports Xunit.Sdk

<Assembly: TestFramework("Security.VbTests.DisplayGuard", "Security.VbTests")>

''' <summary>
''' Holds one connection to the X display (xvfb-run) for the whole test run. Xvfb resets itself each time its
''' last client leaves and refuses whoever connects meanwhile, so a WinForms test in this process or the other
''' test process could fail to open the display. The first connection is retried until Xvfb takes it.
''' </summary>
Public Class DisplayGuard
    Inherits XunitTestFramework

    Private Shared display As IntPtr

    Public Sub New(sink As IMessageSink)
        MyBase.New(sink)
        For i = 1 To 100
            If display <> IntPtr.Zero Then Exit For
            display = XOpenDisplay(IntPtr.Zero)
            If display = IntPtr.Zero Then Threading.Thread.Sleep(100)
        Next
    End Sub
End Class
