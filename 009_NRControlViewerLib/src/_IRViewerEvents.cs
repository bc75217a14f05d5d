namespace NRControlViewerLib
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Dispatch-only source interface; events arrive by DispId, so numbers must match the
    /// component's event map.
    /// </summary>
    [ComImport, InterfaceType((short) 2), TypeLibType((short) 0x1000), Guid("35FE9E3A-FC38-46E9-8DD7-CB62EE78C155")]
    public interface _IRViewerEvents
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void OnConnected();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void OnResolutionChange();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void OnReceiveData([In] int lID, [In, MarshalAs(UnmanagedType.BStr)] string bstrMessage);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void OnBreak();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void OnRefreshRegion([In] int xPosition, [In] int yPosition, [In] int lWidth, [In] int lHeight);
        /// <summary>
        /// bContinue is passed by reference so a handler can set it false to skip or stop the
        /// transfer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void OnTransferFile([MarshalAs(UnmanagedType.Interface), In] IFileInfo pInfo, [Out, In] ref bool bContinue);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void OnTransferFileFailed([In, MarshalAs(UnmanagedType.Interface)] IFileInfo pInfo);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        void OnQueryHostFailed();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void OnConnectViaServerFailed();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        void OnPassthroughRouteFailed();
        /// <summary>
        /// lPointer is a 32-bit native address valid only during the callback; copy the lSize bytes
        /// before returning.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void OnReceiveRawData([In] int lPointer, [In] int lSize);
    }

    [ComVisible(false)]
    public delegate void _IRViewerEvents_OnBreakEventHandler();

    [ComVisible(false)]
    public delegate void _IRViewerEvents_OnConnectedEventHandler();

    [ComVisible(false)]
    public delegate void _IRViewerEvents_OnConnectViaServerFailedEventHandler();

    [ComVisible(false)]
    public delegate void _IRViewerEvents_OnPassthroughRouteFailedEventHandler();

    [ComVisible(false)]
    public delegate void _IRViewerEvents_OnQueryHostFailedEventHandler();

    [ComVisible(false)]
    public delegate void _IRViewerEvents_OnReceiveDataEventHandler([In] int lID, [In, MarshalAs(UnmanagedType.BStr)] string bstrMessage);

    [ComVisible(false)]
    public delegate void _IRViewerEvents_OnReceiveRawDataEventHandler([In] int lPointer, [In] int lSize);

    [ComVisible(false)]
    public delegate void _IRViewerEvents_OnRefreshRegionEventHandler([In] int xPosition, [In] int yPosition, [In] int lWidth, [In] int lHeight);

    [ComVisible(false)]
    public delegate void _IRViewerEvents_OnResolutionChangeEventHandler();

    [ComVisible(false)]
    public delegate void _IRViewerEvents_OnTransferFileEventHandler([MarshalAs(UnmanagedType.Interface), In] IFileInfo pInfo, [In, Out] ref bool bContinue);

    [ComVisible(false)]
    public delegate void _IRViewerEvents_OnTransferFileFailedEventHandler([In, MarshalAs(UnmanagedType.Interface)] IFileInfo pInfo);
    
    /// <summary>
    /// Generated duplicate of enumDIRECTION; the two are interchangeable only while member order
    /// stays GETFILE, PUTFILE.
    /// </summary>
    public enum __MIDL___MIDL_itf_NRControlViewer_0000_0000_0001
    {
        GETFILE,
        PUTFILE
    }

    /// <summary>
    /// Generated duplicate of enumSTYLE; values rely on implicit 0 and 1 matching it.
    /// </summary>
    public enum __MIDL___MIDL_itf_NRControlViewer_0000_0000_0002
    {
        BREAKCURRENTCONNECTION,
        KEEPCURRENTCONNECTION
    }
    public enum enumDIRECTION
    {
        GETFILE,
        PUTFILE
    }
    /// <summary>
    /// Explicit values keep this enum in step with the component's numeric constants.
    /// </summary>
    public enum enumSTYLE
    {
        BREAKCURRENTCONNECTION = 0,
        KEEPCURRENTCONNECTION = 1
    }
}
