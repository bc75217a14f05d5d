/*
 * Selects whether the server sends a file, receives one, or neither.
 */
using System.Net.Sockets;

namespace FileTransferDll
{
	public enum FileDirection
	{
		NONE,
		SEND,
		RECV
	}
}
