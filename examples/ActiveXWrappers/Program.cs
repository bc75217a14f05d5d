// Example of the ActiveX wrappers 001/009 and 002: a form with AxRViewer and AxPlayback connects to
// host:port, sends a message, prints the events that arrive, records, breaks, then plays the
// recording back and prints its frame count.
using System;
using System.IO;
using System.Windows.Forms;
using AxNRControlViewerLib;
using AxPBRecordingLib;

static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        string host = args.Length > 0 ? args[0] : "127.0.0.1";
        int port = args.Length > 1 ? int.Parse(args[1]) : 5900;
        string file = Path.Combine(Path.GetTempPath(), "viewer-example.rec");
        var form = new Form { Text = "AxRViewer + AxPlayback", Width = 400, Height = 300 };
        var viewer = new AxRViewer { Dock = DockStyle.Top, Height = 120 };
        var playback = new AxPlayback { Dock = DockStyle.Bottom, Height = 120 };
        form.Controls.Add(viewer);
        form.Controls.Add(playback);
        int code = 1;
        bool connected = false;

        viewer.OnConnected += (s, e) =>
        {
            connected = true;
            Console.WriteLine("OnConnected: remote screen {0}x{1}", viewer.RemoteScreenWidth, viewer.RemoteScreenHeight);
            Console.WriteLine("StartRecording: {0}", viewer.StartRecording(file));
            viewer.SendMessage(1, "hello from AxRViewer");
        };
        viewer.OnReceiveData += (s, e) =>
        {
            Console.WriteLine("OnReceiveData: {0} \"{1}\" (frames {2}, bytes {3})", e.lID, e.bstrMessage, viewer.Frames, viewer.ReceivedBytes);
            Console.WriteLine("GetPicture: {0}", viewer.GetPicture(0, 0, 320, 200).Size);
            viewer.StopRecording();
            viewer.Break();
        };
        viewer.OnBreak += (s, e) =>
        {
            Console.WriteLine(connected ? "OnBreak" : "OnBreak: connection refused");
            if (connected && playback.LoadFile(file))
            {
                Console.WriteLine("Playback: {0} frames, {1}x{2}, {3}", playback.GetTotalFrames(), playback.XResolution, playback.YResolution, playback.Status);
                playback.Close();
                code = 0;
            }
            form.Close();
        };
        form.Shown += (s, e) =>
        {
            Console.WriteLine("Connect {0}:{1}: {2}", host, port, viewer.Connect(host, port, ""));
        };
        Application.Run(form);
        return code;
    }
}
