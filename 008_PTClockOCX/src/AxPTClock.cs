// The Windows Forms wrapper of the PTClock control, in the shape that the ActiveX importer generates
// (AxPTClockOCX.AxPTClock), hosted by the ActiveX-hosting stand-in (stubs/AxHosting).
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AxHost = AxHosting.AxHost;

namespace AxPTClockOCX
{
    /// <summary>
    /// Every member forwards to ocx and throws InvalidActiveXStateException while ocx is null, so
    /// the control must have gone through AttachInterfaces first. The Clsid is the one given to the
    /// base constructor and the Guid on PTClockControl.
    /// </summary>
    [DefaultEvent("SelectAll"),
    DesignTimeVisible(true),
    AxHost.Clsid("{845e32bf-be13-41c2-9eee-7c1a789c5034}")]
    public class AxPTClock : AxHost
    {
        /// <summary>
        /// Stays null until AttachInterfaces casts the created control, and also when that cast
        /// fails.
        /// </summary>
        private PTClockOCX._PTClock ocx;
        private AxPTClockEventMulticaster eventMulticaster;
        /// <summary>
        /// Kept so DetachSink can disconnect the sink; it stays null if CreateSink failed.
        /// </summary>
        private AxHost.ConnectionPointCookie cookie;

        public AxPTClock()
            : base("845e32bf-be13-41c2-9eee-7c1a789c5034")
        {
        }

        /// <summary>
        /// The Event suffix keeps these names apart from Control's own MouseUp, MouseMove,
        /// MouseDown, KeyDown and KeyUp events; SelectAll and Change do not clash.
        /// </summary>
        public event EventHandler SelectAll;
        public event __PTClock_MouseUpEventHandler MouseUpEvent;
        public event __PTClock_MouseMoveEventHandler MouseMoveEvent;
        public event __PTClock_MouseDownEventHandler MouseDownEvent;
        public event EventHandler Change;
        public event __PTClock_KeyDownEventHandler KeyDownEvent;
        public event __PTClock_KeyUpEventHandler KeyUpEvent;

