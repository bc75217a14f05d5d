namespace NRControlViewerLib
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// COM coclass wrapper: every member is implemented by the registered component, so the DispId
    /// values must match its type library or calls reach the wrong method.
    /// </summary>
    [ComImport, TypeLibType((short) 2), ComSourceInterfaces("NRControlViewerLib._IRViewerEvents\0\0"), Guid("8E8E1A5A-E132-426B-B0CE-422E266F27DB"), ClassInterface((short) 0)]
    public class RViewerClass : IRViewer, RViewer, _IRViewerEvents_Event, IFileQueue, IFileInfo
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        public virtual extern void SendMessage([In] int lID, [In, MarshalAs(UnmanagedType.BStr)] string bstrMessageText);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(22)]
        public virtual extern void SendCAD();
        /// <summary>
        /// The pointer travels as a 32-bit int, so the address must fit in 32 bits and stay valid
        /// for lSize bytes during the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x19), TypeLibFunc((short) 0x40)]
        public virtual extern bool SendRawData([In] int lPointer, [In] int lSize);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        public virtual extern void SendFiles();
        /// <summary>
        /// Returns the component's success flag; asynchronous completion is reported through
        /// OnConnected or OnBreak.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        public virtual extern bool Connect([In, MarshalAs(UnmanagedType.BStr)] string bstrIP, [In] int lPort, [In, MarshalAs(UnmanagedType.BStr)] string bstrExtraData);
        /// <summary>
        /// Relay path: failure may come back later as OnQueryHostFailed or OnConnectViaServerFailed
        /// rather than as a false return.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)]
        public virtual extern bool ConnectViaServer([In, MarshalAs(UnmanagedType.BStr)] string bstrGateServer, [In] int lPort, [In, MarshalAs(UnmanagedType.BStr)] string bstrQuerHost, [In, MarshalAs(UnmanagedType.BStr)] string bstrExtraData);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1a)]
        public virtual extern bool StartRecording([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1b)]
        public virtual extern void StopRecording();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        public virtual extern void Break();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        public virtual extern bool StartListening([In] int lPort);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        public virtual extern void StopListening();
        /// <summary>
        /// Returns an OLE picture of the given screen rectangle; the caller owns the COM reference
        /// it receives.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        [return: MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IPictureDisp")]
        public virtual extern stdole.IPictureDisp GetPicture([In] int xPosition, [In] int yPosition, [In] int lWidth, [In] int lHeight);
        /// <summary>
        /// Queues one transfer, and the direction picks whether the file is fetched or sent;
        /// SendFiles starts the queue.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Add([In, MarshalAs(UnmanagedType.BStr)] string bstrFrom, [In, MarshalAs(UnmanagedType.BStr)] string bstrTo, [In, ComAliasName("NRControlViewerLib.enumDIRECTION")] enumDIRECTION enumDIRECTION, [In] bool bDeleteExisting);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void DeleteAll();
    }
}
