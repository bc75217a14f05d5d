namespace NRControlViewerLib
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The coclass interface: IRViewer with the control's events, created as RViewerClass.
    /// </summary>
    [ComImport, Guid("32572094-4459-438D-B7FF-4D5CD8C27089"), CoClass(typeof(RViewerClass))]
    public interface RViewer : IRViewer, _IRViewerEvents_Event
    {
    }

    /// <summary>
    /// One file of the control's file queue, handed to OnTransferFile and OnTransferFileFailed.
    /// No member of it is called here, and its Guid is not known from the files (this one is new).
    /// </summary>
    [ComImport, Guid("27b7c3a7-be00-4c1c-a95c-f66a7daf7755"), TypeLibType((short) 0x10c0)]
    public interface IFileInfo
    {
    }

    /// <summary>
    /// The events of _IRViewerEvents as .NET events; _IRViewerEvents_EventProvider adds and removes
    /// their sinks at the control's connection point.
    /// </summary>
    [ComEventInterface(typeof(_IRViewerEvents), typeof(_IRViewerEvents_EventProvider)), TypeLibType((short) 0x10), ComVisible(false)]
    public interface _IRViewerEvents_Event
    {
        event _IRViewerEvents_OnConnectedEventHandler OnConnected;
        event _IRViewerEvents_OnResolutionChangeEventHandler OnResolutionChange;
        event _IRViewerEvents_OnReceiveDataEventHandler OnReceiveData;
        event _IRViewerEvents_OnBreakEventHandler OnBreak;
        event _IRViewerEvents_OnRefreshRegionEventHandler OnRefreshRegion;
        event _IRViewerEvents_OnTransferFileEventHandler OnTransferFile;
        event _IRViewerEvents_OnTransferFileFailedEventHandler OnTransferFileFailed;
        event _IRViewerEvents_OnQueryHostFailedEventHandler OnQueryHostFailed;
        event _IRViewerEvents_OnConnectViaServerFailedEventHandler OnConnectViaServerFailed;
        event _IRViewerEvents_OnPassthroughRouteFailedEventHandler OnPassthroughRouteFailed;
        event _IRViewerEvents_OnReceiveRawDataEventHandler OnReceiveRawData;
    }

    /// <summary>
    /// The events of _IRViewerEvents_Event, each on the provider's add_ and remove_ methods.
    /// </summary>
    internal sealed partial class _IRViewerEvents_EventProvider
    {
        event _IRViewerEvents_OnConnectedEventHandler _IRViewerEvents_Event.OnConnected { add { add_OnConnected(value); } remove { remove_OnConnected(value); } }
        event _IRViewerEvents_OnResolutionChangeEventHandler _IRViewerEvents_Event.OnResolutionChange { add { add_OnResolutionChange(value); } remove { remove_OnResolutionChange(value); } }
        event _IRViewerEvents_OnReceiveDataEventHandler _IRViewerEvents_Event.OnReceiveData { add { add_OnReceiveData(value); } remove { remove_OnReceiveData(value); } }
        event _IRViewerEvents_OnBreakEventHandler _IRViewerEvents_Event.OnBreak { add { add_OnBreak(value); } remove { remove_OnBreak(value); } }
        event _IRViewerEvents_OnRefreshRegionEventHandler _IRViewerEvents_Event.OnRefreshRegion { add { add_OnRefreshRegion(value); } remove { remove_OnRefreshRegion(value); } }
        event _IRViewerEvents_OnTransferFileEventHandler _IRViewerEvents_Event.OnTransferFile { add { add_OnTransferFile(value); } remove { remove_OnTransferFile(value); } }
        event _IRViewerEvents_OnTransferFileFailedEventHandler _IRViewerEvents_Event.OnTransferFileFailed { add { add_OnTransferFileFailed(value); } remove { remove_OnTransferFileFailed(value); } }
        event _IRViewerEvents_OnQueryHostFailedEventHandler _IRViewerEvents_Event.OnQueryHostFailed { add { add_OnQueryHostFailed(value); } remove { remove_OnQueryHostFailed(value); } }
        event _IRViewerEvents_OnConnectViaServerFailedEventHandler _IRViewerEvents_Event.OnConnectViaServerFailed { add { add_OnConnectViaServerFailed(value); } remove { remove_OnConnectViaServerFailed(value); } }
        event _IRViewerEvents_OnPassthroughRouteFailedEventHandler _IRViewerEvents_Event.OnPassthroughRouteFailed { add { add_OnPassthroughRouteFailed(value); } remove { remove_OnPassthroughRouteFailed(value); } }
        event _IRViewerEvents_OnReceiveRawDataEventHandler _IRViewerEvents_Event.OnReceiveRawData { add { add_OnReceiveRawData(value); } remove { remove_OnReceiveRawData(value); } }
    }
}
