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
        [DispId(2)]
        public virtual extern bool Connected { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(4)]
        public virtual extern bool Stretch { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(5)]
        public virtual extern int RemoteScreenWidth { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(6)]
        public virtual extern int RemoteScreenHeight { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(8)]
        public virtual extern bool Operable { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(10)]
        public virtual extern IFileQueue FileQueue { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(14)]
        public virtual extern bool InListeningMode { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(15)]
        public virtual extern enumSTYLE Style { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(16)]
        public virtual extern bool SupportDropFiles { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(18)]
        public virtual extern string LoginUserName { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(19)]
        public virtual extern string LoginPassword { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(20)]
        public virtual extern string License { [MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(21)]
        public virtual extern bool RefreshRegionNotify { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(23)]
        public virtual extern int Frames { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(24)]
        public virtual extern int ReceivedBytes { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(28)]
        public virtual extern bool InRecordingMode { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(29)]
        public virtual extern bool Tracked { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(30)]
        public virtual extern bool NeverShowScrollBar { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        public virtual extern event _IRViewerEvents_OnConnectedEventHandler OnConnected;
        public virtual extern event _IRViewerEvents_OnResolutionChangeEventHandler OnResolutionChange;
        public virtual extern event _IRViewerEvents_OnReceiveDataEventHandler OnReceiveData;
        public virtual extern event _IRViewerEvents_OnBreakEventHandler OnBreak;
        public virtual extern event _IRViewerEvents_OnRefreshRegionEventHandler OnRefreshRegion;
        public virtual extern event _IRViewerEvents_OnTransferFileEventHandler OnTransferFile;
        public virtual extern event _IRViewerEvents_OnTransferFileFailedEventHandler OnTransferFileFailed;
        public virtual extern event _IRViewerEvents_OnQueryHostFailedEventHandler OnQueryHostFailed;
        public virtual extern event _IRViewerEvents_OnConnectViaServerFailedEventHandler OnConnectViaServerFailed;
        public virtual extern event _IRViewerEvents_OnPassthroughRouteFailedEventHandler OnPassthroughRouteFailed;
        public virtual extern event _IRViewerEvents_OnReceiveRawDataEventHandler OnReceiveRawData;
    }
}
