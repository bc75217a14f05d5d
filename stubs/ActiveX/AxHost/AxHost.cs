// Stand-in for System.Windows.Forms.AxHost, the host of an ActiveX control, whose Mono version
// cannot create a control. There is no COM here: the control is a managed class whose [Guid] is the
// CLSID the wrapper passes (found in the loaded assemblies or beside them, as COM finds it in the
// registry). Only what the wrappers AxRViewer and AxPlayback call is here. AxHost itself is declared
// in the wrappers' own namespaces (bottom of this file), so their files compile against it unchanged.
namespace ActiveXStandIn
{
    using System;
    using System.Drawing;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using System.Windows.Forms;

    public abstract class AxHostBase : Control
    {
        private readonly Guid clsid;
        private object instance;

        protected AxHostBase(string clsid)
        {
            this.clsid = new Guid(clsid);
        }

        /// <summary>The control object, or null before the handle (and with it the control) exists.</summary>
        public object GetOcx()
        {
            return instance;
        }

        protected virtual void AttachInterfaces() { }
        protected virtual void CreateSink() { }
        protected virtual void DetachSink() { }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (instance == null)
            {
                instance = CreateInstanceCore(clsid);
                AttachInterfaces();
                CreateSink();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && instance != null)
            {
                DetachSink();
                (instance as IDisposable)?.Dispose();
                instance = null;
            }
            base.Dispose(disposing);
        }

        protected virtual object CreateInstanceCore(Guid clsid)
        {
            Type type = FindClass(AppDomain.CurrentDomain.GetAssemblies(), clsid);
            if (type == null)
            {
                var dirs = new[] { AppDomain.CurrentDomain.BaseDirectory, Path.GetDirectoryName(GetType().Assembly.Location) };
                var files = dirs.Distinct().Where(Directory.Exists).SelectMany(d => Directory.GetFiles(d, "*.dll"));
                type = FindClass(files.Select(LoadOrNull).Where(a => a != null), clsid);
            }
            if (type == null)
            {
                throw new COMException("Class not registered: {" + clsid + "}", unchecked((int)0x80040154));
            }
            return Activator.CreateInstance(type);
        }

        private static Assembly LoadOrNull(string file)
        {
            try { return Assembly.LoadFrom(file); } catch (Exception) { return null; }
        }

        private static Type FindClass(System.Collections.Generic.IEnumerable<Assembly> assemblies, Guid clsid)
        {
            foreach (Assembly a in assemblies)
            {
                Type[] types;
                try { types = a.GetTypes(); } catch (Exception) { continue; }
                foreach (Type t in types)
                {
                    if (t.IsClass && !t.IsAbstract && !t.IsImport && t.IsDefined(typeof(GuidAttribute), false) && t.GUID == clsid)
                        return t;
                }
            }
            return null;
        }

        /// <summary>The image an OLE picture of the stand-in controls carries.</summary>
        protected static Image GetPictureFromIPicture(object picture)
        {
            if (picture == null) return null;
            var p = picture as Picture;
            if (p == null) throw new ArgumentException("The object is not a picture of this host.", nameof(picture));
            return p.Image;
        }

        public enum ActiveXInvokeKind { MethodInvoke, PropertyGet, PropertySet }

        /// <summary>Thrown when a member is used before the control has been created.</summary>
        public class InvalidActiveXStateException : Exception
        {
            private readonly string name;
            private readonly ActiveXInvokeKind kind;

            public InvalidActiveXStateException(string name, ActiveXInvokeKind kind)
            {
                this.name = name;
                this.kind = kind;
            }

            public override string Message
            {
                get
                {
                    switch (kind)
                    {
                        case ActiveXInvokeKind.MethodInvoke: return "Unable to call method '" + name + "': the ActiveX control has not been created.";
                        case ActiveXInvokeKind.PropertyGet: return "Unable to get property '" + name + "': the ActiveX control has not been created.";
                        default: return "Unable to set property '" + name + "': the ActiveX control has not been created.";
                    }
                }
            }
        }

        [AttributeUsage(AttributeTargets.Class, Inherited = false)]
        public sealed class ClsidAttribute : Attribute
        {
            public ClsidAttribute(string clsid) { Value = clsid; }
            public string Value { get; }
        }

        /// <summary>Connects a sink to the source's connection point for the event interface.</summary>
        public class ConnectionPointCookie
        {
            private IConnectionPoint point;
            private int cookie;

            public ConnectionPointCookie(object source, object sink, Type eventInterface)
            {
                var container = source as IConnectionPointContainer;
                if (container == null) throw new InvalidCastException("The source object has no connection points.");
                Guid iid = eventInterface.GUID;
                container.FindConnectionPoint(ref iid, out point);
                point.Advise(sink, out cookie);
            }

            public void Disconnect()
            {
                if (point != null)
                {
                    point.Unadvise(cookie);
                    point = null;
                }
            }
        }
    }

    /// <summary>Stand-in OLE picture (stdole.IPictureDisp) that carries a managed image.</summary>
    public sealed class Picture : stdole.IPictureDisp
    {
        public Picture(Image image) { Image = image; }
        public Image Image { get; }
        /// <summary>No GDI handle here: the image travels as a managed object.</summary>
        public int Handle => 0;
        public int hPal { get; set; }
        /// <summary>PICTYPE_BITMAP.</summary>
        public short Type => 1;
        /// <summary>Width and height in HIMETRIC units (0.01 mm), as OLE gives them.</summary>
        public int Width => Image.Width * 2540 / 96;
        public int Height => Image.Height * 2540 / 96;
        public void Render(int hdc, int x, int y, int cx, int cy, int xSrc, int ySrc, int cxSrc, int cySrc, IntPtr prcWBounds)
        {
            throw new NotSupportedException();
        }
    }
}

namespace AxNRControlViewerLib
{
    public abstract class AxHost : ActiveXStandIn.AxHostBase
    {
        protected AxHost(string clsid) : base(clsid) { }
    }
}

namespace AxPBRecordingLib
{
    public abstract class AxHost : ActiveXStandIn.AxHostBase
    {
        protected AxHost(string clsid) : base(clsid) { }
    }
}
