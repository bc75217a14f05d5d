// Stand-in for the native remote-view control (COM class 8e8e1a5a-..., interface
// NRControlViewerLib.IRViewer, events _IRViewerEvents), created by AxRViewer through the stand-in
// AxHost. A plain TCP peer: Connect / ConnectViaServer (to the gate server; the query host is not
// looked up here) / StartListening make one connection and raise OnConnected (or OnBreak /
// OnConnectViaServerFailed when refused); SendMessage writes one line "id<TAB>text"; each line that
// comes back is a frame and raises OnReceiveData; Break closes it (OnBreak). The file queue copies
// its files (OnTransferFile / OnTransferFileFailed). StartRecording writes the frames to the file
// that the stand-in playback control reads. The other end runs on this machine here, so the remote
// screen is this machine's screen. Raw data and Ctrl+Alt+Del are not sent.
namespace ActiveXStandIn
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.IO;
    using System.Net;
    using System.Net.Sockets;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using System.Text;
    using System.Threading;
    using System.Windows.Forms;
    using NRControlViewerLib;

    [Guid("8e8e1a5a-e132-426b-b0ce-422e266f27db"), ClassInterface(ClassInterfaceType.None)]
    public class RViewer : IRViewer, IFileQueue, IConnectionPointContainer, IConnectionPoint, IDisposable
    {
        internal const string RecordingMagic = "PBREC1";

        private readonly SynchronizationContext context = SynchronizationContext.Current;
        private readonly Dictionary<int, _IRViewerEvents> sinks = new Dictionary<int, _IRViewerEvents>();
        private readonly List<FileEntry> queue = new List<FileEntry>();
        private readonly object sync = new object();
        private int nextCookie = 1;
        private TcpClient client;
        private StreamWriter writer;
        private TcpListener listener;
        private BinaryWriter recording;

        public bool Connected { get { return client != null; } }
        public bool Stretch { get; set; }
        public int RemoteScreenWidth { get; private set; }
        public int RemoteScreenHeight { get; private set; }
        public bool Operable { get; set; }
        public IFileQueue FileQueue { get { return this; } }
        public bool InListeningMode { get { return listener != null; } }
        public enumSTYLE Style { get; set; }
        public bool SupportDropFiles { get; set; }
        public string LoginUserName { get; set; }
        public string LoginPassword { get; set; }
        public string License { set { } }
        public bool RefreshRegionNotify { get; set; }
        public int Frames { get; set; }
        public int ReceivedBytes { get; set; }
        public bool InRecordingMode { get { return recording != null; } }
        public bool Tracked { get; set; }
        public bool NeverShowScrollBar { get; set; }

        public bool Connect(string bstrIP, int lPort, string bstrExtraData)
        {
            Open(() => new TcpClient(bstrIP, lPort), s => s.OnBreak());
            return true;
        }

        public bool ConnectViaServer(string bstrGateServer, int lPort, string bstrQuerHost, string bstrExtraData)
        {
            Open(() => new TcpClient(bstrGateServer, lPort), s => s.OnConnectViaServerFailed());
            return true;
        }

        public bool StartListening(int lPort)
        {
            var l = new TcpListener(IPAddress.Loopback, lPort);
            try { l.Start(); } catch (SocketException) { return false; }
            listener = l;
            Open(() => { try { return l.AcceptTcpClient(); } finally { StopListening(); } }, null);
            return true;
        }

        public void StopListening()
        {
            var l = Interlocked.Exchange(ref listener, null);
            if (l != null) l.Stop();
        }

        /// <summary>Makes the connection on a worker thread, then reads its lines until it ends.</summary>
        private void Open(Func<TcpClient> connect, Action<_IRViewerEvents> failed)
        {
            if (Connected) Break();
            new Thread(() =>
            {
                TcpClient c;
                try { c = connect(); }
                catch (SocketException) { if (failed != null) Raise(failed); return; }
                catch (ObjectDisposedException) { return; }
                var stream = c.GetStream();
                lock (sync)
                {
                    client = c;
                    writer = new StreamWriter(stream, new UTF8Encoding(false)) { AutoFlush = true, NewLine = "\n" };
                    RemoteScreenWidth = Screen.PrimaryScreen.Bounds.Width;
                    RemoteScreenHeight = Screen.PrimaryScreen.Bounds.Height;
                }
                Raise(s => s.OnConnected());
                var reader = new StreamReader(stream, Encoding.UTF8);
                try
                {
                    string line;
                    while ((line = reader.ReadLine()) != null) Received(line);
                }
                catch (IOException) { }
                catch (ObjectDisposedException) { }
                Close(c);
            }) { IsBackground = true }.Start();
        }

        private void Received(string line)
        {
            int tab = line.IndexOf('\t'), id;
            if (tab < 0 || !int.TryParse(line.Substring(0, tab), out id)) { id = 0; tab = -1; }
            string text = line.Substring(tab + 1);
            lock (sync)
            {
                Frames++;
                ReceivedBytes += Encoding.UTF8.GetByteCount(line) + 1;
                if (recording != null)
                {
                    recording.Write(id);
                    recording.Write(text);
                }
            }
            Raise(s => s.OnReceiveData(id, text));
        }

        public void SendMessage(int lID, string bstrMessageText)
        {
            lock (sync)
            {
                if (writer == null) return;
                try { writer.WriteLine(lID + "\t" + bstrMessageText); } catch (IOException) { }
            }
        }

        public void Break()
        {
            Close(client);
        }

        /// <summary>Closes the connection c if it is still the current one, and raises OnBreak once.</summary>
        private void Close(TcpClient c)
        {
            lock (sync)
            {
                if (c == null || c != client) return;
                client = null;
                writer = null;
                c.Close();
            }
            Raise(s => s.OnBreak());
        }

        public stdole.IPictureDisp GetPicture(int xPosition, int yPosition, int lWidth, int lHeight)
        {
            return new Picture(new Bitmap(lWidth, lHeight));
        }

        public bool StartRecording(string bstrFileName)
        {
            lock (sync)
            {
                if (recording != null) return false;
                try
                {
                    recording = new BinaryWriter(File.Create(bstrFileName));
                    recording.Write(RecordingMagic);
                    recording.Write(RemoteScreenWidth);
                    recording.Write(RemoteScreenHeight);
                    return true;
                }
                catch (IOException) { return false; }
                catch (UnauthorizedAccessException) { return false; }
            }
        }

        public void StopRecording()
        {
            lock (sync)
            {
                if (recording == null) return;
                recording.Close();
                recording = null;
            }
        }

        public bool SendRawData(int lPointer, int lSize) { return false; }
        public void SendCAD() { }

        // IFileQueue: files copied from -> to when SendFiles runs; the queue is then empty.
        public void Add(string bstrFrom, string bstrTo, enumDIRECTION enumDIRECTION, bool bDeleteExisting)
        {
            queue.Add(new FileEntry { From = bstrFrom, To = bstrTo, Direction = enumDIRECTION, DeleteExisting = bDeleteExisting });
        }

        public void DeleteAll() { queue.Clear(); }

        public void SendFiles()
        {
            var files = queue.ToArray();
            queue.Clear();
            foreach (var f in files)
            {
                bool go = true;
                foreach (var s in Sinks()) s.OnTransferFile(f, ref go);
                if (!go) continue;
                try { File.Copy(f.From, f.To, f.DeleteExisting); }
                catch (Exception e) when (e is IOException || e is UnauthorizedAccessException || e is ArgumentException)
                {
                    foreach (var s in Sinks()) s.OnTransferFileFailed(f);
                }
            }
        }

        public void Dispose()
        {
            StopListening();
            Break();
            StopRecording();
        }

        // Events: one connection point (_IRViewerEvents); raised on the thread that created the control.
        private _IRViewerEvents[] Sinks()
        {
            lock (sinks) { return new List<_IRViewerEvents>(sinks.Values).ToArray(); }
        }

        private void Raise(Action<_IRViewerEvents> e)
        {
            if (context == null) { foreach (var s in Sinks()) e(s); }
            else context.Post(_ => { foreach (var s in Sinks()) e(s); }, null);
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotSupportedException(); }

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            if (riid != typeof(_IRViewerEvents).GUID) throw new COMException("No such connection point.", unchecked((int)0x80040200));
            ppCP = this;
        }

        public void GetConnectionInterface(out Guid pIID) { pIID = typeof(_IRViewerEvents).GUID; }
        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) { ppCPC = this; }
        public void EnumConnections(out IEnumConnections ppEnum) { throw new NotSupportedException(); }

        public void Advise(object pUnkSink, out int pdwCookie)
        {
            lock (sinks)
            {
                pdwCookie = nextCookie++;
                sinks.Add(pdwCookie, (_IRViewerEvents)pUnkSink);
            }
        }

        public void Unadvise(int dwCookie)
        {
            lock (sinks) { sinks.Remove(dwCookie); }
        }

        private class FileEntry : IFileInfo
        {
            public string From, To;
            public enumDIRECTION Direction;
            public bool DeleteExisting;
        }
    }
}
