/*
 * Listens on a TCP port on all interfaces and runs one transfer for each accepted connection on
 * its own background thread. Each transfer either sends FileName or receives into RecvFolder, as
 * Direction says. Listen starts the accept loop on a background thread. Stop shuts the listener,
 * which makes the blocking accept throw and ends the loop. Each connection thread builds its own
 * FileStreamer, whose size and byte-count callbacks feed totals shared by all connections and
 * reported through the progress callback.
 */
using System.Net.Sockets;
using System.Collections.Generic;
using System.Threading;
using System.Net;
using System;
using System.IO;
using FileTransferDll;


namespace FileTransferServer
{
    public delegate void StatusDelegate(string text);
    public delegate void ProgressDelegate(long current, long target);

    public class Server
    {
        #region Member Variables
        /// <summary>
        /// Raised at the start of each connection thread. NumClientsDone is raised in that thread's
        /// finally block, so the difference is the number of transfers still running.
        /// </summary>
        private int _iNumClientsTotal;
        private int _iNumClientsDone;

        private int _iPort;
        private string _RecvFolder;
        /// <summary>
        /// Read by each connection thread when it starts, so a change applies to connections whose
        /// threads start afterwards.
        /// </summary>
        private FileDirection _eDirection;
        private string _strFileName;

        /// <summary>
        /// Shared by every connection thread; the handlers below show how these values move.
        /// </summary>
        private long _iProgressBytesProcessed;
        private long _iProgressBytesTotal;

        private TcpListener _tlsServer;
        private StatusDelegate _statusDelegate;
        private ProgressDelegate _progressDelegate;
        /// <summary>
        /// Set only by ListenThread after the listener starts. Stop or a failed start clears it.
        /// </summary>
        private bool bListening = false;
        /// <summary>
        /// Static, so shared by all Server instances. While it is null, errors reach only the
        /// status callback or nothing at all.
        /// </summary>
        private static ExceptionHandlerDelegate _ExceptionHandlerDelegate;
        #endregion

        #region Public Delegates
        public void SetExceptionHandlerDelegate(ExceptionHandlerDelegate del)
        {
            _ExceptionHandlerDelegate = del;
        }
        public static ExceptionHandlerDelegate GetExceptionHandlerDelegate()
        {
            return _ExceptionHandlerDelegate;
        }
        #endregion
        
        #region Public Properties
        public bool Listening
        {
            get { return bListening; }
        }
        public int NumClientsTotal {
            get { return _iNumClientsTotal; }
            set { _iNumClientsTotal = value; }
        }

        public int NumClientsDone {
            get { return _iNumClientsDone; }
            set { _iNumClientsDone = value; }
        }

        public int Port {
            get { return _iPort; }
            set { _iPort = value; }
        }

        public string RecvFolder {
            get { return _RecvFolder; }
            set { _RecvFolder = value; }
        }

        public FileDirection Direction
        {
            get { return _eDirection; }
            set { _eDirection = value; }
        }

        public string FileName {
            get { return _strFileName; }
            set { _strFileName = value; }
        }

        public StatusDelegate TheStatusDelegate {
            get { return _statusDelegate; }
            // Unlike the client, these setters replace any earlier handler instead of adding one.
            set { _statusDelegate = value; }
        }

        public ProgressDelegate TheProgressDelegate {
            get { return _progressDelegate; }
            set { _progressDelegate = value; }
        }
        #endregion

        #region Public methods
        /// <summary>
        /// Stopping the listener makes the blocking AcceptTcpClient in ListenThread throw a
        /// SocketException, which ends the accept loop quietly. Connections already handed to
        /// threads keep running.
        /// </summary>
        public void Stop()
        {
            this.bListening = false;
            try
            {
                if (_statusDelegate != null) _statusDelegate("Stopping the server...\r\n");
                if (_tlsServer != null)
                {
                    this._tlsServer.Stop();
                    if (_tlsServer.Server.Connected)
                    {
                        _tlsServer.Server.Shutdown(SocketShutdown.Both);
                    }
                    _tlsServer.Server.Close();
                    // Cleared so the next Listen builds a new listener, picking up any change to
                    // Port.
                    _tlsServer = null;
                }
                if (_statusDelegate != null) _statusDelegate("Server stopped\r\n");
            }
            catch (Exception ex)
            {
                if (_statusDelegate != null) _statusDelegate(ex.Message + "\r\n");
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
            }
        }

        #region File Transfer Delegates
        /// <summary>
        /// Called from several connection threads. It adds each batch to the shared processed total
        /// and reports it against the shared target.
        /// </summary>
        private void FileStreamProgressHandler(long bytesProcessed)
        {
            try
            {
                _iProgressBytesProcessed += bytesProcessed;
                if (_progressDelegate != null) _progressDelegate(_iProgressBytesProcessed, _iProgressBytesTotal);
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
            }
        }

