using System;
using System.IO;
using System.Threading;
using FileTransferDll;

// 010 FileTransferDll example (F1 collect, F2 distribute) on a port you give:
//   serve PORT FOLDER [CLIENTS]   collects the files sent to PORT into FOLDER
//   serve PORT FILE [CLIENTS]     distributes FILE to each client that connects to PORT
//   send PORT FILE                sends FILE to the server on 127.0.0.1:PORT
//   receive PORT FOLDER           receives the server's file from 127.0.0.1:PORT into FOLDER
// serve stops when CLIENTS (default 1) are done.
class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 3) { Console.WriteLine("usage: serve PORT FOLDER|FILE [CLIENTS] | send PORT FILE | receive PORT FOLDER"); return 2; }
        int port = int.Parse(args[1]);
        string path = args[2];
        ExceptionHandlerDelegate onError = ex => Console.WriteLine("error: " + ex.Message);

        if (args[0] == "serve")
        {
            var server = new FileTransferServer.Server();
            server.Port = port;
            server.SetExceptionHandlerDelegate(onError);
            server.TheStatusDelegate = Console.Write;
            if (File.Exists(path)) { server.Direction = FileDirection.SEND; server.FileName = path; }
            else { server.Direction = FileDirection.RECV; server.FileName = ""; server.RecvFolder = path; }
            server.Listen("TaltetraFileTransfer");
            int clients = args.Length > 3 ? int.Parse(args[3]) : 1;
            while (server.NumClientsDone < clients) Thread.Sleep(100);
            Console.WriteLine("clients done " + server.NumClientsDone + " of " + server.NumClientsTotal);
            server.Stop();
            server.SetExceptionHandlerDelegate(null); // the listen thread may still be ending as the process exits
            return 0;
        }

        var done = new ManualResetEvent(false);
        var client = new FileTransferClient.Client();
        client.RemoteIP = "127.0.0.1";
        client.RemotePort = port;
        client.SetExceptionHandlerDelegate(onError);
        client.TheStatusDelegate = s => { Console.Write(s); if (!s.StartsWith("Successfully")) done.Set(); };
        if (args[0] == "send") client.FileName = path; else client.RecvFolder = path;
        client.Connect();
        if (!client.IsConnected) return 1;
        if (args[0] == "send") client.Send();
        return done.WaitOne(30000) ? 0 : 1;
    }
}
