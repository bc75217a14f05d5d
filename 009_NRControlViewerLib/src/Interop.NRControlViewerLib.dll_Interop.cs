namespace NRControlViewerLib
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Sealed with no class interface, so COM sees only the _IRViewerEvents methods. The internal
    /// constructor means only this assembly creates sinks.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class _IRViewerEvents_SinkHelper : _IRViewerEvents
    {
        public _IRViewerEvents_OnConnectedEventHandler m_OnConnectedDelegate;
        public _IRViewerEvents_OnResolutionChangeEventHandler m_OnResolutionChangeDelegate;
        public _IRViewerEvents_OnReceiveDataEventHandler m_OnReceiveDataDelegate;
        public _IRViewerEvents_OnBreakEventHandler m_OnBreakDelegate;
        public _IRViewerEvents_OnRefreshRegionEventHandler m_OnRefreshRegionDelegate;
        public _IRViewerEvents_OnTransferFileEventHandler m_OnTransferFileDelegate;
        public _IRViewerEvents_OnTransferFileFailedEventHandler m_OnTransferFileFailedDelegate;
        public _IRViewerEvents_OnQueryHostFailedEventHandler m_OnQueryHostFailedDelegate;
        public _IRViewerEvents_OnConnectViaServerFailedEventHandler m_OnConnectViaServerFailedDelegate;
        public _IRViewerEvents_OnPassthroughRouteFailedEventHandler m_OnPassthroughRouteFailedDelegate;
        public _IRViewerEvents_OnReceiveRawDataEventHandler m_OnReceiveRawDataDelegate;
        /// <summary>
        /// Cookie for this sink's event connection. The constructor sets it to 0.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// Each event runs its delegate only if one is set, so events with no subscriber are
        /// dropped and cause no error.
        /// </summary>
        public void OnConnected()
        {
            if (this.m_OnConnectedDelegate != null)
            {
                this.m_OnConnectedDelegate();
            }
        }

        public void OnResolutionChange()
        {
            if (this.m_OnResolutionChangeDelegate != null)
            {
                this.m_OnResolutionChangeDelegate();
            }
        }

        public void OnReceiveData(int id, string data)
        {
            if (this.m_OnReceiveDataDelegate != null)
            {
                this.m_OnReceiveDataDelegate(id, data);
            }
        }

        public void OnBreak()
        {
            if (this.m_OnBreakDelegate != null)
            {
                this.m_OnBreakDelegate();
            }
        }

        public void OnRefreshRegion(int x, int y, int width, int height)
        {
            if (this.m_OnRefreshRegionDelegate != null)
            {
                this.m_OnRefreshRegionDelegate(x, y, width, height);
            }
        }

        /// <summary>
        /// Result is passed by reference, so whatever the handler stores goes back to the native
        /// caller. With no handler, the caller's own value comes back unchanged.
        /// </summary>
        public void OnTransferFile(IFileInfo fileInfo, ref bool result)
        {
            if (this.m_OnTransferFileDelegate != null)
            {
                this.m_OnTransferFileDelegate(fileInfo, ref result);
            }
        }

        public void OnTransferFileFailed(IFileInfo fileInfo)
        {
            if (this.m_OnTransferFileFailedDelegate != null)
            {
                this.m_OnTransferFileFailedDelegate(fileInfo);
            }
        }

        public void OnQueryHostFailed()
        {
            if (this.m_OnQueryHostFailedDelegate != null)
            {
                this.m_OnQueryHostFailedDelegate();
            }
        }

        public void OnConnectViaServerFailed()
        {
            if (this.m_OnConnectViaServerFailedDelegate != null)
            {
                this.m_OnConnectViaServerFailedDelegate();
            }
        }

        public void OnPassthroughRouteFailed()
        {
            if (this.m_OnPassthroughRouteFailedDelegate != null)
            {
                this.m_OnPassthroughRouteFailedDelegate();
            }
        }

        /// <summary>
        /// Pointer and size are forwarded untouched. Nothing here reads the memory they describe.
        /// </summary>
        public void OnReceiveRawData(int pointer, int size)
        {
            if (this.m_OnReceiveRawDataDelegate != null)
            {
                this.m_OnReceiveRawDataDelegate(pointer, size);
            }
        }

        internal _IRViewerEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_OnConnectedDelegate = null;
            this.m_OnResolutionChangeDelegate = null;
            this.m_OnReceiveDataDelegate = null;
            this.m_OnBreakDelegate = null;
            this.m_OnRefreshRegionDelegate = null;
            this.m_OnTransferFileDelegate = null;
            this.m_OnTransferFileFailedDelegate = null;
            this.m_OnQueryHostFailedDelegate = null;
            this.m_OnConnectViaServerFailedDelegate = null;
            this.m_OnPassthroughRouteFailedDelegate = null;
            this.m_OnReceiveRawDataDelegate = null;
        }
    }

    /// <summary>
    /// 0x10c0 marks the interface as dual, dispatchable and non-extensible. Calls bind to the
    /// native object by the Guid and DispIds, which must match its type library.
    /// </summary>
    [ComImport, Guid("32572094-3459-438D-B7FF-5D5CD8C27137"), TypeLibType((short) 0x10c0)]
    public interface IFileQueue
    {
        /// <summary>
        /// bDeleteExisting and the direction travel with each queued entry. DeleteAll empties the
        /// queue.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void Add([In, MarshalAs(UnmanagedType.BStr)] string bstrFrom, [In, MarshalAs(UnmanagedType.BStr)] string bstrTo, [In, ComAliasName("NRControlViewerLib.enumDIRECTION")] enumDIRECTION enumDIRECTION, [In] bool bDeleteExisting);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void DeleteAll();
    }

    /// <summary>
    /// DispIds are not consecutive. Each one must keep the value the native component assigns, or
    /// calls reach the wrong member.
    /// </summary>
    [ComImport, Guid("32572094-4459-438D-B7FF-4D5CD8C27089"), TypeLibType((short) 0x10c0)]
    public interface IRViewer
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        bool Connect([In, MarshalAs(UnmanagedType.BStr)] string bstrIP, [In] int lPort, [In, MarshalAs(UnmanagedType.BStr)] string bstrExtraData);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void Break();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SendMessage([In] int lID, [In, MarshalAs(UnmanagedType.BStr)] string bstrMessageText);
        /// <summary>
        /// The native side builds the picture. The rectangle is passed through as given.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IPictureDisp")]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        stdole.IPictureDisp GetPicture([In] int xPosition, [In] int yPosition, [In] int lWidth, [In] int lHeight);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void SendFiles();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        bool StartListening([In] int lPort);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        void StopListening();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)]
        bool ConnectViaServer([In, MarshalAs(UnmanagedType.BStr)] string bstrGateServer, [In] int lPort, [In, MarshalAs(UnmanagedType.BStr)] string bstrQuerHost, [In, MarshalAs(UnmanagedType.BStr)] string bstrExtraData);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)]
        void SendCAD();
        /// <summary>
        /// TypeLibFunc 0x40 marks this member hidden in type-library browsers. It can still be
        /// called.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x19), TypeLibFunc((short) 0x40)]
        bool SendRawData([In] int lPointer, [In] int lSize);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1a)]
        bool StartRecording([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1b)]
        void StopRecording();
        [DispId(2)]
        bool Connected { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(4)]
        bool Stretch { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(5)]
        int RemoteScreenWidth { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(6)]
        int RemoteScreenHeight { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(8)]
        bool Operable { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(10)]
        IFileQueue FileQueue { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(14)]
        bool InListeningMode { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(15)]
        enumSTYLE Style { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(16)]
        bool SupportDropFiles { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(18)]
        string LoginUserName { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(19)]
        string LoginPassword { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(20)]
        string License { [MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(21)]
        bool RefreshRegionNotify { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(23)]
        int Frames { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(24)]
        int ReceivedBytes { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(28)]
        bool InRecordingMode { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(29)]
        bool Tracked { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(30)]
        bool NeverShowScrollBar { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
    }
}