        /// <summary>
        /// Hidden from designer serialization; its getter throws until ocx is set.
        /// </summary>
        [DispId(1745027082)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool DataLines
        {
            get
            {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("DataLines", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.get_DataLines();
            }
            set
            {
                if (ocx == null) throw new AxHost.InvalidActiveXStateException("DataLines", AxHost.ActiveXInvokeKind.PropertySet);
                // value is the setter's own copy, so passing it by reference never changes the
                // caller's variable.
                ocx.set_DataLines(ref value);
            }
        }

        public virtual int DataLineCount()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("DataLineCount", AxHost.ActiveXInvokeKind.MethodInvoke);
            return ocx.DataLineCount();
        }

        public virtual void DataLineClear()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("DataLineClear", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.DataLineClear();
        }

        /// <summary>
        /// The arguments go through by reference, so any value the control writes back reaches the
        /// caller.
        /// </summary>
        public virtual void DataLineAdd(ref int lngPosition, ref string strLabel, ref bool bolOutlet)
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("DataLineAdd", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.DataLineAdd(ref lngPosition, ref strLabel, ref bolOutlet);
        }

        /// <summary>
        /// PTClockControl reads sKey as a label, matched ignoring case, or as a line number counted
        /// from 1.
        /// </summary>
        public virtual void DataLineRemove(ref object sKey)
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("DataLineRemove", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.DataLineRemove(ref sKey);
        }

        public virtual void Clear()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("Clear", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Clear();
        }

        /// <summary>The control's Refresh (Control.Refresh of the host repaints it too).</summary>
        public virtual void CtlRefresh()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("CtlRefresh", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Refresh();
        }

        /// <summary>
        /// Any failure is swallowed: the wrapper then raises no events and cookie stays null.
        /// </summary>
        protected override void CreateSink()
        {
            try
            {
                eventMulticaster = new AxPTClockEventMulticaster(this);
                // Advises the multicaster on the control's __PTClock connection point; with ocx
                // null this throws and is caught above.
                cookie = new AxHost.ConnectionPointCookie(ocx, eventMulticaster, typeof(PTClockOCX.__PTClock));
            }
            catch (Exception)
            {
            }
        }

        protected override void DetachSink()
        {
            try
            {
                // With a null cookie this throws, and the exception is swallowed like any other.
                cookie.Disconnect();
            }
            catch (Exception)
            {
            }
        }

        protected override void AttachInterfaces()
        {
            try
            {
                // A failed cast leaves ocx null, which makes every later member call throw
                // InvalidActiveXStateException.
                ocx = (PTClockOCX._PTClock)GetOcx();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Internal so that only the multicaster raises the events; it passes the wrapper as
        /// sender, and nothing is raised when no handler is attached.
        /// </summary>
        internal void RaiseOnSelectAll(object sender, EventArgs e) { if (SelectAll != null) SelectAll(sender, e); }
        internal void RaiseOnMouseUpEvent(object sender, __PTClock_MouseUpEvent e) { if (MouseUpEvent != null) MouseUpEvent(sender, e); }
        internal void RaiseOnMouseMoveEvent(object sender, __PTClock_MouseMoveEvent e) { if (MouseMoveEvent != null) MouseMoveEvent(sender, e); }
        internal void RaiseOnMouseDownEvent(object sender, __PTClock_MouseDownEvent e) { if (MouseDownEvent != null) MouseDownEvent(sender, e); }
        internal void RaiseOnChange(object sender, EventArgs e) { if (Change != null) Change(sender, e); }
        internal void RaiseOnKeyDownEvent(object sender, __PTClock_KeyDownEvent e) { if (KeyDownEvent != null) KeyDownEvent(sender, e); }
        internal void RaiseOnKeyUpEvent(object sender, __PTClock_KeyUpEvent e) { if (KeyUpEvent != null) KeyUpEvent(sender, e); }
    }

    /// <summary>
    /// The sink that AxPTClock advises on the control's __PTClock connection point: each event becomes
    /// an event object raised through the wrapper; by-reference arguments take back what the handlers
    /// left in it.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class AxPTClockEventMulticaster : PTClockOCX.__PTClock
    {
        /// <summary>
        /// The wrapper whose Raise methods each sink callback calls.
        /// </summary>
        private AxPTClock parent;

        public AxPTClockEventMulticaster(AxPTClock parent)
        {
            this.parent = parent;
        }

        public virtual void SelectAll() { parent.RaiseOnSelectAll(parent, EventArgs.Empty); }

        /// <summary>
        /// Wraps the arguments in an event object, lets all handlers run, then copies the fields
        /// back into the by-reference arguments.
        /// </summary>
        public virtual void MouseUp(ref short button, ref short shift, ref float x, ref float y)
        {
            __PTClock_MouseUpEvent e = new __PTClock_MouseUpEvent(button, shift, x, y);
            parent.RaiseOnMouseUpEvent(parent, e);
            button = e.button; shift = e.shift; x = e.x; y = e.y;
        }

        public virtual void MouseMove(ref short button, ref short shift, ref float x, ref float y)
        {
            __PTClock_MouseMoveEvent e = new __PTClock_MouseMoveEvent(button, shift, x, y);
            parent.RaiseOnMouseMoveEvent(parent, e);
            button = e.button; shift = e.shift; x = e.x; y = e.y;
        }

        public virtual void MouseDown(ref short button, ref short shift, ref float x, ref float y)
        {
            __PTClock_MouseDownEvent e = new __PTClock_MouseDownEvent(button, shift, x, y);
            parent.RaiseOnMouseDownEvent(parent, e);
            button = e.button; shift = e.shift; x = e.x; y = e.y;
        }

        public virtual void Change() { parent.RaiseOnChange(parent, EventArgs.Empty); }

        public virtual void KeyDown(ref short keyCode, ref short shift)
        {
            __PTClock_KeyDownEvent e = new __PTClock_KeyDownEvent(keyCode, shift);
            parent.RaiseOnKeyDownEvent(parent, e);
            keyCode = e.keyCode; shift = e.shift;
        }

        public virtual void KeyUp(ref short keyCode, ref short shift)
        {
            __PTClock_KeyUpEvent e = new __PTClock_KeyUpEvent(keyCode, shift);
            parent.RaiseOnKeyUpEvent(parent, e);
            keyCode = e.keyCode; shift = e.shift;
        }
    }

    /// <summary>
    /// Public, mutable fields let a handler change values that the multicaster then passes back to
    /// the control.
    /// </summary>
    public class __PTClock_MouseUpEvent
    {
        public short button, shift;
        public float x, y;
        public __PTClock_MouseUpEvent(short button, short shift, float x, float y) { this.button = button; this.shift = shift; this.x = x; this.y = y; }
    }

    public class __PTClock_MouseMoveEvent
    {
        public short button, shift;
        public float x, y;
        public __PTClock_MouseMoveEvent(short button, short shift, float x, float y) { this.button = button; this.shift = shift; this.x = x; this.y = y; }
    }

    public class __PTClock_MouseDownEvent
    {
        public short button, shift;
        public float x, y;
        public __PTClock_MouseDownEvent(short button, short shift, float x, float y) { this.button = button; this.shift = shift; this.x = x; this.y = y; }
    }

    public class __PTClock_KeyDownEvent
    {
        public short keyCode, shift;
        public __PTClock_KeyDownEvent(short keyCode, short shift) { this.keyCode = keyCode; this.shift = shift; }
    }

    public class __PTClock_KeyUpEvent
    {
        public short keyCode, shift;
        public __PTClock_KeyUpEvent(short keyCode, short shift) { this.keyCode = keyCode; this.shift = shift; }
    }

    /// <summary>
    /// Handler types for the wrapper's events that carry by-reference arguments.
    /// </summary>
    public delegate void __PTClock_MouseUpEventHandler(object sender, __PTClock_MouseUpEvent e);
    public delegate void __PTClock_MouseMoveEventHandler(object sender, __PTClock_MouseMoveEvent e);
    public delegate void __PTClock_MouseDownEventHandler(object sender, __PTClock_MouseDownEvent e);
    public delegate void __PTClock_KeyDownEventHandler(object sender, __PTClock_KeyDownEvent e);
    public delegate void __PTClock_KeyUpEventHandler(object sender, __PTClock_KeyUpEvent e);
}
