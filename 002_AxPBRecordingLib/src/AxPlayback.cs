/*
 * Wraps a COM playback control so a Windows Forms form can host it. AxHost creates the control
 * from the class id and then calls AttachInterfaces, which casts it to IPlayback and stores it in
 * ocx. Each public method and property checks ocx first and throws InvalidActiveXStateException
 * while it is null. Otherwise it passes the call straight to the control. Frame, Status, Stretch
 * and Tracked can be read and set, while XResolution and YResolution can only be read.
 */
namespace AxPBRecordingLib
{
    using PBRecordingLib;
    using System;
    using System.ComponentModel;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using System.Security.Permissions;
    using System.Windows.Forms;

    /// <summary>
    /// The class id here must match the string passed to the base constructor, because AxHost uses
    /// that string to create the control.
    /// </summary>
    [DesignTimeVisible(true), AxHost.ClsidAttribute("{87a1c019-cf88-4193-87bd-5e4ce4b0915f}")]
    public class AxPlayback : AxHost
    {
        /// <summary>
        /// The typed interface to the hosted control. It stays null until AttachInterfaces
        /// succeeds, and it also stays null if the cast there fails.
        /// </summary>
        private PBRecordingLib.IPlayback ocx;

        /// <summary>
        /// Only the class id is passed to the base; creating the control and attaching to it happen
        /// later, inside AxHost.
        /// </summary>
        public AxPlayback() : base("87a1c019-cf88-4193-87bd-5e4ce4b0915f")
        {
        }

        /// <summary>
        /// The call goes only to the control; ocx keeps its reference afterwards, so later calls
        /// are still forwarded.
        /// </summary>
        public virtual void Close()
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("Close", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Close();
        }

        /// <summary>
        /// Gives back the frame count exactly as the control reports it, with no caching.
        /// </summary>
        public virtual int GetTotalFrames()
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("GetTotalFrames", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int totalFrames = this.ocx.GetTotalFrames();
            return totalFrames;
        }

        /// <summary>
        /// The path reaches the control unchanged, and its success flag is returned as is, so a
        /// failed load shows up as false rather than as an exception from this wrapper.
        /// </summary>
        public virtual bool LoadFile(string bstrFile)
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("LoadFile", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool flag = this.ocx.LoadFile(bstrFile);
            return flag;
        }

        /// <summary>
        /// Any exception from the cast is swallowed. The failure only shows up later, as
        /// InvalidActiveXStateException from whichever member is used first.
        /// </summary>
        protected override void AttachInterfaces()
        {
            try
            {
                this.ocx = (PBRecordingLib.IPlayback) base.GetOcx();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The dispatch id maps this property to member 3 of the control. Hidden keeps the designer
        /// from writing a value into generated code, since the value exists only on a live control.
        /// </summary>
        [DispId(3), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual int Frame
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Frame", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Frame;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Frame", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // No range check is done here, so any frame number is handed to the control as
                // given.
                this.ocx.Frame = value;
            }
        }

        [DispId(5), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PBRecordingLib.enumSTATUS Status
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Status", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Status;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Status", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Status = value;
            }
        }

        /// <summary>
        /// There is no setter, so the resolution can only be read, never set, through this wrapper.
        /// </summary>
        [DispId(6), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual int XResolution
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("XResolution", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.XResolution;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(7)]
        public virtual int YResolution
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("YResolution", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.YResolution;
            }
        }

        [DispId(8), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool Stretch
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Stretch", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Stretch;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Stretch", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Stretch = value;
            }
        }

        /// <summary>
        /// Follows the same pattern as Stretch: a null check, then forwarding to dispatch member 9.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(9)]
        public virtual bool Tracked
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Tracked", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Tracked;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Tracked", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Tracked = value;
            }
        }
    }
}
