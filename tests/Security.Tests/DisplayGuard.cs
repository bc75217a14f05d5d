using System;
using System.Runtime.InteropServices;
using System.Threading;
using Xunit.Abstractions;
using Xunit.Sdk;

[assembly: Xunit.TestFramework("DisplayGuard", "Security.Tests")]

/// <summary>
/// Holds one connection to the X display (xvfb-run) for the whole test run. Xvfb resets itself each time its
/// last client leaves and refuses whoever connects meanwhile, so a WinForms test in this process or the other
/// test process could fail to open the display. The first connection is retried until Xvfb takes it.
/// </summary>
public class DisplayGuard : XunitTestFramework
{
    [DllImport("libX11.so.6")]
    static extern IntPtr XOpenDisplay(string name);

    static IntPtr display;

    public DisplayGuard(IMessageSink sink) : base(sink)
    {
        for (int i = 0; i < 100 && display == IntPtr.Zero; i++)
        {
            display = XOpenDisplay(null);
            if (display == IntPtr.Zero) Thread.Sleep(100);
        }
    }
}
