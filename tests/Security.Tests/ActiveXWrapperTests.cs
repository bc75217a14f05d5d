using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using AxNRControlViewerLib;
using AxPBRecordingLib;
using NRControlViewerLib;
using Xunit;

// V1, V2: the wrappers on the stand-in controls (stubs/ActiveX); the other end is a TCP echo on 127.0.0.1.
// One collection with the other WinForms tests: two threads driving forms at once can hang Mono's WinForms.
[Collection("WinForms")]
public class ActiveXWrapperTests : IDisposable
{
    private readonly string dir = Path.Combine(Path.GetTempPath(), "axtest-" + Guid.NewGuid().ToString("N"));
    private readonly Form form = new Form();
    private readonly AxRViewer viewer = new AxRViewer();
    private readonly AxPlayback playback = new AxPlayback();
    private readonly List<string> events = new List<string>();

    public ActiveXWrapperTests()
    {
        Directory.CreateDirectory(dir);
        form.Controls.Add(viewer);
        form.Controls.Add(playback);
        viewer.OnConnected += (s, e) => events.Add("connected");
        viewer.OnBreak += (s, e) => events.Add("break");
        viewer.OnReceiveData += (s, e) => events.Add(e.lID + ":" + e.bstrMessage);
        viewer.OnTransferFileFailed += (s, e) => events.Add("failed");
    }

    public void Dispose()
    {
        form.Dispose();
        Directory.Delete(dir, true);
    }

    /// <summary>Accepts one connection on a free port and sends back every line it gets.</summary>
    private static int StartEcho()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        new Thread(() =>
        {
            using (var c = listener.AcceptTcpClient())
            {
                listener.Stop();
                var s = c.GetStream();
                var buffer = new byte[4096];
                int n;
                while ((n = s.Read(buffer, 0, buffer.Length)) > 0) s.Write(buffer, 0, n);
            }
        }) { IsBackground = true }.Start();
        return ((IPEndPoint)listener.LocalEndpoint).Port;
    }

    private static int FreePort()
    {
        var l = new TcpListener(IPAddress.Loopback, 0);
        l.Start();
        int port = ((IPEndPoint)l.LocalEndpoint).Port;
        l.Stop();
        return port;
    }

    private void PumpUntil(Func<bool> done)
    {
        var watch = Stopwatch.StartNew();
        while (!done())
        {
            Assert.True(watch.Elapsed < TimeSpan.FromSeconds(10), "timed out; events: " + string.Join(", ", events));
            Application.DoEvents();
            Thread.Sleep(10);
        }
    }

    private string Record()
    {
        string file = Path.Combine(dir, "session.rec");
        Assert.True(viewer.Connect("127.0.0.1", StartEcho(), ""));
        PumpUntil(() => events.Contains("connected"));
        Assert.True(viewer.StartRecording(file));
        viewer.SendMessage(7, "hello");
        viewer.SendMessage(8, "world");
        PumpUntil(() => events.Contains("8:world"));
        viewer.StopRecording();
        return file;
    }

    [Fact]
    public void V1_ViewerConnectsSendsReceivesTransfersAndBreaks()
    {
        form.Show();
        Record();
        Assert.True(viewer.Connected);
        Assert.Equal(new[] { "connected", "7:hello", "8:world" }, events);
        Assert.Equal(2, viewer.Frames);
        Assert.Equal(new System.Drawing.Size(64, 48), viewer.GetPicture(0, 0, 64, 48).Size);

        string from = Path.Combine(dir, "a.txt"), to = Path.Combine(dir, "b.txt");
        File.WriteAllText(from, "data");
        viewer.FileQueue.Add(from, to, enumDIRECTION.PUTFILE, true);
        viewer.SendFiles();
        Assert.Equal("data", File.ReadAllText(to));

        viewer.Break();
        PumpUntil(() => events.Contains("break"));
        Assert.False(viewer.Connected);

        int port = FreePort();
        Assert.True(viewer.StartListening(port));
        Assert.True(viewer.InListeningMode);
        using (var peer = new TcpClient("127.0.0.1", port))
        {
            PumpUntil(() => events.FindAll(e => e == "connected").Count == 2);
            var w = new StreamWriter(peer.GetStream()) { AutoFlush = true };
            w.Write("9\tfrom peer\n");
            PumpUntil(() => events.Contains("9:from peer"));
        }
        PumpUntil(() => events.FindAll(e => e == "break").Count == 2);
    }

    [Fact]
    public void V2_PlaybackLoadsTheRecording()
    {
        form.Show();
        string file = Record();
        Assert.True(playback.LoadFile(file));
        Assert.Equal(2, playback.GetTotalFrames());
        Assert.Equal(viewer.RemoteScreenWidth, playback.XResolution);
        Assert.Equal(viewer.RemoteScreenHeight, playback.YResolution);
        playback.Frame = 1;
        playback.Status = PBRecordingLib.enumSTATUS.PLAYING;
        Assert.Equal(1, playback.Frame);
        Assert.Equal(PBRecordingLib.enumSTATUS.PLAYING, playback.Status);
        playback.Close();
        Assert.Equal(0, playback.GetTotalFrames());
    }

    [Fact]
    public void TransferFile_HandlerCanStopAFile_AndAFailedCopyIsReported()
    {
        form.Show();
        bool go = false;
        viewer.OnTransferFile += (s, e) => e.bContinue = go;
        string from = Path.Combine(dir, "a.txt"), to = Path.Combine(dir, "b.txt");
        File.WriteAllText(from, "data");
        viewer.FileQueue.Add(from, to, enumDIRECTION.PUTFILE, true);
        viewer.SendFiles();
        Assert.False(File.Exists(to));

        go = true;
        viewer.FileQueue.Add(Path.Combine(dir, "missing.txt"), to, enumDIRECTION.GETFILE, true);
        viewer.SendFiles();
        Assert.Equal(new[] { "failed" }, events);
    }

    [Fact]
    public void RefusedConnection_RaisesOnBreak()
    {
        form.Show();
        Assert.True(viewer.Connect("127.0.0.1", FreePort(), ""));
        PumpUntil(() => events.Contains("break"));
        Assert.DoesNotContain("connected", events);
        Assert.False(viewer.Connected);
    }

    [Fact]
    public void CallsBeforeTheControlExists_Throw()
    {
        var e = Assert.Throws<AxRViewer.InvalidActiveXStateException>(() => viewer.Connect("127.0.0.1", 1, ""));
        Assert.Contains("Connect", e.Message);
        Assert.Throws<AxRViewer.InvalidActiveXStateException>(() => viewer.Connected);
        Assert.Throws<AxRViewer.InvalidActiveXStateException>(() => viewer.License = "x");
        Assert.Throws<AxPlayback.InvalidActiveXStateException>(() => playback.LoadFile("x"));
        Assert.Throws<AxPlayback.InvalidActiveXStateException>(() => playback.Frame);
    }
}
