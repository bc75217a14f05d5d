/*
 * Receives the viewer control's COM event callbacks through the _IRViewerEvents sink interface and
 * re-raises each one on the owning AxRViewer wrapper as a .NET event. Every callback wraps its
 * arguments in an EventArgs or a matching event object, then calls the parent's RaiseOnOn method
 * with the parent as sender. OnTransferFile is the only callback that passes a value back to the
 * caller.
 */
namespace AxNRControlViewerLib {
    using System;
    using System.Windows.Forms;
    using System.Runtime.InteropServices;
    using Microsoft.Win32;

    using NRControlViewerLib;
    
    /// <summary>
    /// ClassInterfaceType.None generates no class interface, so COM reaches this object only
    /// through the event interface it implements.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class AxRViewerEventMulticaster : _IRViewerEvents {
        
        /// <summary>
        /// Set once by the constructor and read by every callback, so a null parent would make each
        /// event throw.
        /// </summary>
        private AxRViewer parent;
        
        public AxRViewerEventMulticaster(AxRViewer parent) {
            this.parent = parent;
        }
        
        public virtual void OnConnected() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnConnected(parent, e);
        }
        
        public virtual void OnResolutionChange() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnResolutionChange(parent, e);
        }
        
        public virtual void OnReceiveData(int lID, string bstrMessage) {
            _IRViewerEvents_OnReceiveDataEvent e = new _IRViewerEvents_OnReceiveDataEvent(lID, bstrMessage);
            parent.RaiseOnOnReceiveData(parent, e);
        }
        
        public virtual void OnBreak() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnBreak(parent, e);
        }
        
        public virtual void OnRefreshRegion(int xPosition, int yPosition, int lWidth, int lHeight) {
            _IRViewerEvents_OnRefreshRegionEvent e = new _IRViewerEvents_OnRefreshRegionEvent(xPosition, yPosition, lWidth, lHeight);
            parent.RaiseOnOnRefreshRegion(parent, e);
        }
        
        public virtual void OnTransferFile(NRControlViewerLib.IFileInfo pInfo, ref bool bContinue) {
            // The incoming bContinue is copied into the event object so handlers can read it and
            // change it.
            _IRViewerEvents_OnTransferFileEvent e = new _IRViewerEvents_OnTransferFileEvent(pInfo, bContinue);
            parent.RaiseOnOnTransferFile(parent, e);
            // Writes the handler's choice back through the ref parameter: if the caller passes
            // true and a handler sets e.bContinue to false, the caller receives false.
            bContinue = e.bContinue;
        }
        
        public virtual void OnTransferFileFailed(NRControlViewerLib.IFileInfo pInfo) {
            _IRViewerEvents_OnTransferFileFailedEvent e = new _IRViewerEvents_OnTransferFileFailedEvent(pInfo);
            parent.RaiseOnOnTransferFileFailed(parent, e);
        }
        
        public virtual void OnQueryHostFailed() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnQueryHostFailed(parent, e);
        }
        
        public virtual void OnConnectViaServerFailed() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnConnectViaServerFailed(parent, e);
        }
        
        public virtual void OnPassthroughRouteFailed() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnPassthroughRouteFailed(parent, e);
        }

        /// <summary>
        /// The pointer and size reach handlers unchanged as plain integers.
        /// </summary>
        public virtual void OnReceiveRawData(int lPointer, int lSize) {
            _IRViewerEvents_OnReceiveRawDataEvent e = new _IRViewerEvents_OnReceiveRawDataEvent(lPointer, lSize);
            parent.RaiseOnOnReceiveRawData(parent, e);
        }
    }
}
