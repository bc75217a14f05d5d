namespace AxNRControlViewerLib
{
    using System;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using System.ComponentModel;
    using System.Windows.Forms;
    using System.Runtime.CompilerServices;

    /// <summary>
    ///This class contains the Ax Wrapper for the ActiveX Control and its methods.
    ///</summary>
    [ClsidAttribute("{8e8e1a5a-e132-426b-b0ce-422e266f27db}")]
    [DefaultEventAttribute("OnConnected")]
    [DesignTimeVisibleAttribute(true)]
    public class AxRViewer : AxHost
    {
        /// <summary>
        /// This is null until AttachInterfaces succeeds. Every member checks it first and throws
        /// InvalidActiveXStateException, so nothing here can be used before the control has been
        /// created.
        /// </summary>
        private NRControlViewerLib.IRViewer ocx;
        /// <summary>
        /// This is the sink passed to ConnectionPointCookie in CreateSink. Holding it in a field
        /// keeps it reachable for as long as the connection is open.
        /// </summary>
        private AxRViewerEventMulticaster eventMulticaster;
        /// <summary>
        /// This is the handle to the event connection made in CreateSink. DetachSink uses it to
        /// disconnect.
        /// </summary>
        private ConnectionPointCookie cookie;
        
        /// <summary>
        ///Occurs when [on connected].
        ///</summary>
        public event System.EventHandler OnConnected;
        /// <summary>
        ///Occurs when [on resolution change].
        ///</summary>
        public event System.EventHandler OnResolutionChange;
        /// <summary>
        ///Occurs when [on receive data].
        ///</summary>
        public event _IRViewerEvents_OnReceiveDataEventHandler OnReceiveData;
        /// <summary>
        ///Occurs when [on break].
        ///</summary>
        public event System.EventHandler OnBreak;
        /// <summary>
        ///Occurs when [on refresh region].
        ///</summary>
        public event  _IRViewerEvents_OnRefreshRegionEventHandler OnRefreshRegion;
        /// <summary>
        ///Occurs when [on transfer file].
        ///</summary>
        public event _IRViewerEvents_OnTransferFileEventHandler OnTransferFile;
        /// <summary>
        ///Occurs when [on transfer file failed].
        ///</summary>
        public event  _IRViewerEvents_OnTransferFileFailedEventHandler OnTransferFileFailed;
        /// <summary>
        ///Occurs when [on query host failed].
        ///</summary>
        public event System.EventHandler OnQueryHostFailed;
        /// <summary>
        ///Occurs when [on connect via server failed].
        ///</summary>
        public event System.EventHandler OnConnectViaServerFailed;
        /// <summary>
        ///Occurs when [on passthrough route failed].
        ///</summary>
        public event System.EventHandler OnPassthroughRouteFailed;
        /// <summary>
        ///Occurs when [on receive raw data].
        ///</summary>
        public event _IRViewerEvents_OnReceiveRawDataEventHandler OnReceiveRawData;

        /// <summary>
        ///Initializes a new instance of the <see cref="AxRViewer"/> class.
        ///</summary>
        public AxRViewer() : 
                base("8e8e1a5a-e132-426b-b0ce-422e266f27db")
        {
        }

        /// <summary>
        ///Gets a value indicating whether this <see cref="AxRViewer"/> is connected.
        ///</summary>
        /// <value>
        ///	<c>true</c> if connected; otherwise, <c>false</c>.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(2)]
        public virtual bool Connected
        {
            get
            {
                // Every property and method follows this pattern. While ocx is null it throws
                // InvalidActiveXStateException carrying the member name and whether it was a get,
                // a set or a call. Keep the string equal to the member name when renaming.
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Connected", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Connected;
            }
        }
                
        /// <summary>
        ///Gets or sets a value indicating whether [stretch].
        ///</summary>
        /// <value>
        ///	<c>true</c> if [stretch]; otherwise, <c>false</c>.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(4)]
        public virtual bool Stretch
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Stretch", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Stretch;
            }
            // Like every property in this class, this one is hidden from designer serialization,
            // so no value is written into form code. Values must be set at run time, after ocx has
            // been assigned. Setters pass the value to the control unchanged, with no range or
            // null check.
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Stretch", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Stretch = value;
            }
        }
        
        /// <summary>
        ///Gets the width of the remote screen.
        ///</summary>
        /// <value>
        ///	<c>RemoteScreenWidth</c> the width of the remote screen.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(5)]
        public virtual int RemoteScreenWidth
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("RemoteScreenWidth", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.RemoteScreenWidth;
            }
        }
        
        /// <summary>
        ///Gets the height of the remote screen.
        ///</summary>
        /// <value>
        ///	<c>RemoteScreenHeight</c> the height of the remote screen.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(6)]
        public virtual int RemoteScreenHeight
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("RemoteScreenHeight", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.RemoteScreenHeight;
            }
        }

        /// <summary>
        ///Gets or sets a value indicating whether [operable].
        ///</summary>
        /// <value>
        ///	<c>true</c> if [operable]; otherwise, <c>false</c>.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(8)]
        public virtual bool Operable
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Operable", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Operable;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Operable", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Operable = value;
            }
        }

        /// <summary>
        ///Gets the file queue.
        ///</summary>
        /// <value>
        ///	<c>FileQueue</c> the queue of files to transfer.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(10)]
        [Browsable(false)]
        public virtual NRControlViewerLib.IFileQueue FileQueue
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("FileQueue", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // The interface returned here comes straight from the control. The property is
                // hidden from the property browser, so it is reached only from code.
                return this.ocx.FileQueue;
            }
        }

        /// <summary>
        ///Gets a value indicating whether [in listening mode].
        ///</summary>
        /// <value>
        ///	<c>true</c> if [in listening mode]; otherwise, <c>false</c>.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(14)]
        public virtual bool InListeningMode
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("InListeningMode", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.InListeningMode;
            }
        }
        
        /// <summary>
        ///Gets or sets the style.
        ///</summary>
        /// <value>
        ///	<c>Style</c> the style of the viewer.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(15)]
        public virtual NRControlViewerLib.enumSTYLE Style
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Style", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Style;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Style", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Style = value;
            }
        }
        
        /// <summary>
        ///Gets or sets a value indicating whether [support drop files].
        ///</summary>
        /// <value>
        ///	<c>true</c> if [support drop files]; otherwise, <c>false</c>.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(16)]
        public virtual bool SupportDropFiles
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("SupportDropFiles", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SupportDropFiles;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("SupportDropFiles", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.SupportDropFiles = value;
            }
        }

        /// <summary>
        ///Gets or sets the name of the login user.
        ///</summary>
        /// <value>
        ///	<c>LoginUserName</c> the name of the login user.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(18)]
        public virtual string LoginUserName
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("LoginUserName", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.LoginUserName;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("LoginUserName", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.LoginUserName = value;
            }
        }
        
        /// <summary>
        ///Gets or sets the login password.
        ///</summary>
        /// <value>
        ///	<c>LoginPassword</c> the login password.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(19)]
        public virtual string LoginPassword
        {
            // Because the property is hidden from designer serialization, the password never ends
            // up in generated form code. It has to be assigned at run time.
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("LoginPassword", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.LoginPassword;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("LoginPassword", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.LoginPassword = value;
            }
        }
        
        /// <summary>
        ///Sets the license.
        ///</summary>
        /// <value>
        ///	<c>License</c> the license of the control.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(20)]
        [Browsable(false)]
        public virtual string License
        {
            // License has only a setter, so its value cannot be read back through the wrapper. It
            // is hidden from both the property browser and designer serialization, so it must be
            // assigned in code, and only once ocx is non-null.
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("License", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.License = value;
            }
        }

        /// <summary>
        ///Gets or sets a value indicating whether [refresh region notify].
        ///</summary>
        /// <value>
        ///	<c>true</c> if [refresh region notify]; otherwise, <c>false</c>.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(21)]
        public virtual bool RefreshRegionNotify
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("RefreshRegionNotify", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.RefreshRegionNotify;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("RefreshRegionNotify", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.RefreshRegionNotify = value;
            }
        }
        
        /// <summary>
        ///Gets or sets the frames.
        ///</summary>
        /// <value>
        ///	<c>Frames</c> the number of frames.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(23)]
        public virtual int Frames
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Frames", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Frames;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Frames", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Frames = value;
            }
        }

        /// <summary>
        ///Gets or sets the received bytes.
        ///</summary>
        /// <value>
        ///	<c>ReceivedBytes</c> the number of received bytes.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(24)]
        public virtual int ReceivedBytes
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("ReceivedBytes", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ReceivedBytes;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("ReceivedBytes", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ReceivedBytes = value;
            }
        }

        /// <summary>
        ///Gets a value indicating whether [in recording mode].
        ///</summary>
        /// <value>
        ///	<c>true</c> if [in recording mode]; otherwise, <c>false</c>.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(28)]
        public virtual bool InRecordingMode
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("InRecordingMode", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.InRecordingMode;
            }
        }

        /// <summary>
        ///Gets or sets a value indicating whether [tracked].
        ///</summary>
        /// <value>
        ///	<c>true</c> if [tracked]; otherwise, <c>false</c>.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(29)]
        public virtual bool Tracked
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Tracked", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Tracked;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("Tracked", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Tracked = value;
            }
        }
        
        /// <summary>
        ///Gets or sets a value indicating whether [never show scroll bar].
        ///</summary>
        /// <value>
        ///	<c>true</c> if [never show scroll bar]; otherwise, <c>false</c>.
        ///</value>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispIdAttribute(30)]
        public virtual bool NeverShowScrollBar
        {
            get
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("NeverShowScrollBar", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.NeverShowScrollBar;
            }
            set
            {
                if ((this.ocx == null))
                {
                    throw new AxHost.InvalidActiveXStateException("NeverShowScrollBar", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.NeverShowScrollBar = value;
            }
        }

        /// <summary>
        ///Sends the raw data.
        ///</summary>
        /// <param name="lPointer">
        ///A <see cref="System.Int32"/> that represents the l pointer.
        ///</param>
        /// <param name="lSize">
        ///A <see cref="System.Int32"/> that represents the l size.
        ///</param>
        /// <returns>
        ///A <see cref="System.Boolean"/> value.
        ///</returns>
        public virtual bool SendRawData(int lPointer, int lSize)
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("SendRawData", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // lPointer and lSize reach the control unchanged. The wrapper checks neither their
            // range nor their sign, so what values are accepted is decided by the control. The
            // bool is the control's own result.
            bool returnValue =  this.ocx.SendRawData(lPointer, lSize);
            return returnValue;
        }

        /// <summary>
        ///Starts the recording.
        ///</summary>
        /// <param name="bstrFileName">
        ///A <see cref="System.String"/> that represents the BSTR file name.
        ///</param>
        /// <returns>
        ///A <see cref="System.Boolean"/> value.
        ///</returns>
        public virtual bool StartRecording(string bstrFileName)
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("StartRecording", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // bstrFileName is passed on unchanged. InRecordingMode has no setter, so
            // StartRecording and StopRecording are this wrapper's only way to change recording
            // state.
            bool returnValue =  this.ocx.StartRecording(bstrFileName);
            return returnValue;
        }

        /// <summary>
        ///Stops the recording.
        ///</summary>
        public virtual void StopRecording()
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("StopRecording", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.StopRecording();
        }

        /// <summary>
        ///Connects the specified BSTR ip.
        ///</summary>
        /// <param name="bstrIP">
        ///A <see cref="System.String"/> that represents the BSTR ip.
        ///</param>
        /// <param name="lPort">
        ///A <see cref="System.Int32"/> that represents the l port.
        ///</param>
        /// <param name="bstrExtraData">
        ///A <see cref="System.String"/> that represents the BSTR extra data.
        ///</param>
        /// <returns>
        ///A <see cref="System.Boolean"/> value.
        ///</returns>
        public virtual bool Connect(string bstrIP, int lPort, string bstrExtraData)
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("Connect", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The result is the control's own. The wrapper neither validates bstrIP or lPort nor
            // waits for OnConnected before returning.
            bool returnValue = this.ocx.Connect(bstrIP, lPort, bstrExtraData);
            return returnValue;
        }

        /// <summary>
        ///Breaks this instance.
        ///</summary>
        public virtual void Break()
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("Break", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Break, StopRecording, StopListening, SendMessage and SendCAD return nothing. The
            // wrapper gives no sign of whether they had any effect.
            this.ocx.Break();
        }

        /// <summary>
        ///Sends the message.
        ///</summary>
        /// <param name="lID">
        ///A <see cref="System.Int32"/> that represents the l ID.
        ///</param>
        /// <param name="bstrMessageText">
        ///A <see cref="System.String"/> that represents the BSTR message text.
        ///</param>
        public virtual void SendMessage(int lID, string bstrMessageText)
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("SendMessage", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SendMessage(lID, bstrMessageText);
        }

        /// <summary>
        ///Gets the picture.
        ///</summary>
        /// <param name="xPosition">
        ///A <see cref="System.Int32"/> that represents the x position.
        ///</param>
        /// <param name="yPosition">
        ///A <see cref="System.Int32"/> that represents the y position.
        ///</param>
        /// <param name="lWidth">
        ///A <see cref="System.Int32"/> that represents the l width.
        ///</param>
        /// <param name="lHeight">
        ///A <see cref="System.Int32"/> that represents the l height.
        ///</param>
        /// <returns>
        ///A <see cref="System.Drawing.Image"/> value.
        ///</returns>
        public virtual System.Drawing.Image GetPicture(int xPosition, int yPosition, int lWidth, int lHeight)
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("GetPicture", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The control returns an OLE picture, and AxHost.GetPictureFromIPicture turns it into
            // a System.Drawing.Image. The four arguments follow the same order as the fields of
            // _IRViewerEvents_OnRefreshRegionEvent. A region reported by OnRefreshRegion can
            // therefore be passed straight back, for example 10, 20, 300, 200 for a 300 by 200
            // area at (10, 20).
            stdole.IPictureDisp temp = this.ocx.GetPicture(xPosition, yPosition, lWidth, lHeight);
            return AxHost.GetPictureFromIPicture(temp);
        }

        /// <summary>
        ///Sends the files.
        ///</summary>
        public virtual void SendFiles()
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("SendFiles", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // SendFiles takes no arguments, so what it sends depends on state already held by the
            // control. This wrapper keeps no file list of its own.
            this.ocx.SendFiles();
        }
        
        /// <summary>
        ///Starts the listening.
        ///</summary>
        /// <param name="lPort">
        ///A <see cref="System.Int32"/> that represents the l port.
        ///</param>
        /// <returns>
        ///A <see cref="System.Boolean"/> value.
        ///</returns>
        public virtual bool StartListening(int lPort)
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("StartListening", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // InListeningMode has no setter, so StartListening and StopListening are this
            // wrapper's only way to change listening state. lPort is passed on without a range
            // check.
            bool returnValue =  this.ocx.StartListening(lPort);
            return returnValue;
        }
        
        /// <summary>
        ///Stops the listening.
        ///</summary>
        public virtual void StopListening()
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("StopListening", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.StopListening();
        }
        
        /// <summary>
        ///Connects the via server.
        ///</summary>
        /// <param name="bstrGateServer">
        ///A <see cref="System.String"/> that represents the BSTR gate server.
        ///</param>
        /// <param name="lPort">
        ///A <see cref="System.Int32"/> that represents the l port.
        ///</param>
        /// <param name="bstrQuerHost">
        ///A <see cref="System.String"/> that represents the BSTR quer host.
        ///</param>
        /// <param name="bstrExtraData">
        ///A <see cref="System.String"/> that represents the BSTR extra data.
        ///</param>
        /// <returns>
        ///A <see cref="System.Boolean"/> value.
        ///</returns>
        public virtual bool ConnectViaServer(string bstrGateServer, int lPort, string bstrQuerHost, string bstrExtraData)
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("ConnectViaServer", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The four arguments go to the control in the order given, with bstrQuerHost third.
            // The wrapper adds no checks, and the bool is the control's result.
            bool returnValue = this.ocx.ConnectViaServer(bstrGateServer, lPort, bstrQuerHost, bstrExtraData);
            return returnValue;
        }
        
        /// <summary>
        ///Sends the CAD.
        ///</summary>
        public virtual void SendCAD()
        {
            if ((this.ocx == null))
            {
                throw new AxHost.InvalidActiveXStateException("SendCAD", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SendCAD();
        }
        
        /// <summary>
        ///Creates the sink.
        ///</summary>
        protected override void CreateSink()
        {
            try
            {
                // The multicaster must exist before the cookie, because ConnectionPointCookie
                // subscribes it as the sink for the control's _IRViewerEvents interface. This step
                // reads ocx, so it depends on AttachInterfaces having run first. Any failure here
                // is discarded: the control's properties and methods still work, but none of the
                // events declared above will be raised, and cookie may stay null.
                this.eventMulticaster = new AxRViewerEventMulticaster(this);
                this.cookie = new ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(NRControlViewerLib._IRViewerEvents));
            }
            catch (System.Exception)
            {
            }
        }

        /// <summary>
        ///Detaches the sink.
        ///</summary>
        protected override void DetachSink()
        {
            try
            {
                // Disconnect removes the sink from the control's connection point. If CreateSink
                // never set cookie, the resulting exception is discarded too, so detaching never
                // throws.
                this.cookie.Disconnect();
            }
            catch (System.Exception)
            {
            }
        }

        /// <summary>
        ///Attaches the interfaces.
        ///</summary>
        protected override void AttachInterfaces()
        {
            try
            {
                // AxHost calls this once the control object exists. GetOcx returns the object
                // created from the CLSID passed to the base constructor, and that string must
                // match ClsidAttribute. If the cast to IRViewer throws, the exception is discarded
                // and ocx stays null. Every later member call then throws
                // InvalidActiveXStateException instead of failing here.
                this.ocx = ((NRControlViewerLib.IRViewer)(this.GetOcx()));
            }
            catch (System.Exception)
            {
            }
        }
        
        /// <summary>
        ///Raises the event on on connected.
        ///</summary>
        /// <param name="sender">
        ///A <see cref="System.Object"/> that represents the sender.
        ///</param>
        /// <param name="e">
        ///A <see cref="System.EventArgs"/> that represents the e.
        ///</param>
        internal void RaiseOnOnConnected(object sender, EventArgs e)
        {
            // The RaiseOnOn methods are internal, so only code in this assembly can raise these
            // events. With no handler attached, the call does nothing. sender and e are passed on
            // unchanged, so handlers see whatever sender the caller supplied.
            if ((this.OnConnected != null))
            {
                this.OnConnected(sender, e);
            }
        }
        
        /// <summary>
        ///Raises the event on on resolution change.
        ///</summary>
        /// <param name="sender">
        ///A <see cref="System.Object"/> that represents the sender.
        ///</param>
        /// <param name="e">
        ///A <see cref="System.EventArgs"/> that represents the e.
        ///</param>
        internal void RaiseOnOnResolutionChange(object sender, System.EventArgs e)
        {
            if ((this.OnResolutionChange != null))
            {
                this.OnResolutionChange(sender, e);
            }
        }
        
        /// <summary>
        ///Raises the event on on receive data.
        ///</summary>
        /// <param name="sender">
        ///A <see cref="System.Object"/> that represents the sender.
        ///</param>
        /// <param name="e">
        ///A <see cref="AxNRControlViewerLib._IRViewerEvents_OnReceiveDataEvent"/> that represents the e.
        ///</param>
        internal void RaiseOnOnReceiveData(object sender, AxNRControlViewerLib._IRViewerEvents_OnReceiveDataEvent e)
        {
            if ((this.OnReceiveData != null))
            {
                this.OnReceiveData(sender, e);
            }
        }
        
        /// <summary>
        ///Raises the event on on break.
        ///</summary>
        /// <param name="sender">
        ///A <see cref="System.Object"/> that represents the sender.
        ///</param>
        /// <param name="e">
        ///A <see cref="System.EventArgs"/> that represents the e.
        ///</param>
        internal void RaiseOnOnBreak(object sender, System.EventArgs e)
        {
            if ((this.OnBreak != null))
            {
                this.OnBreak(sender, e);
            }
        }
        
        /// <summary>
        ///Raises the event on on refresh region.
        ///</summary>
        /// <param name="sender">
        ///A <see cref="System.Object"/> that represents the sender.
        ///</param>
        /// <param name="e">
        ///A <see cref="AxNRControlViewerLib._IRViewerEvents_OnRefreshRegionEvent"/> that represents the e.
        ///</param>
        internal void RaiseOnOnRefreshRegion(object sender, AxNRControlViewerLib._IRViewerEvents_OnRefreshRegionEvent e)
        {
            if ((this.OnRefreshRegion != null))
            {
                this.OnRefreshRegion(sender, e);
            }
        }
        
        /// <summary>
        ///Raises the event on on transfer file.
        ///</summary>
        /// <param name="sender">
        ///A <see cref="System.Object"/> that represents the sender.
        ///</param>
        /// <param name="e">
        ///A <see cref="AxNRControlViewerLib._IRViewerEvents_OnTransferFileEvent"/> that represents the e.
        ///</param>
        internal void RaiseOnOnTransferFile(object sender, AxNRControlViewerLib._IRViewerEvents_OnTransferFileEvent e)
        {
            if ((this.OnTransferFile != null))
            {
                this.OnTransferFile(sender, e);
            }
        }
        
        /// <summary>
        ///Raises the event on on transfer file failed.
        ///</summary>
        /// <param name="sender">
        ///A <see cref="System.Object"/> that represents the sender.
        ///</param>
        /// <param name="e">
        ///A <see cref="AxNRControlViewerLib._IRViewerEvents_OnTransferFileFailedEvent"/> that represents the e.
        ///</param>
        internal void RaiseOnOnTransferFileFailed(object sender, AxNRControlViewerLib._IRViewerEvents_OnTransferFileFailedEvent e)
        {
            if ((this.OnTransferFileFailed != null))
            {
                this.OnTransferFileFailed(sender, e);
            }
        }
        
        /// <summary>
        ///Raises the event on on query host failed.
        ///</summary>
        /// <param name="sender">
        ///A <see cref="System.Object"/> that represents the sender.
        ///</param>
        /// <param name="e">
        ///A <see cref="System.EventArgs"/> that represents the e.
        ///</param>
        internal void RaiseOnOnQueryHostFailed(object sender, System.EventArgs e)
        {
            if ((this.OnQueryHostFailed != null))
            {
                this.OnQueryHostFailed(sender, e);
            }
        }
        
        /// <summary>
        ///Raises the event on on connect via server failed.
        ///</summary>
        /// <param name="sender">
        ///A <see cref="System.Object"/> that represents the sender.
        ///</param>
        /// <param name="e">
        ///A <see cref="System.EventArgs"/> that represents the e.
        ///</param>
        internal void RaiseOnOnConnectViaServerFailed(object sender, System.EventArgs e)
        {
            if ((this.OnConnectViaServerFailed != null))
            {
                this.OnConnectViaServerFailed(sender, e);
            }
        }
        
        /// <summary>
        ///Raises the event on on passthrough route failed.
        ///</summary>
        /// <param name="sender">
        ///A <see cref="System.Object"/> that represents the sender.
        ///</param>
        /// <param name="e">
        ///A <see cref="System.EventArgs"/> that represents the e.
        ///</param>
        internal void RaiseOnOnPassthroughRouteFailed(object sender, System.EventArgs e)
        {
            if ((this.OnPassthroughRouteFailed != null))
            {
                this.OnPassthroughRouteFailed(sender, e);
            }
        }
        
        /// <summary>
        ///Raises the event on on receive raw data.
        ///</summary>
        /// <param name="sender">
        ///A <see cref="System.Object"/> that represents the sender.
        ///</param>
        /// <param name="e">
        ///A <see cref="AxNRControlViewerLib._IRViewerEvents_OnReceiveRawDataEvent"/> that represents the e.
        ///</param>
        internal void RaiseOnOnReceiveRawData(object sender, AxNRControlViewerLib._IRViewerEvents_OnReceiveRawDataEvent e)
        {
            if ((this.OnReceiveRawData != null))
            {
                this.OnReceiveRawData(sender, e);
            }
        }
    }
    
    /// <summary>
    ///_IRViewerEvents_OnReceiveDataEvent
    ///</summary>
    public class _IRViewerEvents_OnReceiveDataEvent
    {
        /// <summary>
        ///lID value
        ///</summary>
        public int lID;
        /// <summary>
        ///bstrMessage value
        ///</summary>
        public string bstrMessage;
        
        /// <summary>
        ///.ctor
        ///</summary>
        /// <param name="lID">
        ///value of lID
        ///</param>
        /// <param name="bstrMessage">
        ///value of bstrMessage
        ///</param>
        public _IRViewerEvents_OnReceiveDataEvent(int lID, string bstrMessage)
        {
            this.lID = lID;
            this.bstrMessage = bstrMessage;
        }
    }
    
    /// <summary>
    ///_IRViewerEvents_OnRefreshRegionEvent
    ///</summary>
    public class _IRViewerEvents_OnRefreshRegionEvent
    {
        /// <summary>
        ///xPosition value
        ///</summary>
        public int xPosition;
        /// <summary>
        ///yPosition value
        ///</summary>
        public int yPosition;
        /// <summary>
        ///lWidth value
        ///</summary>
        public int lWidth;
        /// <summary>
        ///lHeight value
        ///</summary>
        public int lHeight;
        
        /// <summary>
        ///.ctor
        ///</summary>
        /// <param name="xPosition">
        ///value of xPosition
        ///</param>
        /// <param name="yPosition">
        ///value of yPosition
        ///</param>
        /// <param name="lWidth">
        ///value of lWidth
        ///</param>
        /// <param name="lHeight">
        ///value of lHeight
        ///</param>
        public _IRViewerEvents_OnRefreshRegionEvent(int xPosition, int yPosition, int lWidth, int lHeight)
        {
            // The fields match GetPicture's parameters in name and order.
            this.xPosition = xPosition;
            this.yPosition = yPosition;
            this.lWidth = lWidth;
            this.lHeight = lHeight;
        }
    }
    
    /// <summary>
    ///_IRViewerEvents_OnTransferFileEvent
    ///</summary>
    public class _IRViewerEvents_OnTransferFileEvent
    {
        /// <summary>
        ///pInfo value
        ///</summary>
        public NRControlViewerLib.IFileInfo pInfo;
        /// <summary>
        ///bContinue value
        ///</summary>
        public bool bContinue;
        
        /// <summary>
        ///.ctor
        ///</summary>
        /// <param name="pInfo">
        ///value of pInfo
        ///</param>
        /// <param name="bContinue">
        ///value of bContinue
        ///</param>
        public _IRViewerEvents_OnTransferFileEvent(NRControlViewerLib.IFileInfo pInfo, bool bContinue)
        {
            // The fields are public and writable, and the handler receives this same instance. A
            // value a handler assigns to bContinue is therefore visible to whoever raised the
            // event once the handler returns.
            this.pInfo = pInfo;
            this.bContinue = bContinue;
        }
    }
    
    /// <summary>
    ///_IRViewerEvents_OnTransferFileFailedEvent
    ///</summary>
    public class _IRViewerEvents_OnTransferFileFailedEvent
    {
        /// <summary>
        ///pInfo value
        ///</summary>
        public NRControlViewerLib.IFileInfo pInfo;
        
        /// <summary>
        ///.ctor
        ///</summary>
        /// <param name="pInfo">
        ///value of pInfo
        ///</param>
        public _IRViewerEvents_OnTransferFileFailedEvent(NRControlViewerLib.IFileInfo pInfo)
        {
            this.pInfo = pInfo;
        }
    }
    
    /// <summary>
    ///_IRViewerEvents_OnReceiveRawDataEvent
    ///</summary>
    public class _IRViewerEvents_OnReceiveRawDataEvent
    {
        /// <summary>
        ///lPointer value
        ///</summary>
        public int lPointer;
        /// <summary>
        ///lSize value
        ///</summary>
        public int lSize;
        
        /// <summary>
        ///.ctor
        ///</summary>
        /// <param name="lPointer">
        ///value of lPointer
        ///</param>
        /// <param name="lSize">
        ///value of lSize
        ///</param>
        public _IRViewerEvents_OnReceiveRawDataEvent(int lPointer, int lSize)
        {
            // lPointer and lSize are kept as the plain ints received. This class never reads the
            // memory they describe.
            this.lPointer = lPointer;
            this.lSize = lSize;
        }
    }

    /// <summary>
    ///_IRViewerEvents_OnReceiveDataEventHandler
    ///</summary>
    /// <param name="sender">
    ///senders value
    ///</param>
    /// <param name="e">
    ///e value
    ///</param>
    public delegate void _IRViewerEvents_OnReceiveDataEventHandler(object sender, _IRViewerEvents_OnReceiveDataEvent e);
    /// <summary>
    ///_IRViewerEvents_OnReceiveRawDataEventHandler
    ///</summary>
    /// <param name="sender">
    ///senders value
    ///</param>
    /// <param name="e">
    ///e value
    ///</param>
    public delegate void _IRViewerEvents_OnReceiveRawDataEventHandler(object sender, _IRViewerEvents_OnReceiveRawDataEvent e);
    /// <summary>
    ///_IRViewerEvents_OnRefreshRegionEventHandler
    ///</summary>
    /// <param name="sender">
    ///senders value
    ///</param>
    /// <param name="e">
    ///e value
    ///</param>
    public delegate void _IRViewerEvents_OnRefreshRegionEventHandler(object sender, _IRViewerEvents_OnRefreshRegionEvent e);
    /// <summary>
    ///_IRViewerEvents_OnTransferFileEventHandler
    ///</summary>
    /// <param name="sender">
    ///senders value
    ///</param>
    /// <param name="e">
    ///e value
    ///</param>
    public delegate void _IRViewerEvents_OnTransferFileEventHandler(object sender, _IRViewerEvents_OnTransferFileEvent e);
    /// <summary>
    ///_IRViewerEvents_OnTransferFileFailedEventHandler
    ///</summary>
    /// <param name="sender">
    ///senders value
    ///</param>
    /// <param name="e">
    ///e value
    ///</param>
    public delegate void _IRViewerEvents_OnTransferFileFailedEventHandler(object sender, _IRViewerEvents_OnTransferFileFailedEvent e);
}
