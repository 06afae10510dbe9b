/*
 * Wraps an ActiveX control, identified by its CLSID, as a Windows Forms control through an AxHost
 * subclass. AttachInterfaces casts the hosted object into the ocx field. Every property and method
 * then forwards to that field and throws InvalidActiveXStateException while it is null. CreateSink
 * links an AxPTHeaderEventMulticaster, built around this control, to the control's __PTHeader
 * event interface through a connection-point cookie, and DetachSink disconnects that cookie.
 * Handlers for the public events are kept in private delegate fields, and the internal RaiseOn
 * methods invoke them.
 */
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AxHost = AxHosting.AxHost;

namespace AxPTHeaderOCX
{
    /// <summary>
    /// DefaultEvent names MouseDownEvent as the event the designer selects by default. The GUID in
    /// the Clsid attribute must match the string passed to the base constructor below.
    /// </summary>
    [DefaultEvent("MouseDownEvent"),
    DesignTimeVisible( true),
    AxHost.Clsid("{f46a6936-a2ac-4bc2-9a1a-0bd07c904fcb}")]
     public class AxPTHeader : AxHost
     {
       /// <summary>
       /// Typed reference to the hosted control. It stays null until the cast in AttachInterfaces
       /// succeeds, and every forwarding member checks it first.
       /// </summary>
       private PTHeaderOCX.PTHeader___v0 ocx;
       /// <summary>
       /// Receiver for the control's events. CreateSink creates it and passes this wrapper to it.
       /// </summary>
       private AxPTHeaderEventMulticaster eventMulticaster;
       /// <summary>
       /// Connection-point link between the control and eventMulticaster. DetachSink disconnects
       /// it; if CreateSink failed, it is still null when DetachSink runs.
       /// </summary>
       private AxHost.ConnectionPointCookie cookie;
       /// <summary>
       /// Backing delegates for the public events. Each one is null while no handler is attached,
       /// which is why the RaiseOn methods test it before invoking.
       /// </summary>
       private __PTHeader_MouseDownEventHandler __PTHeader_MouseDownEvent;
       private __PTHeader_MouseUpEventHandler __PTHeader_MouseUpEvent;
       private __PTHeader_MouseMoveEventHandler __PTHeader_MouseMoveEvent;
       private __PTHeader_KeyDownEventHandler __PTHeader_KeyDownEvent;
       private __PTHeader_KeyPressEventHandler __PTHeader_KeyPressEvent;
       private __PTHeader_KeyUpEventHandler __PTHeader_KeyUpEvent;
       private __PTHeader_HeaderChangedEventEventHandler __PTHeader_HeaderChangedEventEvent;
       private __PTHeader_FieldFocusChangedEventHandler __PTHeader_FieldFocusChangedEvent;
       /// <summary>
       /// The GUID is passed without braces here but written with braces in the Clsid attribute;
       /// both name the same class and have to change together.
       /// </summary>
       public AxPTHeader() 
        : base("f46a6936-a2ac-4bc2-9a1a-0bd07c904fcb") 
       {
       }
  
       /// <summary>
       /// Shows the pattern every forwarding property uses: a null ocx throws, with PropertyGet or
       /// PropertySet recording which access failed. Hidden serialization keeps the designer from
       /// writing the value into generated code, so it is set only at run time.
       /// </summary>
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       [DispId(1745027091)]
       public virtual int Columns
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("Columns", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.Columns;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("Columns", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.Columns = value;
          }
       }
  
       /// <summary>
       /// Browsable(false) also hides DBPath from the Properties window; the value is passed
       /// through unchanged.
       /// </summary>
       [DispId(1745027090)]
       [Browsable(false)]
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       public virtual string DBPath
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("DBPath", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.DBPath;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("DBPath", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.DBPath = value;
          }
       }
  
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       [DispId(1745027087)]
       public virtual bool ReadOnly
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("ReadOnly", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.ReadOnly;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("ReadOnly", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.ReadOnly = value;
          }
       }
  
