/*
 * Callback signatures the streamer, client and server share for errors, sizes and progress.
 */
using System;

/// <summary>
/// Declared in the global namespace, so both client and server use it without qualification.
/// </summary>
public delegate void ExceptionHandlerDelegate(Exception ex);

namespace FileTransferDll
{
    public delegate void FileSizeDelegate(long iSize);
    public delegate void FileProcessedDelegate(long iSize);
    public delegate void BytesProcessedDelegate(long iBytes);
}
