/*
 * Wraps an ActiveX control as a Windows Forms control, identified by the CLSID in its attribute
 * and constructor, and forwards typed properties, methods and events to the COM interface
 * IVSViewPort. AttachInterfaces stores that interface in ocx. Nearly every public property and
 * method checks ocx first and throws InvalidActiveXStateException when it is null, so those
 * members work only after AttachInterfaces has succeeded. Enabled and BackColor behave
 * differently: they also keep the base class value and fall back to it when the control is absent
 * or its properties are not valid. Events flow the other way: CreateSink connects an
 * AxVSViewPortEventMulticaster to the control's _IVSViewPortEvents connection point, DetachSink
 * disconnects it, and the internal RaiseOn methods invoke the handler lists that the public events
 * maintain with lock-free add and remove loops.
 */
namespace AxVSViewPort8Lib
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;
    using System.Threading;
    using System.Windows.Forms;
    using VSViewPort8Lib;
    using AxHost = AxHosting.AxHost;

    /// <summary>
    /// Представляет элемент управления Windows Form, который включает элемент управления ActiveX.
    /// </summary>
    [AxHost.ClsidAttribute("{e4c4be54-269f-4bd2-8a17-7990c520f89b}"), DefaultProperty("AutoScroll"), DefaultEvent("Scroll"), DesignTimeVisible(true)]
    public class AxVSViewPort : AxHost
    {
        /// <summary>
        /// Interface to the hosted control, assigned only in AttachInterfaces. It is null before
        /// that call or if the cast there failed, and every forwarding member tests it before use.
        /// </summary>
        private IVSViewPort ocx;
        /// <summary>
        /// Sink object handed to the connection point in CreateSink. It is constructed with a
        /// reference back to this wrapper.
        /// </summary>
        private AxVSViewPortEventMulticaster eventMulticaster;
        /// <summary>
        /// Connection kept from CreateSink until DetachSink calls Disconnect on it. It stays null
        /// if CreateSink threw before assigning it.
        /// </summary>
        private ConnectionPointCookie cookie;

        /// <summary>
        /// Backing delegates for the six public events. Each holds the current invocation list,
        /// which the add and remove accessors replace as a whole and the matching RaiseOn method
        /// reads.
        /// </summary>
        private EventHandler _IVSViewPortEvents_ClickEventHandler;
        private EventHandler _IVSViewPortEvents_DblClickEventHandler;
        private _IVSViewPortEvents_MouseDownEventHandler _IVSViewPortEvents_MouseDownEventHandler;
        private _IVSViewPortEvents_MouseMoveEventHandler _IVSViewPortEvents_MouseMoveEventHandler;
        private _IVSViewPortEvents_MouseUpEventHandler _IVSViewPortEvents_MouseUpEventHandler;
        private EventHandler _IVSViewPortEvents_ScrollEventHandler;

        /// <summary>
        /// Passes the same CLSID as ClsidAttribute to the base class and registers About as the
        /// about-box callback. ocx is still null at this point, so calling any forwarding property
        /// from the constructor would throw.
        /// </summary>
        public AxVSViewPort() : base("e4c4be54-269f-4bd2-8a17-7990c520f89b")
        {
            SetAboutBoxDelegate(new AboutBoxDelegate(About));
        }

        /// <summary>
        /// Read-only window handle reported by the control itself. It is hidden from the property
        /// grid and not serialized, and while ocx is null it throws InvalidActiveXStateException
        /// rather than returning zero.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), ComAliasName("System.Int32"), DispId(-515), Browsable(false)]
        public virtual int hWnd
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("hWnd", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.hWnd;
            }
        }

        /// <summary>
        /// Unlike most properties here, Enabled never throws when ocx is null. It mirrors the state
        /// into both the base class and the ActiveX control.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(-514), Browsable(true)]
        public override bool Enabled
        {
            get
            {
                // Reads the control's value only when ocx exists and PropsValid() returns true.
                // Otherwise it returns the base value, so a value set while ocx was null is still
                // reported.
                if (this.ocx != null && this.PropsValid())
                {
                    return this.ocx.Enabled;
                }
                return base.Enabled;
            }
            set
            {
                // The base value is set first and unconditionally, so the setting is kept even
                // when ocx is null. This setter forwards it to the control only if ocx already
                // exists at the moment of the call.
                base.Enabled = value;
                if (this.ocx != null)
                {
                    this.ocx.Enabled = value;
                }
            }
        }

        /// <summary>
        /// Forwarding pattern shared by the remaining properties: when ocx is null, both accessors
        /// throw InvalidActiveXStateException naming the property and whether it was a get or a
        /// set. Otherwise the value passes straight through, with no validation in the wrapper.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(-504)]
        public virtual BorderStyleSettings BorderStyle
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderStyle", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BorderStyle;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("BorderStyle", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BorderStyle = value;
            }
        }

        /// <summary>
        /// Same forwarding pattern as BorderStyle. The enum value is handed to the control
        /// unchanged in both directions.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(-520)]
        public virtual AppearanceSettings Appearance
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Appearance", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Appearance;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Appearance", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Appearance = value;
            }
        }
        
        /// <summary>
        /// Works like Enabled: the color is stored in the base class and, when ocx exists, also
        /// sent to the control after conversion.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(true), DispId(-501), ComAliasName("System.UInt32")]
        public override Color BackColor
        {
            get
            {
                if (this.ocx != null && this.PropsValid())
                {
                    // The control holds an OLE color, declared as UInt32 by ComAliasName, which
                    // the base class helper converts back to a Color.
                    return AxHost.GetColorFromOleColor(this.ocx.BackColor);
                }
                return base.BackColor;
            }
            set
            {
                base.BackColor = value;
                if (this.ocx != null)
                {
                    // Converted with GetOleColorFromColor after the base value is set, so when ocx
                    // exists both sides hold the same color.
                    this.ocx.BackColor = AxHost.GetOleColorFromColor(value);
                }
            }
        }
        
        /// <summary>
        /// Cursor setting forwarded as the control's own enum. It throws on get or set while ocx is
        /// null.
        /// </summary>
        [DispId(-521), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual MousePointerSettings MousePointer
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MousePointer", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MousePointer;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MousePointer", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MousePointer = value;
            }
        }
        
        /// <summary>
        /// Bridges System.Drawing images and the control's stdole.IPictureDisp in both directions,
        /// using the base class conversion helpers.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(-522), ComAliasName("stdole.IPictureDisp")]
        public virtual Image MouseIcon
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MouseIcon", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // The helper's result is cast to Image. A null result stays null, but any
                // non-Image object would make the cast throw InvalidCastException.
                return (Image)AxHost.GetPictureFromIPicture(this.ocx.MouseIcon);
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MouseIcon", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // The Image is converted to an IPicture and then cast to IPictureDisp before it is
                // assigned to the control.
                this.ocx.MouseIcon = (stdole.IPictureDisp)AxHost.GetIPictureFromPicture(value);
            }
        }
        
        /// <summary>
        /// Same image conversion as MouseIcon, applied to the control's Picture property.
        /// </summary>
        [DispId(-523), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), ComAliasName("stdole.IPictureDisp")]
        public virtual Image Picture
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Picture", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return (Image)AxHost.GetPictureFromIPicture(this.ocx.Picture);
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Picture", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Picture = (stdole.IPictureDisp)AxHost.GetIPictureFromPicture(value);
            }
        }

        /// <summary>
        /// AutoScroll is also named as DefaultProperty on the class, yet, like the other
        /// forwarders, it throws while ocx is null.
        /// </summary>
        [DispId(0), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool AutoScroll
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AutoScroll", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AutoScroll;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AutoScroll", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AutoScroll = value;
            }
        }
        
        /// <summary>
        /// Virtual extent and position are doubles forwarded as they are. The wrapper applies no
        /// range check and no consistency check between width and left, or between height and top.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(1)]
        public virtual double VirtualWidth
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("VirtualWidth", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.VirtualWidth;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("VirtualWidth", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.VirtualWidth = value;
            }
        }
        
        /// <summary>
        /// VirtualLeft is hidden from the property browser, while VirtualWidth is not. Both are
        /// excluded from designer serialization.
        /// </summary>
        [Browsable(false), DispId(2), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual double VirtualLeft
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("VirtualLeft", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.VirtualLeft;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("VirtualLeft", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.VirtualLeft = value;
            }
        }
        
        [DispId(3), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual double VirtualHeight
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("VirtualHeight", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.VirtualHeight;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("VirtualHeight", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.VirtualHeight = value;
            }
        }
        
        /// <summary>
        /// Hidden from the browser, like VirtualLeft, and forwarded without checks.
        /// </summary>
        [Browsable(false), DispId(4), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual double VirtualTop
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("VirtualTop", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.VirtualTop;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("VirtualTop", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.VirtualTop = value;
            }
        }
        
        /// <summary>
        /// Large and small scroll step sizes, horizontal and vertical. They are forwarded with no
        /// check for zero or negative values.
        /// </summary>
        [DispId(5), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual double LargeChangeHorz
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("LargeChangeHorz", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.LargeChangeHorz;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("LargeChangeHorz", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.LargeChangeHorz = value;
            }
        }
        
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(6)]
        public virtual double LargeChangeVert
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("LargeChangeVert", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.LargeChangeVert;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("LargeChangeVert", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.LargeChangeVert = value;
            }
        }
        
        [DispId(7), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual double SmallChangeHorz
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("SmallChangeHorz", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SmallChangeHorz;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("SmallChangeHorz", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.SmallChangeHorz = value;
            }
        }
        
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(8)]
        public virtual double SmallChangeVert
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("SmallChangeVert", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SmallChangeVert;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("SmallChangeVert", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.SmallChangeVert = value;
            }
        }

        /// <summary>
        /// Boolean switch passed through unchanged. The wrapper adds no behaviour beyond the null
        /// check.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(9)]
        public virtual bool Track
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Track", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Track;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Track", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Track = value;
            }
        }
        
        /// <summary>
        /// Version is a settable short on the control. The wrapper neither checks nor interprets
        /// it.
        /// </summary>
        [DispId(10), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual short Version
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Version", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Version;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("Version", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Version = value;
            }
        }

        /// <summary>
        /// Boolean switch forwarded like Track.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(11)]
        public virtual bool MouseScroll
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MouseScroll", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MouseScroll;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("MouseScroll", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MouseScroll = value;
            }
        }
        
        /// <summary>
        /// Boolean switch forwarded like Track.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(12)]
        public virtual bool ProportionalBars
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ProportionalBars", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ProportionalBars;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("ProportionalBars", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ProportionalBars = value;
            }
        }
                
        /// <summary>
        /// Boolean switch forwarded like Track. The two focus margin properties below are plain
        /// doubles that this wrapper does not tie to it.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(14)]
        public virtual bool FocusTrack
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("FocusTrack", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.FocusTrack;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("FocusTrack", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.FocusTrack = value;
            }
        }
        
        /// <summary>
        /// Focus margins are doubles forwarded unchanged, like the virtual extent values.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(15)]
        public virtual double FocusMarginLeft
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("FocusMarginLeft", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.FocusMarginLeft;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("FocusMarginLeft", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.FocusMarginLeft = value;
            }
        }
        
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(16)]
        public virtual double FocusMarginTop
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("FocusMarginTop", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.FocusMarginTop;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("FocusMarginTop", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.FocusMarginTop = value;
            }
        }

        /// <summary>
        /// The public name carries a Ctl prefix, but the call goes to the control's AccessibleName
        /// member.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(212)]
        public virtual string CtlAccessibleName
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleName", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AccessibleName;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleName", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AccessibleName = value;
            }
        }
        
        /// <summary>
        /// Ctl-prefixed wrapper for the control's AccessibleDescription, using the same prefix
        /// scheme as CtlAccessibleName.
        /// </summary>
        [DispId(213), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual string CtlAccessibleDescription
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleDescription", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AccessibleDescription;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleDescription", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AccessibleDescription = value;
            }
        }
        
        /// <summary>
        /// AccessibleValue keeps the control's own member name, unlike its Ctl-prefixed neighbours.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DispId(214)]
        public virtual string AccessibleValue
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AccessibleValue", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AccessibleValue;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("AccessibleValue", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AccessibleValue = value;
            }
        }
        
        /// <summary>
        /// Typed as object because the control's AccessibleRole value is passed through in both
        /// directions without conversion.
        /// </summary>
        [DispId(215), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual object CtlAccessibleRole
        {
            get
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleRole", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AccessibleRole;
            }
            set
            {
                if (this.ocx == null)
                {
                    throw new AxHost.InvalidActiveXStateException("CtlAccessibleRole", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AccessibleRole = value;
            }
        }
        
        /// <summary>
        /// Each event uses a compare-and-swap loop instead of a lock. The backing field is only
        /// ever replaced with a new delegate and never changed in place.
        /// </summary>
        public event EventHandler ClickEvent
        {
            add
            {
                EventHandler handler;
                // Takes a snapshot of the current list. Delegate.Combine builds a new list and
                // leaves the snapshot untouched.
                EventHandler handler2 = this._IVSViewPortEvents_ClickEventHandler;
                do
                {
                    handler = handler2;
                    EventHandler handler3 = (EventHandler) Delegate.Combine(handler, value);
                    // CompareExchange installs the new list only if the field still equals the
                    // snapshot, and it returns the value it found. Example: threads A and B both
                    // read null. A installs [a] and gets null back, so A exits. B's exchange then
                    // finds [a], not null, so it fails, and B loops, combines onto [a] and
                    // installs [a, b].
                    handler2 = Interlocked.CompareExchange<EventHandler>(ref this._IVSViewPortEvents_ClickEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
            remove
            {
                EventHandler handler;
                EventHandler handler2 = this._IVSViewPortEvents_ClickEventHandler;
                do
                {
                    handler = handler2;
                    // Delegate.Remove drops the last occurrence of value. If value was never
                    // added, the same list comes back and the exchange simply stores the same
                    // reference.
                    EventHandler handler3 = (EventHandler) Delegate.Remove(handler, value);
                    handler2 = Interlocked.CompareExchange<EventHandler>(ref this._IVSViewPortEvents_ClickEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
        }
        
        /// <summary>
        /// Same add and remove loop as ClickEvent, applied to the double-click handler list.
        /// </summary>
        public event EventHandler DblClick
        {
            add
            {
                EventHandler handler;
                EventHandler handler2 = this._IVSViewPortEvents_DblClickEventHandler;
                do
                {
                    handler = handler2;
                    EventHandler handler3 = (EventHandler) Delegate.Combine(handler, value);
                    handler2 = Interlocked.CompareExchange<EventHandler>(ref this._IVSViewPortEvents_DblClickEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
            remove
            {
                EventHandler handler;
                EventHandler handler2 = this._IVSViewPortEvents_DblClickEventHandler;
                do
                {
                    handler = handler2;
                    EventHandler handler3 = (EventHandler) Delegate.Remove(handler, value);
                    handler2 = Interlocked.CompareExchange<EventHandler>(ref this._IVSViewPortEvents_DblClickEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
        }
        
        /// <summary>
        /// The mouse events use typed delegates, so handlers receive the control's own
        /// event-argument objects rather than EventArgs.
        /// </summary>
        public event _IVSViewPortEvents_MouseDownEventHandler MouseDownEvent
        {
            add
            {
                _IVSViewPortEvents_MouseDownEventHandler handler;
                _IVSViewPortEvents_MouseDownEventHandler handler2 = this._IVSViewPortEvents_MouseDownEventHandler;
                do
                {
                    handler = handler2;
                    _IVSViewPortEvents_MouseDownEventHandler handler3 = (_IVSViewPortEvents_MouseDownEventHandler) Delegate.Combine(handler, value);
                    handler2 = Interlocked.CompareExchange<_IVSViewPortEvents_MouseDownEventHandler>(ref this._IVSViewPortEvents_MouseDownEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
            remove
            {
                _IVSViewPortEvents_MouseDownEventHandler handler;
                _IVSViewPortEvents_MouseDownEventHandler handler2 = this._IVSViewPortEvents_MouseDownEventHandler;
                do
                {
                    handler = handler2;
                    _IVSViewPortEvents_MouseDownEventHandler handler3 = (_IVSViewPortEvents_MouseDownEventHandler) Delegate.Remove(handler, value);
                    handler2 = Interlocked.CompareExchange<_IVSViewPortEvents_MouseDownEventHandler>(ref this._IVSViewPortEvents_MouseDownEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
        }
        
        /// <summary>
        /// Same loop again, applied to the MouseMove handler list.
        /// </summary>
        public event _IVSViewPortEvents_MouseMoveEventHandler MouseMoveEvent
        {
            add
            {
                _IVSViewPortEvents_MouseMoveEventHandler handler;
                _IVSViewPortEvents_MouseMoveEventHandler handler2 = this._IVSViewPortEvents_MouseMoveEventHandler;
                do
                {
                    handler = handler2;
                    _IVSViewPortEvents_MouseMoveEventHandler handler3 = (_IVSViewPortEvents_MouseMoveEventHandler) Delegate.Combine(handler, value);
                    handler2 = Interlocked.CompareExchange<_IVSViewPortEvents_MouseMoveEventHandler>(ref this._IVSViewPortEvents_MouseMoveEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
            remove
            {
                _IVSViewPortEvents_MouseMoveEventHandler handler;
                _IVSViewPortEvents_MouseMoveEventHandler handler2 = this._IVSViewPortEvents_MouseMoveEventHandler;
                do
                {
                    handler = handler2;
                    _IVSViewPortEvents_MouseMoveEventHandler handler3 = (_IVSViewPortEvents_MouseMoveEventHandler) Delegate.Remove(handler, value);
                    handler2 = Interlocked.CompareExchange<_IVSViewPortEvents_MouseMoveEventHandler>(ref this._IVSViewPortEvents_MouseMoveEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
        }

        /// <summary>
        /// Same loop again, applied to the MouseUp handler list.
        /// </summary>
        public event _IVSViewPortEvents_MouseUpEventHandler MouseUpEvent
        {
            add
            {
                _IVSViewPortEvents_MouseUpEventHandler handler;
                _IVSViewPortEvents_MouseUpEventHandler handler2 = this._IVSViewPortEvents_MouseUpEventHandler;
                do
                {
                    handler = handler2;
                    _IVSViewPortEvents_MouseUpEventHandler handler3 = (_IVSViewPortEvents_MouseUpEventHandler) Delegate.Combine(handler, value);
                    handler2 = Interlocked.CompareExchange<_IVSViewPortEvents_MouseUpEventHandler>(ref this._IVSViewPortEvents_MouseUpEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
            remove
            {
                _IVSViewPortEvents_MouseUpEventHandler handler;
                _IVSViewPortEvents_MouseUpEventHandler handler2 = this._IVSViewPortEvents_MouseUpEventHandler;
                do
                {
                    handler = handler2;
                    _IVSViewPortEvents_MouseUpEventHandler handler3 = (_IVSViewPortEvents_MouseUpEventHandler) Delegate.Remove(handler, value);
                    handler2 = Interlocked.CompareExchange<_IVSViewPortEvents_MouseUpEventHandler>(ref this._IVSViewPortEvents_MouseUpEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
        }
        
        /// <summary>
        /// Scroll is the class's DefaultEvent. Its handlers are kept with the same compare-and-swap
        /// loop.
        /// </summary>
        public event EventHandler Scroll
        {
            add
            {
                EventHandler handler;
                EventHandler handler2 = this._IVSViewPortEvents_ScrollEventHandler;
                do
                {
                    handler = handler2;
                    EventHandler handler3 = (EventHandler) Delegate.Combine(handler, value);
                    handler2 = Interlocked.CompareExchange<EventHandler>(ref this._IVSViewPortEvents_ScrollEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
            remove
            {
                EventHandler handler;
                EventHandler handler2 = this._IVSViewPortEvents_ScrollEventHandler;
                do
                {
                    handler = handler2;
                    EventHandler handler3 = (EventHandler) Delegate.Remove(handler, value);
                    handler2 = Interlocked.CompareExchange<EventHandler>(ref this._IVSViewPortEvents_ScrollEventHandler, handler3, handler);
                }
                while (!ReferenceEquals(handler2, handler));
            }
        }

        /// <summary>
        /// Calls the control's About method. The constructor registers this method as the about-box
        /// delegate.
        /// </summary>
        public virtual void About()
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("About", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.About();
        }

        /// <summary>
        /// Only asks the control to refresh. This body does not call the base class, and it throws
        /// while ocx is null.
        /// </summary>
        public virtual void Refresh()
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("Refresh", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Refresh();
        }

        /// <summary>
        /// Overload with no arguments. It fills an array with two Missing.Value entries and invokes
        /// the interface method by reflection, so the COM call sees both optional arguments as
        /// omitted rather than as null.
        /// </summary>
        public virtual void SetVirtualExtent()
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("SetVirtualExtent", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            object[] objArray = new object[] { System.Reflection.Missing.Value, System.Reflection.Missing.Value };
            Type type = typeof(IVSViewPort);
            // Looks the method up by name on the interface type. This relies on IVSViewPort
            // declaring a single method of that name.
            System.Reflection.MethodInfo method = type.GetMethod("SetVirtualExtent");
            // Invoked on ocx with the two-element array. The array length must match the method's
            // parameter count, or Invoke throws.
            method.Invoke(this.ocx, objArray);
        }

        /// <summary>
        /// Both values pass through unchanged as objects, so the caller picks the argument types,
        /// and null is forwarded as it is.
        /// </summary>
        public virtual void SetVirtualExtent(object virtualWidth, object virtualHeight)
        {
            if (this.ocx == null)
            {
                throw new AxHost.InvalidActiveXStateException("SetVirtualExtent", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetVirtualExtent(virtualWidth, virtualHeight);
        }

        /// <summary>
        /// Connects the control's events: the multicaster receives _IVSViewPortEvents calls and is
        /// registered through a ConnectionPointCookie on ocx. Any exception is swallowed, which
        /// leaves cookie unassigned and gives the caller no sign of the failure.
        /// </summary>
        protected override void CreateSink()
        {
            try
            {
                this.eventMulticaster = new AxVSViewPortEventMulticaster(this);
                // Uses this.ocx, so it depends on AttachInterfaces having stored the interface
                // beforehand.
                this.cookie = new AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(_IVSViewPortEvents));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Ends the connection made in CreateSink. If cookie is null because CreateSink failed, the
        /// resulting NullReferenceException is caught and ignored, as is any failure inside
        /// Disconnect.
        /// </summary>
        protected override void DetachSink()
        {
            try
            {
                this.cookie.Disconnect();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Stores the hosted control's interface. If GetOcx throws, or the object does not
        /// implement IVSViewPort, the exception is swallowed and ocx keeps its previous value, so
        /// the wrappers throw InvalidActiveXStateException while it is null.
        /// </summary>
        protected override void AttachInterfaces()
        {
            try
            {
                this.ocx = (IVSViewPort) this.GetOcx();
            }
            catch (Exception)
            {
            }
        }
        
        /// <summary>
        /// Internal entry points that fire the public events. Each one runs only when at least one
        /// handler is subscribed and forwards sender and arguments unchanged.
        /// </summary>
        internal void RaiseOnClickEvent(object sender, EventArgs e)
        {
            if (this._IVSViewPortEvents_ClickEventHandler != null)
            {
                this._IVSViewPortEvents_ClickEventHandler(sender, e);
            }
        }

        internal void RaiseOnDblClick(object sender, EventArgs e)
        {
            if (this._IVSViewPortEvents_DblClickEventHandler != null)
            {
                this._IVSViewPortEvents_DblClickEventHandler(sender, e);
            }
        }

        /// <summary>
        /// Passes the control's MouseDown argument object through to the typed handlers as it is.
        /// </summary>
        internal void RaiseOnMouseDownEvent(object sender, _IVSViewPortEvents_MouseDownEvent e)
        {
            if (this._IVSViewPortEvents_MouseDownEventHandler != null)
            {
                this._IVSViewPortEvents_MouseDownEventHandler(sender, e);
            }
        }

        /// <summary>
        /// Passes the control's MouseMove argument object through as it is. With no subscribers the
        /// field is null and nothing happens.
        /// </summary>
        internal void RaiseOnMouseMoveEvent(object sender, _IVSViewPortEvents_MouseMoveEvent e)
        {
            if (this._IVSViewPortEvents_MouseMoveEventHandler != null)
            {
                this._IVSViewPortEvents_MouseMoveEventHandler(sender, e);
            }
        }

        /// <summary>
        /// Passes the control's MouseUp argument object through to the typed handlers as it is.
        /// </summary>
        internal void RaiseOnMouseUpEvent(object sender, _IVSViewPortEvents_MouseUpEvent e)
        {
            if (this._IVSViewPortEvents_MouseUpEventHandler != null)
            {
                this._IVSViewPortEvents_MouseUpEventHandler(sender, e);
            }
        }

        /// <summary>
        /// Fires Scroll, the class's DefaultEvent, with the sender and arguments it was given.
        /// </summary>
        internal void RaiseOnScroll(object sender, EventArgs e)
        {
            if (this._IVSViewPortEvents_ScrollEventHandler != null)
            {
                this._IVSViewPortEvents_ScrollEventHandler(sender, e);
            }
        }
    }
}
