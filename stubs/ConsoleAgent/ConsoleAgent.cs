// Stand-in for the console's agent (and the users' machines behind it) on the other end of 012 DorbeRo's
// named pipe. It serves the pipe frmCollectFile builds ("IMPERONPC" + this session's id, from clsUtils), answers
// a COLLECTFILE / ASK / port request with "True", then pushes each file of the folder it is given to
// 127.0.0.1:port with 010's FileTransferClient, one client per file, as the users' machines would.
//   ConsoleAgent FOLDER [REQUESTS]    serves REQUESTS requests (default: until stopped)
using System;
using System.IO;
using System.IO.Pipes;
using System.Text;
using System.Threading;

public static class ConsoleAgent
{
    public static int Main(string[] args)
    {
        if (args.Length < 1 || !Directory.Exists(args[0])) { Console.WriteLine("usage: ConsoleAgent FOLDER [REQUESTS]"); return 2; }
        Console.WriteLine("serving pipe " + PipeName);
        Serve(args[0], args.Length > 1 ? int.Parse(args[1]) : int.MaxValue);
        return 0;
    }

    public static string PipeName
    {
        get { return "IMPERONPC" + ApplicationDataDLL.clsUtils.GetSessionIDOfApplication(); }
    }

    /// <summary>Answers requests on the pipe until REQUESTS of them asked for files.</summary>
    public static void Serve(string folder, int requests)
    {
        for (int served = 0; served < requests; )
        {
            int port = 0;
            using (var pipe = new NamedPipeServerStream(PipeName, PipeDirection.InOut, NamedPipeServerStream.MaxAllowedServerInstances, PipeTransmissionMode.Byte))
            {
                pipe.WaitForConnection();
                var buffer = new byte[256 * 1024];
                int read = pipe.Read(buffer, 0, buffer.Length);
                // COLLECTFILE, Chr(2), ASK, Chr(1), port
                string[] parts = Encoding.UTF8.GetString(buffer, 0, read).Split('\x02', '\x01');
                if (parts.Length < 3 || parts[0] != "COLLECTFILE" || parts[1] != "ASK" || !int.TryParse(parts[2], out port)) continue;
                byte[] reply = Encoding.UTF8.GetBytes("True");
                pipe.Write(reply, 0, reply.Length);
                pipe.Flush();
            }
            served++;
            Console.WriteLine("asked for files on port " + port);
            Push(folder, port);
        }
    }

    static void Push(string folder, int port)
    {
        foreach (string file in Directory.GetFiles(folder))
        {
            var done = new ManualResetEvent(false);
            var client = new FileTransferClient.Client();
            client.RemoteIP = "127.0.0.1";
            client.RemotePort = port;
            client.FileName = file;
            client.TheStatusDelegate = s => { Console.Write(s); if (!s.StartsWith("Successfully")) done.Set(); };
            client.Connect();
            if (client.IsConnected) { client.Send(); done.WaitOne(30000); }
        }
    }
}