       /// <summary>
       /// Has no setter, so the flag can only be read from the control.
       /// </summary>
       [DispId(1745027086)]
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       public virtual bool HeaderChanged
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("HeaderChanged", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.HeaderChanged;
          }
       }
  
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       [DispId(1745027085)]
       public virtual bool FontBold
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontBold", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.FontBold;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontBold", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.FontBold = value;
          }
       }
  
       /// <summary>
       /// DispId -512 is the standard COM dispatch id for a control's font. Unlike the other
       /// properties, this one never throws when ocx is null.
       /// </summary>
       [System.ComponentModel.Browsable(true)]
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       [DispId(-512)]
       [ComAliasName("stdole.StdFont")]
       public override Font Font
       {
          get {
            // Reads the control's font only when ocx is attached and PropsValid() returns true;
            // otherwise it returns base.Font.
            if (ocx != null && PropsValid())
              return AxHost.GetFontFromIFont(this.ocx.Font);
            else
              return base.Font;
          }
          set {
            // Sets base.Font first, so the value is kept even before the control is attached and
            // the getter's fallback returns it. The control receives it only when ocx is present.
            base.Font = value;
            if (ocx != null)
              this.ocx.Font = (stdole.StdFont )AxHost.GetIFontFromFont(value);
         }
       }
  
       /// <summary>
       /// A float here, while the scroll-change properties below are doubles; each type is passed
       /// to the control as is.
       /// </summary>
       [DispId(1745027084)]
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       public virtual float FontSize
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontSize", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.FontSize;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("FontSize", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.FontSize = value;
          }
       }
  
       /// <summary>
       /// Browsable(false): like DBPath, RunNumber is hidden from the Properties window but
       /// readable and writable in code.
       /// </summary>
       [Browsable(false)]
       [DispId(1745027083)]
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       public virtual string RunNumber
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("RunNumber", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.RunNumber;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("RunNumber", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.RunNumber = value;
          }
       }
  
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       [DispId(1745027082)]
       public virtual string GISMap
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("GISMap", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.GISMap;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("GISMap", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.GISMap = value;
          }
       }
  
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       [DispId(1745027080)]
       public virtual string MPEGPath
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("MPEGPath", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.MPEGPath;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("MPEGPath", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.MPEGPath = value;
          }
       }
  
       [DispId(1745027079)]
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       public virtual string EndFrame
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("EndFrame", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.EndFrame;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("EndFrame", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.EndFrame = value;
          }
       }
  
       /// <summary>
       /// Uses an enum type from VSViewPort8Lib, so callers need that interop assembly referenced.
       /// </summary>
       [DispId(1745027078)]
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       public virtual VSViewPort8Lib.BorderStyleSettings BorderStyle
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("BorderStyle", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.BorderStyle;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("BorderStyle", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.BorderStyle = value;
          }
       }
  
       /// <summary>
       /// Same VSViewPort8Lib dependency as BorderStyle.
       /// </summary>
       [DispId(1745027077)]
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       public virtual VSViewPort8Lib.AppearanceSettings Appearance
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("Appearance", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.Appearance;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("Appearance", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.Appearance = value;
          }
       }
  
       /// <summary>
       /// The four LargeChange and SmallChange properties forward doubles with no range check on
       /// this side.
       /// </summary>
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       [DispId(1745027076)]
       public virtual double LargeChangeHorz
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("LargeChangeHorz", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.LargeChangeHorz;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("LargeChangeHorz", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.LargeChangeHorz = value;
          }
       }
  
       [DispId(1745027075)]
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       public virtual double LargeChangeVert
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("LargeChangeVert", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.LargeChangeVert;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("LargeChangeVert", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.LargeChangeVert = value;
          }
       }
  
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       [DispId(1745027074)]
       public virtual double SmallChangeHorz
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("SmallChangeHorz", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.SmallChangeHorz;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("SmallChangeHorz", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.SmallChangeHorz = value;
          }
       }
  
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       [DispId(1745027073)]
       public virtual double SmallChangeVert
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("SmallChangeVert", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.SmallChangeVert;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("SmallChangeVert", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.SmallChangeVert = value;
          }
       }
  
       /// <summary>
       /// A bool toggle, forwarded like the others with no extra logic.
       /// </summary>
       [DispId(1745027072)]
       [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
       public virtual bool EmptyBoxes
       {
          get {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("EmptyBoxes", AxHost.ActiveXInvokeKind.PropertyGet);
            return this.ocx.EmptyBoxes;
          }
          set {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("EmptyBoxes", AxHost.ActiveXInvokeKind.PropertySet);
            this.ocx.EmptyBoxes = value;
          }
       }
  
       /// <summary>
       /// Custom accessors store handlers in the private field. Delegate.Combine with a null field
       /// returns the new handler, and removing the last handler sets the field back to null.
       /// </summary>
       public event __PTHeader_MouseDownEventHandler MouseDownEvent
       {
          add {
           __PTHeader_MouseDownEvent = (__PTHeader_MouseDownEventHandler)System.Delegate.Combine(__PTHeader_MouseDownEvent, value); 
          }
          remove {
           __PTHeader_MouseDownEvent = (__PTHeader_MouseDownEventHandler)System.Delegate.Remove(__PTHeader_MouseDownEvent, value); 
          }
       }
  
       /// <summary>
       /// Same Combine and Remove pattern; RaiseOnMouseUpEvent reads this field.
       /// </summary>
       public event __PTHeader_MouseUpEventHandler MouseUpEvent
       {
          add {
            __PTHeader_MouseUpEvent = (__PTHeader_MouseUpEventHandler)System.Delegate.Combine(__PTHeader_MouseUpEvent, value); 
          }
          remove {
           __PTHeader_MouseUpEvent = (__PTHeader_MouseUpEventHandler)System.Delegate.Remove(__PTHeader_MouseUpEvent, value); 
         }
       }
  
       /// <summary>
       /// Same Combine and Remove pattern; RaiseOnMouseMoveEvent reads this field.
       /// </summary>
       public event __PTHeader_MouseMoveEventHandler MouseMoveEvent
       {
          add {
           __PTHeader_MouseMoveEvent = (__PTHeader_MouseMoveEventHandler)System.Delegate.Combine(__PTHeader_MouseMoveEvent, value); 
         }
          remove {
           __PTHeader_MouseMoveEvent = (__PTHeader_MouseMoveEventHandler)System.Delegate.Remove(__PTHeader_MouseMoveEvent, value); 
         }
       }
  
       /// <summary>
       /// Same Combine and Remove pattern; RaiseOnKeyDownEvent reads this field.
       /// </summary>
       public event __PTHeader_KeyDownEventHandler KeyDownEvent
       {
          add {
           __PTHeader_KeyDownEvent = (__PTHeader_KeyDownEventHandler)System.Delegate.Combine(__PTHeader_KeyDownEvent, value); 
         }
          remove {
           __PTHeader_KeyDownEvent = (__PTHeader_KeyDownEventHandler)System.Delegate.Remove(__PTHeader_KeyDownEvent, value); 
         }
       }
  
       /// <summary>
       /// Same Combine and Remove pattern; RaiseOnKeyPressEvent reads this field.
       /// </summary>
       public event __PTHeader_KeyPressEventHandler KeyPressEvent
       {
          add {
           __PTHeader_KeyPressEvent = (__PTHeader_KeyPressEventHandler)System.Delegate.Combine(__PTHeader_KeyPressEvent, value); 
         }
          remove {
            __PTHeader_KeyPressEvent = (__PTHeader_KeyPressEventHandler)System.Delegate.Remove(__PTHeader_KeyPressEvent, value); 
         }
       }
  
       /// <summary>
       /// Same Combine and Remove pattern; RaiseOnKeyUpEvent reads this field.
       /// </summary>
       public event __PTHeader_KeyUpEventHandler KeyUpEvent
       {
          add {
            __PTHeader_KeyUpEvent = (__PTHeader_KeyUpEventHandler)System.Delegate.Combine(__PTHeader_KeyUpEvent, value); 
         }
          remove {
            __PTHeader_KeyUpEvent = (__PTHeader_KeyUpEventHandler)System.Delegate.Remove(__PTHeader_KeyUpEvent, value); 
         }
       }
  
       /// <summary>
       /// The public name drops one "Event", but the backing field and raise method keep the
       /// doubled name HeaderChangedEventEvent.
       /// </summary>
       public event __PTHeader_HeaderChangedEventEventHandler HeaderChangedEvent
       {
          add {
           __PTHeader_HeaderChangedEventEvent = (__PTHeader_HeaderChangedEventEventHandler)System.Delegate.Combine(__PTHeader_HeaderChangedEventEvent, value); 
         }
          remove {
            __PTHeader_HeaderChangedEventEvent = (__PTHeader_HeaderChangedEventEventHandler)System.Delegate.Remove(__PTHeader_HeaderChangedEventEvent, value); 
         }
       }
  
       /// <summary>
       /// The public event is named FieldFocusChanged, without the Event suffix the other events
       /// use.
       /// </summary>
       public event __PTHeader_FieldFocusChangedEventHandler FieldFocusChanged
       {
          add {
           __PTHeader_FieldFocusChangedEvent = (__PTHeader_FieldFocusChangedEventHandler)System.Delegate.Combine(__PTHeader_FieldFocusChangedEvent, value); 
         }
          remove {
           __PTHeader_FieldFocusChangedEvent = (__PTHeader_FieldFocusChangedEventHandler)System.Delegate.Remove(__PTHeader_FieldFocusChangedEvent, value); 
         }
       }
  
       /// <summary>
       /// Method calls report MethodInvoke as the failed kind, not a property kind.
       /// </summary>
       public virtual  void DemoFill()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("DemoFill", AxHost.ActiveXInvokeKind.MethodInvoke);
          this.ocx.DemoFill();
       }
  
       /// <summary>
       /// InspectionType, ConnData, Runs and SortOrder are properties, as the host reads them; the
       /// other get_ methods expose read-only control properties as methods.
       /// </summary>
       public virtual  PTHeaderOCX.enuInspectionType InspectionType
       { get {
          // The getter reports the name get_InspectionType with MethodInvoke, while the setter
          // reports InspectionType with PropertySet, so error text differs by direction.
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_InspectionType", AxHost.ActiveXInvokeKind.MethodInvoke);
          PTHeaderOCX.enuInspectionType ret = 
              this.ocx.get_InspectionType();
          return ret;
       } set {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("InspectionType", AxHost.ActiveXInvokeKind.PropertySet);
          // set_InspectionType takes its argument by ref. Passing the setter's value parameter
          // means any change the control makes to it never reaches the caller.
          this.ocx.set_InspectionType(ref value);
       } }
  
       /// <summary>
       /// Exposed as a method rather than a property, and has no setter.
       /// </summary>
       public virtual  bool get_GradingEnabled()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_GradingEnabled", AxHost.ActiveXInvokeKind.MethodInvoke);
          bool ret = 
              this.ocx.get_GradingEnabled();
          return ret;
       }
  
       /// <summary>
       /// Method-form read; the string comes straight from the control.
       /// </summary>
       public virtual  string get_DiscNumber()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_DiscNumber", AxHost.ActiveXInvokeKind.MethodInvoke);
          string ret = 
              this.ocx.get_DiscNumber();
          return ret;
       }
  
       /// <summary>
       /// Exposes the control's ADODB connection object. The setter passes value by ref, as
       /// InspectionType does, and ReleaseConnection works on that connection.
       /// </summary>
       public virtual  ADODB.Connection ConnData
       { get {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_ConnData", AxHost.ActiveXInvokeKind.MethodInvoke);
          ADODB.Connection ret = 
              this.ocx.get_ConnData();
          return ret;
       } set {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("ConnData", AxHost.ActiveXInvokeKind.PropertySet);
          this.ocx.set_ConnData(ref value);
       } }
  
       /// <summary>
       /// No arguments and no return value; any failure comes from the control itself.
       /// </summary>
       public virtual  void RefreshBoxes()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("RefreshBoxes", AxHost.ActiveXInvokeKind.MethodInvoke);
          this.ocx.RefreshBoxes();
       }
  
       /// <summary>
       /// Forwards directly, with the same null-ocx guard as the other methods.
       /// </summary>
       public virtual  void ReleaseConnection()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("ReleaseConnection", AxHost.ActiveXInvokeKind.MethodInvoke);
          this.ocx.ReleaseConnection();
       }
  
       /// <summary>
       /// Returns whatever string the control produces, with no parsing here.
       /// </summary>
       public virtual  string get_FieldValuesDB()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_FieldValuesDB", AxHost.ActiveXInvokeKind.MethodInvoke);
          string ret = 
              this.ocx.get_FieldValuesDB();
          return ret;
       }
  
       /// <summary>
       /// Forwards directly; pairs with get_FieldValuesDB only as far as the control connects them.
       /// </summary>
       public virtual  void RefreshFieldValues()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("RefreshFieldValues", AxHost.ActiveXInvokeKind.MethodInvoke);
          this.ocx.RefreshFieldValues();
       }
  
       /// <summary>
       /// Date and time fields and their formats are each read through a separate get_ method.
       /// </summary>
       public virtual  string get_CurrentDateField()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_CurrentDateField", AxHost.ActiveXInvokeKind.MethodInvoke);
          string ret = 
              this.ocx.get_CurrentDateField();
          return ret;
       }
  
       public virtual  string get_DateFormat()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_DateFormat", AxHost.ActiveXInvokeKind.MethodInvoke);
          string ret = 
              this.ocx.get_DateFormat();
          return ret;
       }
  
       public virtual  string get_CurrentTimeField()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_CurrentTimeField", AxHost.ActiveXInvokeKind.MethodInvoke);
          string ret = 
              this.ocx.get_CurrentTimeField();
          return ret;
       }
  
       public virtual  string get_TimeFormat()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_TimeFormat", AxHost.ActiveXInvokeKind.MethodInvoke);
          string ret = 
              this.ocx.get_TimeFormat();
          return ret;
       }
  
       /// <summary>
       /// Exposes a control method by its own name and forwards it like any other call; nothing
       /// here ties it to DetachSink or disposal.
       /// </summary>
       public virtual  void UserControl_Terminate()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("UserControl_Terminate", AxHost.ActiveXInvokeKind.MethodInvoke);
          this.ocx.UserControl_Terminate();
       }
  
       /// <summary>
       /// Read-only; there is no setter in this wrapper.
       /// </summary>
       public virtual  bool get_AutoValidate()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_AutoValidate", AxHost.ActiveXInvokeKind.MethodInvoke);
          bool ret = 
              this.ocx.get_AutoValidate();
          return ret;
       }
  
       /// <summary>
       /// Only a getter; writing goes through set_Runs below, which takes an untyped object.
       /// </summary>
       public virtual  PTHeaderOCX.clsRun Runs
       { get {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_Runs", AxHost.ActiveXInvokeKind.MethodInvoke);
          PTHeaderOCX.clsRun ret = 
              this.ocx.get_Runs();
          return ret;
       } }
  
       /// <summary>
       /// Accepts any object and passes it unchanged; type checking, if any, happens in the
       /// control.
       /// </summary>
       public virtual  void set_Runs(object param0)
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("set_Runs", AxHost.ActiveXInvokeKind.MethodInvoke);
          this.ocx.set_Runs(param0);
       }
  
       /// <summary>
       /// Calls SaveData through reflection on the _PTHeader interface with defaults -1, false, -1.
       /// Values the control writes back to the by-ref arguments land in _ParamArray and are
       /// discarded: a run id of -1 that the control replaces is never returned to the caller.
       /// Exceptions thrown by the control arrive wrapped in TargetInvocationException.
       /// </summary>
       public virtual  bool SaveData()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("SaveData", AxHost.ActiveXInvokeKind.MethodInvoke);
          object[] _ParamArray = new object[] {-1, false, -1};
          System.Type _SystemType = typeof(PTHeaderOCX._PTHeader);
          System.Reflection.MethodInfo _InvokeMethod = _SystemType.GetMethod("SaveData");
          bool ret = (bool)_InvokeMethod.Invoke(this.ocx, _ParamArray);
          return ret;
       }
  
       /// <summary>
       /// Typed overload: lngRunID and lngMHRunMHID are updated in place with whatever the control
       /// writes back.
       /// </summary>
       public virtual  bool SaveData(ref int lngRunID, bool bolForceSave, ref int lngMHRunMHID)
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("SaveData", AxHost.ActiveXInvokeKind.MethodInvoke);
          bool ret = 
              this.ocx.SaveData(ref lngRunID, bolForceSave, ref lngMHRunMHID);
          return ret;
       }
  
       /// <summary>
       /// Same get and set split as InspectionType: the getter reports MethodInvoke, and the setter
       /// passes value by ref.
       /// </summary>
       public virtual  string SortOrder
       { get {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_SortOrder", AxHost.ActiveXInvokeKind.MethodInvoke);
          string ret = 
              this.ocx.get_SortOrder();
          return ret;
       } set {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("SortOrder", AxHost.ActiveXInvokeKind.PropertySet);
          this.ocx.set_SortOrder(ref value);
       } }
  
       /// <summary>
       /// Returns the control's bool result unchanged.
       /// </summary>
       public virtual  bool ChangeSortOrder()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("ChangeSortOrder", AxHost.ActiveXInvokeKind.MethodInvoke);
          bool ret = 
              this.ocx.ChangeSortOrder();
          return ret;
       }
  
       /// <summary>
       /// Shorthand overload that always passes bolReset as false. lngRunID still receives any
       /// value written back.
       /// </summary>
       public virtual  bool GetData(ref int lngRunID)
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("GetData", AxHost.ActiveXInvokeKind.MethodInvoke);
          bool ret = 
              this.ocx.GetData(ref lngRunID, false);
          return ret;
       }
  
       /// <summary>
       /// Full overload; bolReset is passed by value, and only lngRunID is by ref.
       /// </summary>
       public virtual  bool GetData(ref int lngRunID, bool bolReset)
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("GetData", AxHost.ActiveXInvokeKind.MethodInvoke);
          bool ret = 
              this.ocx.GetData(ref lngRunID, bolReset);
          return ret;
       }
  
       /// <summary>
       /// Calls Validate through reflection with true for the by-ref bolShowMessage argument. A
       /// value written back stays in _ParamArray and is dropped, and the control's exceptions come
       /// wrapped in TargetInvocationException.
       /// </summary>
       public virtual  bool Validate()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("Validate", AxHost.ActiveXInvokeKind.MethodInvoke);
          object[] _ParamArray = new object[] {true};
          System.Type _SystemType = typeof(PTHeaderOCX._PTHeader);
          System.Reflection.MethodInfo _InvokeMethod = _SystemType.GetMethod("Validate");
          bool ret = (bool)_InvokeMethod.Invoke(this.ocx, _ParamArray);
          return ret;
       }
  
       /// <summary>
       /// Typed overload: bolShowMessage may be changed by the control and is seen by the caller.
       /// </summary>
       public virtual  bool Validate(ref bool bolShowMessage)
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("Validate", AxHost.ActiveXInvokeKind.MethodInvoke);
          bool ret = 
              this.ocx.Validate(ref bolShowMessage);
          return ret;
       }
  
       /// <summary>
       /// Returns the control's flag unchanged.
       /// </summary>
       public virtual  bool get_IsImperial()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_IsImperial", AxHost.ActiveXInvokeKind.MethodInvoke);
          bool ret = 
              this.ocx.get_IsImperial();
          return ret;
       }
  
       /// <summary>
       /// Returns the control's int unchanged; this wrapper checks no range.
       /// </summary>
       public virtual  int get_MACPInspectionLevel()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_MACPInspectionLevel", AxHost.ActiveXInvokeKind.MethodInvoke);
          int ret = 
              this.ocx.get_MACPInspectionLevel();
          return ret;
       }
  
       /// <summary>
       /// Method-form read of a control flag, like get_AutoValidate.
       /// </summary>
       public virtual  bool get_SkipFocusonValidate()
       {
          if (ocx == null) throw new AxHost.InvalidActiveXStateException("get_SkipFocusonValidate", AxHost.ActiveXInvokeKind.MethodInvoke);
          bool ret = 
              this.ocx.get_SkipFocusonValidate();
          return ret;
       }
  
       /// <summary>
       /// Builds the multicaster and connects it to the control's __PTHeader event interface. Any
       /// exception is swallowed, which leaves cookie null and the control's events unforwarded,
       /// with no error reported.
       /// </summary>
       protected override void CreateSink()
       {
  #pragma warning disable 0168
          try 
          {
            eventMulticaster = new AxPTHeaderEventMulticaster(this);
            cookie = new AxHost.ConnectionPointCookie(this.ocx, eventMulticaster, typeof(PTHeaderOCX.__PTHeader));
          }
          catch (System.Exception ignore) 
          {
          }
  #pragma warning restore 0168
       }
  
       /// <summary>
       /// Disconnects the cookie, swallowing every exception, including the one raised when
       /// CreateSink never set cookie.
       /// </summary>
       protected override void DetachSink()
       {
  #pragma warning disable 0168
          try 
          {
    	        cookie.Disconnect();
          }
          catch (System.Exception ignore) 
          {
          }
  #pragma warning restore 0168
       }
  
       /// <summary>
       /// If GetOcx returns an object that doesn't implement PTHeader___v0, the cast exception is
       /// swallowed and ocx stays null. Every forwarding member except Font then throws
       /// InvalidActiveXStateException.
       /// </summary>
       protected override void AttachInterfaces()
       {
  #pragma warning disable 0168
          try 
          {
             this.ocx = (PTHeaderOCX.PTHeader___v0) this.GetOcx();
          }
          catch (System.Exception ignore) 
          {
          }
  #pragma warning restore 0168
       }
  
       /// <summary>
       /// Each RaiseOn method invokes its handlers synchronously on the calling thread, after a
       /// null check so that raising with no subscribers does nothing. Exceptions from handlers
       /// propagate to the caller.
       /// </summary>
       internal void RaiseOnMouseDownEvent(object sender, AxPTHeaderOCX.__PTHeader_MouseDownEvent e)
       {
          if (__PTHeader_MouseDownEvent != null) __PTHeader_MouseDownEvent(sender, e);
       }
  
       /// <summary>
       /// Same null-checked invocation for mouse-up handlers.
       /// </summary>
       internal void RaiseOnMouseUpEvent(object sender, AxPTHeaderOCX.__PTHeader_MouseUpEvent e)
       {
          if (__PTHeader_MouseUpEvent != null) __PTHeader_MouseUpEvent(sender, e);
       }
  
       /// <summary>
       /// Same null-checked invocation for mouse-move handlers.
       /// </summary>
       internal void RaiseOnMouseMoveEvent(object sender, AxPTHeaderOCX.__PTHeader_MouseMoveEvent e)
       {
          if (__PTHeader_MouseMoveEvent != null) __PTHeader_MouseMoveEvent(sender, e);
       }
  
       /// <summary>
       /// Same null-checked invocation for key-down handlers.
       /// </summary>
       internal void RaiseOnKeyDownEvent(object sender, AxPTHeaderOCX.__PTHeader_KeyDownEvent e)
       {
          if (__PTHeader_KeyDownEvent != null) __PTHeader_KeyDownEvent(sender, e);
       }
  
       /// <summary>
       /// Same null-checked invocation for key-press handlers.
       /// </summary>
       internal void RaiseOnKeyPressEvent(object sender, AxPTHeaderOCX.__PTHeader_KeyPressEvent e)
       {
          if (__PTHeader_KeyPressEvent != null) __PTHeader_KeyPressEvent(sender, e);
       }
  
       /// <summary>
       /// Same null-checked invocation for key-up handlers.
       /// </summary>
       internal void RaiseOnKeyUpEvent(object sender, AxPTHeaderOCX.__PTHeader_KeyUpEvent e)
       {
          if (__PTHeader_KeyUpEvent != null) __PTHeader_KeyUpEvent(sender, e);
       }
  
       /// <summary>
       /// Uses the doubled HeaderChangedEventEvent field that the HeaderChangedEvent accessors
       /// write.
       /// </summary>
       internal void RaiseOnHeaderChangedEvent(object sender, AxPTHeaderOCX.__PTHeader_HeaderChangedEventEvent e)
       {
          if (__PTHeader_HeaderChangedEventEvent != null) __PTHeader_HeaderChangedEventEvent(sender, e);
       }
  
       /// <summary>
       /// Invokes handlers added through the FieldFocusChanged event.
       /// </summary>
       internal void RaiseOnFieldFocusChanged(object sender, AxPTHeaderOCX.__PTHeader_FieldFocusChangedEvent e)
       {
          if (__PTHeader_FieldFocusChangedEvent != null) __PTHeader_FieldFocusChangedEvent(sender, e);
       }
  }
}
