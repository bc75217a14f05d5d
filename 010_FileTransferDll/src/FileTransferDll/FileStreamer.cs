/*
 * Moves one file over a NetworkStream in a simple framed format: the file name in ASCII, a byte
 * 27, the size as ASCII decimal digits, another byte 27, then the raw file bytes until the sender
 * closes the stream. SendFile writes that sequence, and RecvFile parses it and creates the file in
 * a folder once the name is complete. Both report the file size and byte counts, in batches of
 * just over 100,000, through the three callbacks. Both also close the network stream when done, so
 * each connection carries a single file. Name and size text accumulate in fields, so an instance
 * serves one transfer.
 */
using System;
using System.Net.Sockets;
using System.IO;
using System.Text;

namespace FileTransferDll
{
    public class FileStreamer
    {
        /// <summary>
        /// Opened by SendFile for reading, or by GetFileNameFromStream for writing once the name is
        /// parsed. On receive it stays null if the name never arrives.
        /// </summary>
        private FileStream _FileStream;
        private string _strDirectory;
        /// <summary>
        /// Starts null. On receive, characters are appended across reads until the terminator, so a
        /// partly received name survives between reads.
        /// </summary>
        private string _strFileName;
        /// <summary>
        /// Size digits collected across reads and converted only when their terminator is seen.
        /// </summary>
        private string _strFileSize;
        private long _iFileSize;
        private NetworkStream _networkStream;

        private FileSizeDelegate _fileSizeDelegate;
        private BytesProcessedDelegate _bytesProcessedDelegate;
        private FileProcessedDelegate _fileProcessedDelegate;

        public FileSizeDelegate TheFileSizeDelegate {
            get { return _fileSizeDelegate; }
            // The setters combine with +=, so assigning twice calls both handlers.
            set { _fileSizeDelegate += value; }
        }

        public BytesProcessedDelegate TheBytesProcessedDelegate {
            get { return _bytesProcessedDelegate; }
            set { _bytesProcessedDelegate += value; }
        }

        public FileProcessedDelegate TheFileProcessedDelegate {
            get { return _fileProcessedDelegate; }
            set { _fileProcessedDelegate += value; }
        }

        public string FileName {
            get { return _strFileName; }
        }

        public NetworkStream TheNetworkStream {
            get { return _networkStream; }
            set { _networkStream = value; }
        }


        ////////////////////////////////////////////////////////////////////////////
        // _____ _____  _   _  _____ _______ _____  _    _  _____ _______ ////////
        //| ____|_   _|| \ | ||  __ \__   __|  __ \| |  | |/ ____|__   __|////////
        //| |__   | |  |  \| || |  | | | |  | |__) | |  | | |       | |   ////////
        //|  __|  | |  | . ` || |  | | | |  |  _  /| |  | | |       | |   ////////
        //| |____ | |_ | |\  || |__| | | |  | | \ \| |__| | |____   | |   ////////
        //|______|_____|_| \_||_____/  |_|  |_|  \_\\____/ \_____|  |_|   ////////
        ////////////////////////////////////////////////////////////////////////////

        public FileStreamer(NetworkStream ns)
        {
            _networkStream = ns;
        }

        ////////////////////////////////////////////////////////////////////////////
        //  _____ ______ _   _ _____   ______ _____ _      ______ //////////////////
        // / ____|  ____| \ | |  __ \ |  ____|_   _| |    |  ____|//////////////////
        //| (___ | |__  |  \| | |  | || |__    | | | |    | |__   //////////////////
        // \___ \|  __| | . ` | |  | ||  __|   | | | |    |  __|  //////////////////
        // ____) | |____| |\  | |__| || |     _| |_| |____| |____ //////////////////
        //|_____/|______|_| \_|_____/ |_|    |_____|______|______|//////////////////
        ////////////////////////////////////////////////////////////////////////////

