// Stands in for System.Windows.Forms.AxHost, the host of an ActiveX control on a Windows Form, which
// Mono lacks (no COM). Like COM, it creates the control registered under the wrapper's CLSID: here
// the managed Control class (not a [ComImport] one) whose [Guid] is that CLSID, found in the wrapper's
// assembly, the assemblies it references, or any loaded one. The control fills the host; the
// generated wrapper reaches it through GetOcx/AttachInterfaces and its events through CreateSink's
// ConnectionPointCookie, as with a real ActiveX control. A wrapper file binds to this class with
// `using AxHost = AxHosting.AxHost;`.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Windows.Forms;

namespace AxHosting
{
    public class AxHost : Control, ISupportInitialize
    {
        [AttributeUsage(AttributeTargets.Class, Inherited = false)]
        public sealed class ClsidAttribute : Attribute
        {
            private readonly string val;
            public ClsidAttribute(string clsid) { val = clsid; }
            public string Value { get { return val; } }
        }

        public enum ActiveXInvokeKind { MethodInvoke, PropertyGet, PropertySet }

        public class InvalidActiveXStateException : Exception
        {
            private readonly string name;
            private readonly ActiveXInvokeKind kind;
            public InvalidActiveXStateException() { }
            public InvalidActiveXStateException(string name, ActiveXInvokeKind kind) { this.name = name; this.kind = kind; }
            public override string Message
            {
                get
                {
                    if (name == null) return "The ActiveX control is not in a valid state.";
                    switch (kind)
                    {
                        case ActiveXInvokeKind.MethodInvoke: return "Unable to invoke method '" + name + "' because the ActiveX control is not created.";
                        case ActiveXInvokeKind.PropertyGet: return "Unable to get property '" + name + "' because the ActiveX control is not created.";
                        default: return "Unable to set property '" + name + "' because the ActiveX control is not created.";
                    }
                }
            }
        }

        public delegate void AboutBoxDelegate();

        /// <summary>Connects a sink to the source's connection point for one event interface.</summary>
        public class ConnectionPointCookie
        {
            private IConnectionPoint connectionPoint;
            private int cookie;

            public ConnectionPointCookie(object source, object sink, Type eventInterface)
            {
                IConnectionPointContainer container = source as IConnectionPointContainer;
                if (container == null) throw new InvalidCastException("The source object does not expose connection points.");
                Guid iid = eventInterface.GUID;
                container.FindConnectionPoint(ref iid, out connectionPoint);
                connectionPoint.Advise(sink, out cookie);
            }

            public void Disconnect()
            {
                if (connectionPoint == null) return;
                connectionPoint.Unadvise(cookie);
                connectionPoint = null;
            }
        }

        private static readonly Dictionary<Guid, Type> registered = new Dictionary<Guid, Type>();

        private readonly Guid clsid;
        private object instance;
        private bool initializing;
        private AboutBoxDelegate aboutBox;
        private System.Windows.Forms.AxHost.State ocxState;

        protected AxHost(string clsid) : this(clsid, 0) { }

        /// <summary>
        /// The flags argument is ignored in this stub, whereas the real AxHost keeps it to control
        /// how the ActiveX control is hosted.
        /// </summary>
        protected AxHost(string clsid, int flags)
        {
            this.clsid = new Guid(clsid);
        }

        /// <summary>The managed control class registered under a CLSID, or null.</summary>
        public static Type FindRegistered(Guid clsid, Assembly near)
        {
            lock (registered)
            {
                Type found;
                if (registered.TryGetValue(clsid, out found)) return found;
                var seen = new HashSet<string>();
                var assemblies = new List<Assembly>();
                if (near != null)
                {
                    assemblies.Add(near);
                    foreach (AssemblyName name in near.GetReferencedAssemblies())
                    {
                        try { assemblies.Add(Assembly.Load(name)); } catch (Exception) { }
                    }
                }
                assemblies.AddRange(AppDomain.CurrentDomain.GetAssemblies());
                foreach (Assembly asm in assemblies)
                {
                    if (!seen.Add(asm.FullName) || asm.GlobalAssemblyCache || asm.IsDynamic) continue;
                    Type[] types;
                    try { types = asm.GetTypes(); }
                    catch (ReflectionTypeLoadException e) { types = e.Types; }
                    foreach (Type t in types)
                    {
                        if (t == null || !t.IsClass || t.IsAbstract || t.IsImport || !typeof(Control).IsAssignableFrom(t)) continue;
                        if (!t.IsDefined(typeof(GuidAttribute), false) || t.GUID != clsid) continue;
                        registered[clsid] = t;
                        return t;
                    }
                }
                return null;
            }
        }

        /// <summary>Creates the control as COM would on CoCreateInstance, then lets the wrapper attach.</summary>
        private void CreateInstance()
        {
            if (instance != null || initializing || IsDisposed) return;
            Type type = FindRegistered(clsid, GetType().Assembly);
            if (type == null) throw new COMException("Class not registered: {" + clsid + "}", unchecked((int)0x80040154));
            instance = Activator.CreateInstance(type);
            Control control = instance as Control;
            if (control != null)
            {
                control.Dock = DockStyle.Fill;
                Controls.Add(control);
            }
            AttachInterfaces();
            CreateSink();
        }

        public object GetOcx()
        {
            return instance;
        }

        protected bool PropsValid()
        {
            return instance != null;
        }

        protected virtual void AttachInterfaces() { }
        protected virtual void CreateSink() { }
        protected virtual void DetachSink() { }

        public void BeginInit()
        {
            initializing = true;
        }

        public void EndInit()
        {
            initializing = false;
            CreateInstance();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            CreateInstance();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && instance != null)
            {
                DetachSink();
                Control control = instance as Control;
                instance = null;
                if (control != null) control.Dispose();
            }
            base.Dispose(disposing);
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public System.Windows.Forms.AxHost.State OcxState
        {
            // In this stub the property only stores and returns a value; the real AxHost reads the
            // live control's persisted state on get and loads an assigned state into the control
            // on set.
            get { return ocxState; }
            set { ocxState = value; }
        }

        /// <summary>Virtual here (as in the real host) so that a wrapper can forward it to the control.</summary>
        public new virtual bool Enabled
        {
            get { return base.Enabled; }
            set { base.Enabled = value; }
        }

        protected void SetAboutBoxDelegate(AboutBoxDelegate d)
        {
            aboutBox = d;
        }

        public void ShowAboutBox()
        {
            if (aboutBox != null) aboutBox();
        }

        protected static Font GetFontFromIFont(object font) { return OleFont.ToFont(font); }
        protected static object GetIFontFromFont(Font font) { return OleFont.FromFont(font); }
        protected static Color GetColorFromOleColor(uint color) { return ColorTranslator.FromOle(unchecked((int)color)); }
        protected static uint GetOleColorFromColor(Color color) { return unchecked((uint)ColorTranslator.ToOle(color)); }
        protected static Image GetPictureFromIPicture(object picture) { return OlePicture.ToImage(picture); }
        protected static object GetIPictureFromPicture(Image image) { return OlePicture.FromImage(image); }
    }
}
