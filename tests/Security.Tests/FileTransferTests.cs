using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using FileTransferDll;
using Xunit;

// The client and server keep their exception delegate in a static field, so these tests run in one class, one at a time.
public class FileTransferTests : IDisposable
{
    readonly string _dir = Path.Combine(Path.GetTempPath(), "ft-" + Guid.NewGuid().ToString("N"));
    readonly List<string> _status = new List<string>();
    readonly List<Exception> _errors = new List<Exception>();
    readonly FileTransferServer.Server _server = new FileTransferServer.Server();

    public FileTransferTests() { Directory.CreateDirectory(_dir); }
    public void Dispose() { _server.Stop(); Directory.Delete(_dir, true); }

    static int FreePort()
    {
        var l = new TcpListener(IPAddress.Loopback, 0);
        l.Start();
        int port = ((IPEndPoint)l.LocalEndpoint).Port;
        l.Stop();
        return port;
    }

    static void WaitFor(Func<bool> done)
    {
        for (int i = 0; i < 100 && !done(); i++) Thread.Sleep(50);
        Assert.True(done());
    }

    void Serve(FileDirection direction, string fileName, string recvFolder)
    {
        _server.Port = FreePort();
        _server.Direction = direction;
        _server.FileName = fileName;
        _server.RecvFolder = recvFolder;
        _server.TheStatusDelegate = s => { lock (_status) _status.Add(s); };
        _server.SetExceptionHandlerDelegate(ex => { lock (_errors) _errors.Add(ex); });
        _server.Listen("TaltetraFileTransfer");
        WaitFor(() => _server.Listening);
    }

    FileTransferClient.Client NewClient()
    {
        var client = new FileTransferClient.Client();
        client.RemoteIP = "127.0.0.1";
        client.RemotePort = _server.Port;
        client.TheStatusDelegate = s => { lock (_status) _status.Add(s); };
        client.SetExceptionHandlerDelegate(ex => { lock (_errors) _errors.Add(ex); });
        return client;
    }

    string WriteFile(string name, int size)
    {
        var bytes = new byte[size];
        new Random(size).NextBytes(bytes);
        string path = Path.Combine(_dir, name);
        File.WriteAllBytes(path, bytes);
        return path;
    }

    [Fact]
    public void F1_Collect_ServerSavesEachSentFileUnderItsNameAndCountsTheClients()
    {
        string inbox = Path.Combine(_dir, "in") + Path.DirectorySeparatorChar;
        Serve(FileDirection.RECV, "", inbox);
        string big = WriteFile("report.doc", 300000), small = WriteFile("a.txt", 10);

        foreach (string source in new[] { big, small })
        {
            var client = NewClient();
            client.FileName = source;
            client.Connect();
            client.Send();
        }

        WaitFor(() => _server.NumClientsDone == 2);
        Assert.Equal(2, _server.NumClientsTotal);
        Assert.Equal(File.ReadAllBytes(big), File.ReadAllBytes(inbox + "report.doc"));
        Assert.Equal(File.ReadAllBytes(small), File.ReadAllBytes(inbox + "a.txt"));
        WaitFor(() => { lock (_status) return _status.Contains("report.doc\r\nrecv complete\r\n"); });
        Thread.Sleep(200);
        Assert.Empty(_errors); // a sending client runs no receive thread, so it reports no error
    }

    [Fact]
    public void F2_Distribute_ClientReceivesTheServedFile()
    {
        string source = WriteFile("notes.txt", 5000);
        Serve(FileDirection.SEND, source, null);
        string inbox = Path.Combine(_dir, "got");        // no separator at the end

        var client = NewClient();
        client.RecvFolder = inbox;
        client.Connect();

        WaitFor(() => { lock (_status) return _status.Contains("notes.txt\r\nrecv complete\r\n"); });
        Assert.Equal(File.ReadAllBytes(source), File.ReadAllBytes(Path.Combine(inbox, "notes.txt")));
        WaitFor(() => _server.NumClientsDone == 1);
        Assert.Empty(_errors);
    }

    [Fact]
    public void FailedTransferStillCountsAsDone()
    {
        Serve(FileDirection.SEND, Path.Combine(_dir, "missing.bin"), null);
        var client = NewClient();
        client.RecvFolder = Path.Combine(_dir, "got") + Path.DirectorySeparatorChar;
        client.Connect();

        WaitFor(() => _server.NumClientsTotal == 1 && _server.NumClientsDone == 1);
        Assert.Contains(_errors, e => e is FileNotFoundException);
    }
}