        public void SendFile(string fileName, string strFileNameToSaveAs)
        {
            // The local path, which FileName returns afterwards. The name put on the wire may
            // differ from it.
            _strFileName = fileName;
            try
            {
                _FileStream = new FileStream(_strFileName, FileMode.Open, FileAccess.Read);
                BinaryReader br = new BinaryReader(_FileStream);
                
                FileInfo fileInfo = new FileInfo(_strFileName);
                string strfilename = fileInfo.Name;
                // An empty or identical save-as name keeps the local name. Otherwise only its last
                // path part is sent, e.g. local C:\data\a.txt with save-as out\b.txt sends b.txt.
                if (strfilename != strFileNameToSaveAs && strFileNameToSaveAs != "")
                {
                    strFileNameToSaveAs = Path.GetFileName(strFileNameToSaveAs);
                    strfilename = strFileNameToSaveAs;
                }
                byte[] FileNameBytes = new Byte[1024 * 2];
                // Encoding.ASCII replaces any character outside 0–127 with '?', so non-ASCII names
                // arrive altered.
                FileNameBytes = Encoding.ASCII.GetBytes((strfilename).ToCharArray());
                Byte[] absBytes = new Byte[FileNameBytes.Length + 1];
                Array.Copy(FileNameBytes, absBytes, FileNameBytes.Length);
                // Byte 27 ends the name field. RecvFile scans for it, so a name containing that
                // byte would be cut short there.
                absBytes[FileNameBytes.Length] = 27;
                _networkStream.Write(absBytes, 0, absBytes.Length);

                long iFileSize = fileInfo.Length;

                byte[] FileSizeBytes = new Byte[1024 * 2];
                // Decimal text of the length, e.g. 250000 becomes six digit bytes, followed by its
                // own 27.
                FileSizeBytes = Encoding.ASCII.GetBytes((iFileSize.ToString()).ToCharArray());
                Byte[] fsBytes = new Byte[FileSizeBytes.Length + 1];
                Array.Copy(FileSizeBytes, fsBytes, FileSizeBytes.Length);
                fsBytes[FileSizeBytes.Length] = 27; 
                _networkStream.Write(fsBytes, 0, fsBytes.Length);
                // Announced before any content, so the caller knows the target before progress
                // arrives.
                if (_fileSizeDelegate != null) _fileSizeDelegate(iFileSize);

                int bytesRead = 0;
                byte[] Buffer = new Byte[1024 * 2];
                long iBytesProcessed = 0;
                // Reads up to 2,048 bytes at a time and writes exactly the number of bytes read.
                while ((bytesRead = _FileStream.Read(Buffer, 0, Buffer.Length)) > 0)
                {
                    iBytesProcessed += bytesRead;
                    _networkStream.Write(Buffer, 0, bytesRead);

                    // Reports only once more than 100,000 bytes have built up since the last
                    // report. With full 2,048-byte reads that happens every 49 reads, at 100,352
                    // bytes.
                    if (iBytesProcessed > 100000) // 100k
                    {
                        if (_bytesProcessedDelegate != null) _bytesProcessedDelegate(iBytesProcessed);
                        iBytesProcessed = 0;
                    }
                }
                // Reports the remainder below the threshold so the reported chunks add up to the
                // file size, e.g. the last 49,296 bytes of a 250,000-byte file.
                if (iBytesProcessed > 0)
                {
                    if (_bytesProcessedDelegate != null) _bytesProcessedDelegate(iBytesProcessed);
                    iBytesProcessed = 0;
                }

                // Raised only after every byte has been written and reported, so the caller can
                // take this file back out of its totals.
                if (_fileProcessedDelegate != null) _fileProcessedDelegate(iFileSize);

                _FileStream.Close();
            }
            catch (Exception ex)
            {
                // Closes the file on failure before rethrowing to the thread that called SendFile.
                if (_FileStream != null) _FileStream.Close();
                throw ex;
            }
            finally
            {
                // Closing the stream ends the connection, which is how the receiver knows the
                // content is complete. This happens on success and on failure.
                if (_networkStream != null) _networkStream.Close();
            }
        }
        
        ///////////////////////////////////////////////////////////////////////////////
        // _____  ______ _____ __      ______ _____ _      ______  /////////////////////
        //|  __ \|  ____/ ____\ \    / /  ____|_   _| |    |  ____| /////////////////////
        //| |__) | |__ | |     \ \  / /| |__    | | | |    | |__    /////////////////////
        //|  _  /|  __|| |      \ \/ / |  __|   | | | |    |  __|   /////////////////////
        //| | \ \| |___| |____   \  /  | |     _| |_| |____| |____  /////////////////////
        //|_|  \_\______\_____|   \/   |_|    |_____|______|______|/////////////////////
        //////////////////////////////////////////////////////////////////////////////
        