        private void ThreadFileSizeHandler(long iSize)
        {
            _iProgressBytesTotal += iSize;
        }

        /// <summary>
        /// Raised by SendFile after a file is fully sent and takes that file back out of both
        /// totals. Received files never raise it.
        /// </summary>
        private void FileProcessedHandler(long iSize)
        {
            _iProgressBytesTotal -= iSize;
            _iProgressBytesProcessed -= iSize;
        }        
        #endregion

        /// <summary>
        /// objParams must be a List&lt;Object&gt; holding the NetworkStream and then the receive
        /// folder, as ListenThread builds it.
        /// </summary>
        private void StreamThread(Object objParams)
        {
            try
            {
                List<Object> paramsList = objParams as List<Object>;
                _iNumClientsTotal++;
                NetworkStream networkStream = (NetworkStream)paramsList[0];
                string strRecvFolder = (string)paramsList[1];
                FileStreamer fs = new FileStreamer(networkStream);
                fs.TheFileSizeDelegate = ThreadFileSizeHandler;
                fs.TheBytesProcessedDelegate = FileStreamProgressHandler;
                fs.TheFileProcessedDelegate = FileProcessedHandler;
                // With Direction NONE neither branch runs and no data is exchanged.
                if (_eDirection == FileDirection.SEND)
                {
                    // The same name is passed twice, so the client is told the local file's own
                    // name.
                    fs.SendFile(_strFileName, _strFileName);
                }
                else if (_eDirection == FileDirection.RECV)
                {
                    fs.RecvFile(strRecvFolder);
                    if (_statusDelegate != null) _statusDelegate(fs.FileName + "\r\nrecv complete\r\n");
                }
            }
            catch (Exception ex)
            {
                if (_statusDelegate != null) _statusDelegate(ex.Message + "\r\n");
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
            }
            finally
            {
                // Counted even when the transfer failed.
                _iNumClientsDone++;
            }
        }


        private void ListenThread()
        {
            try
            {
                string strRecvFolder = "";
                if (_tlsServer == null)
                {
                    // Created only if none exists, so a listener kept from before is reused.
                    // IPAddress.Any accepts on every local interface.
                    _tlsServer = new TcpListener(IPAddress.Any, _iPort);
                }
                if (_statusDelegate != null) _statusDelegate("Starting the server...\r\n");
                try
                {
                    // A start failure, e.g. the port already in use, is swallowed. The thread then
                    // returns with Listening false and passes no error on.
                    this._tlsServer.Start();
                    bListening = true;
                }
                catch
                {
                    bListening = false;
                }
                if (!bListening) return;
                if (_statusDelegate != null) _statusDelegate("The server has started. Please connect the client to " + (this._tlsServer.LocalEndpoint.ToString() + "\r\n"));
            
                try
                {
                    while (true)
                    {
                        TcpClient tcpClient = this._tlsServer.AcceptTcpClient();
                        // Captured per connection, so changing RecvFolder affects only clients
                        // accepted afterwards.
                        strRecvFolder = this._RecvFolder;
                        if (_statusDelegate != null) _statusDelegate("The server has accepted the client\r\n");
                        NetworkStream networkStream = tcpClient.GetStream();
                        if (_statusDelegate != null) _statusDelegate("The server has created the stream\r\n");
                        Thread thrRecv = new Thread(StreamThread);
                        thrRecv.IsBackground = true;
                        List<Object> paramsList = new List<Object>();
                        paramsList.Add(networkStream);
                        paramsList.Add(strRecvFolder);
                        // One background thread per connection, so transfers run in parallel while
                        // the loop waits for the next client.
                        thrRecv.Start(paramsList);                    
                    }
                }
                catch (SocketException)
                {
                    // This probably occurs because the server has been stopped.
                }
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
            }
        }

        /// <summary>
        /// Starts the listen thread only when pport equals the fixed literal below and the server
        /// is not already listening. Any other value does nothing and reports nothing. The port
        /// used is Port, not this argument.
        /// </summary>
        public void Listen(string pport)
        {
            try
            {
                if (pport == "TaltetraFileTransfer")
                {
                    if (bListening) return;
                    Thread _thrListen = new Thread(ListenThread);
                    _thrListen.IsBackground = true;
                    _thrListen.Start();
                }
            }
            catch (Exception ex)
            {
                if (_statusDelegate != null) _statusDelegate(ex.Message + "\r\n");
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
            }
        }
        #endregion
    }
}
