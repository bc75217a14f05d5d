/*
 * Connects to a server over TCP and moves one file on a background thread, using FileStreamer for
 * the wire format. When RecvFolder is set it receives a file into that folder; otherwise Send
 * pushes FileName to the server. Connect must run first, because it creates the TcpClient whose
 * stream both directions use, and it starts Recv by itself when RecvFolder is set. FileStreamer
 * reports sizes and byte counts through three handlers here, which fold them into running totals
 * and pass them to the progress callback. Status, progress and error callbacks run on the worker
 * threads, not on the caller's thread.
 */
using System.Net.Sockets;
using System.Threading;
using System;
using FileTransferDll;

namespace FileTransferClient
{
    public delegate void StatusDelegate(string text);
    /// <summary>
    /// current and target are running byte totals kept by the transfer handlers below, not values
    /// for one file.
    /// </summary>
    public delegate void ProgressDelegate(long current, long target);

    public class Client
    {



        #region Member Variables
        /// <summary>
        /// Created anew on each Connect and null until then, which IsConnected and Disconnect check
        /// for.
        /// </summary>
        private TcpClient _tcpClient;

        private Thread _thrRecv;

        private StatusDelegate _statusDelegate;
        private ProgressDelegate _progressDelegate;
        private string _strFileName;
        private string _strFileNameForServer = "";
        private string _strRemoteIP = "1.1.1.1";
        private string _RecvFolder;
        private int _iRemotePort;

        /// <summary>
        /// Running totals fed by the FileStreamer callbacks. Total grows by each announced file
        /// size and Processed by each reported chunk. Both drop by a file's size once that file is
        /// fully sent.
        /// </summary>
        private long _iProgressBytesProcessed;
        private long _iProgressBytesTotal;

        /// <summary>
        /// Static, so one handler is shared by every Client instance and the last
        /// SetExceptionHandlerDelegate call wins. While it is null, errors reach only the status
        /// callback or nothing at all.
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
        public bool IsConnected
        {
            get
            {
                if (_tcpClient == null)
                    return false;
                // Connected reflects the socket state at its last I/O operation, so it can stay
                // true after the peer has gone until a read or write fails.
                return _tcpClient.Connected;
            }
        }
        
        
        public string RemoteIP
        {
            get { return _strRemoteIP; }
            set { _strRemoteIP = value; }
        }
        public int RemotePort
        {
            get { return _iRemotePort; }
            set { _iRemotePort = value; }
        }
        public StatusDelegate TheStatusDelegate {
            get { return _statusDelegate; }
            // The setter adds to the invocation list rather than replacing it, so each assignment
            // adds another handler and none can be removed through this property.
            set { _statusDelegate += value; }
        }
        public ProgressDelegate TheProgressDelegate {
            get { return _progressDelegate; }
            // Also combines handlers with +=, like TheStatusDelegate.
            set { _progressDelegate += value; }
        }
        public string FileName {
            get { return _strFileName; }
            set { _strFileName = value; }
        }
        /// <summary>
        /// Name the server should save the file under. Only its file-name part is sent, and an
        /// empty value keeps the local file's name (see FileStreamer.SendFile).
        /// </summary>
        public string FileNameForServer
        {
            get { return _strFileNameForServer; }
            set { _strFileNameForServer = value; }
        }

        /// <summary>
        /// Also the switch Connect uses to decide whether to start the receive thread.
        /// </summary>
        public string RecvFolder {
            get { return _RecvFolder; }
            set { _RecvFolder = value; }
        }
        #endregion

        #region Public methods

        public Client()
        {
        }
        /// <summary>
        /// Closes only the TcpClient. Unlike Cleanup, it reports a close failure to the exception
        /// handler.
        /// </summary>
        public void Disconnect()
        {
            try
            {
                if (_tcpClient != null)
                {
                    _tcpClient.Close();
                }                
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
            }
        }
        public void Connect()
        {
            // A fresh TcpClient is created on every call and replaces any earlier one.
            _tcpClient = new TcpClient();
            try
            {
                // Blocking connect. A failure goes to the catch, which sends the message to status
                // and to the exception handler, and no receive thread is started.
                _tcpClient.Connect(_strRemoteIP, _iRemotePort);
                if (_statusDelegate != null) _statusDelegate("Successfully connected to server\r\n");
                // Only a client given a folder to receive into listens; a sending client's stream is closed by SendFile.
                if (_RecvFolder == null) return;
                _thrRecv = new Thread(Recv);
                // Background, so a transfer still in progress does not keep the process alive on
                // exit.
                _thrRecv.IsBackground = true;
                _thrRecv.Start();
            }
            catch (Exception ex)
            {
                if (_statusDelegate != null) _statusDelegate(ex.Message + "\r\n");
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
            }
        }