        public void RecvFile(string directory)
        {
            // Destination folder, which GetFileNameFromStream creates if needed.
            _strDirectory = directory;
            try
            {
                bool bFileName = false;
                bool bFileSize = false;
                Byte[] bytes = new Byte[1024 * 2];
                long iBytesProcessed = 0;

                while (true)
                {
                    Int32 iOffset = 0;
                    // Each read may hold any mix of header and content. iOffset is reset so it
                    // counts consumed header bytes within this buffer only.
                    Int32 bytesRecvd = _networkStream.Read(bytes, 0, bytes.Length);
                    // The peer closing the connection ends the file. The announced size is not
                    // used to stop reading.
                    if (bytesRecvd <= 0) break;
                    if (!bFileName)
                    {
                        // If the name terminator is not in this buffer, the whole buffer was name
                        // text and the next read continues it.
                        bFileName = GetFileNameFromStream(bytes, bytesRecvd, ref iOffset);
                        if (!bFileName) continue;
                    }
                    if (!bFileSize)
                    {
                        // Starts scanning where the name ended in this buffer, or at index 0 in a
                        // later read.
                        bFileSize = GetFileSizeFromStream(bytes, bytesRecvd, ref iOffset);
                        if (!bFileSize) continue;
                    }

                    int bytesWritableFromBytesRecvd;
                    
                    // Content follows the header bytes in this buffer. For example, a 2,048-byte
                    // read holding a.txt, 27, 12, 27 has 9 header bytes and 2,039 content bytes.
                    // Later reads have iOffset 0 and write everything.
                    bytesWritableFromBytesRecvd = bytesRecvd - iOffset;
                    _FileStream.Write(bytes, iOffset, bytesWritableFromBytesRecvd);
                    
                    iBytesProcessed += bytesWritableFromBytesRecvd;
                    // Same batching as SendFile: one report once more than 100,000 bytes have
                    // accumulated, and the rest after the loop.
                    if (iBytesProcessed > 100000) // 100k
                    {
                        if (_bytesProcessedDelegate != null) _bytesProcessedDelegate(iBytesProcessed); 
                        iBytesProcessed = 0;
                    }
                }
                if (iBytesProcessed > 0)
                {
                    if (_bytesProcessedDelegate != null) _bytesProcessedDelegate(iBytesProcessed);
                    iBytesProcessed = 0;
                }
            }
            catch (Exception ex)
            {    
                throw ex;
            }
            finally
            {
                // Closes the created file and the connection whether the transfer ended normally
                // or by an error. No file exists if the name never fully arrived.
                if (_FileStream != null) _FileStream.Close();
                if (_networkStream != null) _networkStream.Close();
            }
        }

        /// <summary>
        /// Scans bytes from index 0, appending each to the name until byte 27. iBytesProcessed
        /// counts every byte examined, terminator included, so the caller knows where the next
        /// field starts.
        /// </summary>
        private bool GetFileNameFromStream(byte[] bytes, int iBytesRecvd, ref int iBytesProcessed)
        {
            bool finished = false;

            for (int i = 0; i < iBytesRecvd; i++)
            {
                iBytesProcessed++;
                if (bytes[i] == 27)
                {
                    finished = true;
                    break;
                }
                else
                {
                    _strFileName += (Char)bytes[i];
                }
            }

            if (finished)
            {
                if (!Directory.Exists(_strDirectory))
                {
                    Directory.CreateDirectory(_strDirectory);
                }
                // Only the last path part of the received name is used, so a name carrying folders
                // still lands directly in the target directory. FileMode.Create overwrites an
                // existing file of that name.
                string strLocalFileName = Path.GetFileName(_strFileName);
                _FileStream = new FileStream(Path.Combine(_strDirectory, strLocalFileName), FileMode.Create, FileAccess.Write, FileShare.ReadWrite);
            }
            return finished;
        }

        /// <summary>
        /// Works like GetFileNameFromStream but starts at the offset the name scan left, so a
        /// header that arrives in one buffer is parsed in order.
        /// </summary>
        private bool GetFileSizeFromStream(byte[] bytes, int iBytesRecvd, ref int iBytesProcessed)
        {
            bool finished = false;
            for (int i = iBytesProcessed; i < iBytesRecvd; i++)
            {
                iBytesProcessed++;
                if (bytes[i] == 27)
                {
                    finished = true;
                    break;
                }
                else
                {
                    _strFileSize += (Char)bytes[i];
                }
            }
            if (finished)
            {
                // Convert.ToInt64 throws FormatException on non-digit text, which propagates out
                // of RecvFile after its finally block closes the streams.
                _iFileSize = Convert.ToInt64(_strFileSize);
                // The receiver learns the size here, before writing any content.
                if (_fileSizeDelegate != null) _fileSizeDelegate(_iFileSize);
            }
            return finished;
        }
    }  
}