        #region File Transfer Delegates
        /// <summary>
        /// Adds each chunk count from FileStreamer to the running total and reports it against the
        /// announced total. For example, after a 250,000-byte file is announced, 2 KB reads report
        /// 100,352, then 200,704, then 250,000.
        /// </summary>
        private void StreamProgressHandler(long bytesProcessed)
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

        /// <summary>
        /// Called once per file when its size is known, before any chunk of it is reported, so the
        /// target is set before progress starts.
        /// </summary>
        private void TotalFileSizeHandler(long iSize)
        {
            _iProgressBytesTotal += iSize;
        }

        /// <summary>
        /// Called by SendFile after the last chunk. Subtracting the file's size from both totals
        /// returns them to their values before that file, e.g. 250,000/250,000 back to 0/0.
        /// RecvFile does not raise this callback, so received files stay counted.
        /// </summary>
        private void FileProcessedHandler(long iSize)
        {
            _iProgressBytesTotal -= iSize;
            _iProgressBytesProcessed -= iSize;
        }
        #endregion

        /// <summary>
        /// Runs on the thread started by Connect. It wraps the connection's stream in a
        /// FileStreamer and receives one file into RecvFolder, blocking until the server closes the
        /// connection.
        /// </summary>
        public void Recv()
        {
            FileStreamer fileTransfer = null;
            NetworkStream networkStream = null;
            try
            {
                networkStream = _tcpClient.GetStream();
                fileTransfer = new FileStreamer(networkStream);
                // These setters add handlers with +=, so each handler is attached once to this new
                // streamer.
                fileTransfer.TheFileSizeDelegate = TotalFileSizeHandler;
                fileTransfer.TheBytesProcessedDelegate = StreamProgressHandler;
                fileTransfer.TheFileProcessedDelegate = FileProcessedHandler;
            }
            catch (Exception ex)
            {
                if (_statusDelegate != null) _statusDelegate(ex.Message + "\r\n");
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
                return;
            }
            if (networkStream == null) return;

            try
            {
                // Returns when the server closes its end. FileStreamer then closes this stream, so
                // the connection cannot carry a second file.
                fileTransfer.RecvFile(this._RecvFolder);
                if (_statusDelegate != null) _statusDelegate(fileTransfer.FileName + "\r\nrecv complete\r\n");
            }
            catch(System.IO.IOException)
            {
                // This probably occurs because the client has been stopped.
            }
            catch (Exception ex)
            {
                if (_statusDelegate != null) _statusDelegate(ex.Message + "\r\n");
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
            }
        }

        /// <summary>
        /// Thread body for Send. param must be the connection's NetworkStream, passed through
        /// Thread.Start.
        /// </summary>
        private void SendThread(Object param)
        {
            try
            {
                NetworkStream networkStream = (NetworkStream)param;
                FileStreamer fs = new FileStreamer(networkStream);
                fs.TheFileSizeDelegate = TotalFileSizeHandler;
                fs.TheBytesProcessedDelegate = StreamProgressHandler;
                fs.TheFileProcessedDelegate = FileProcessedHandler;

                // Sends FileName, announcing it under FileNameForServer. The stream is closed
                // afterwards whether or not the send succeeds, so there is one Send per Connect.
                fs.SendFile(_strFileName, _strFileNameForServer);
                if (_statusDelegate != null) _statusDelegate(_strFileName + "\r\nsend complete\r\n");
            }
            catch (Exception ex)
            {
                if (_statusDelegate != null) _statusDelegate(ex.Message + "\r\n");
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
            }
        }

        /// <summary>
        /// Needs a prior successful Connect. Without one, getting the stream throws and the error
        /// goes only to the exception handler, with no status message.
        /// </summary>
        public void Send()
        {
            try
            {
                NetworkStream networkStream = _tcpClient.GetStream();
                Thread thrSend = new Thread(SendThread);
                thrSend.IsBackground = true;
                thrSend.Start(networkStream); // param for new thread process
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
            }
        }

        /// <summary>
        /// Closes the stream and then the client, ignoring any error from either. The outer catch
        /// only sees failures outside that inner block.
        /// </summary>
        public void Cleanup()
        {
            try
            {
                if (_tcpClient != null)
                {
                    try
                    {
                        _tcpClient.GetStream().Close();
                        _tcpClient.Close();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null) _ExceptionHandlerDelegate(ex);
            }
        }
        #endregion
    }

}
