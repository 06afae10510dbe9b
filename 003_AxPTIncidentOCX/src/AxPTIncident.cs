// The Windows Forms wrapper of the PTIncident control, in the shape that the ActiveX importer generates
// (AxPTIncidentOCX.AxPTIncident), hosted by the ActiveX-hosting stand-in (stubs/AxHosting).
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AxHost = AxHosting.AxHost;

namespace AxPTIncidentOCX
{
    /// <summary>
    /// Wraps the incident object for a Windows Forms host. Every property and method checks that
    /// the underlying object is attached and then forwards to it. Events are routed back in through
    /// the internal RaiseOn methods.
    /// </summary>
    [DefaultEvent("BeforeSave"),
    DesignTimeVisible(true),
    AxHost.Clsid("{1f5451f9-c7e2-490f-b315-780acfe4f443}")]
    public class AxPTIncident : AxHost
    {
        /// <summary>
        /// Null until AttachInterfaces succeeds. While it is null, every member except Enabled
        /// throws InvalidActiveXStateException, naming the member and whether it was a get, set or
        /// method call.
        /// </summary>
        private PTIncidentOCX._PTIncident ocx;
        /// <summary>
        /// Receives the object's events for this wrapper. It is created in CreateSink with this
        /// instance.
        /// </summary>
        private AxPTIncidentEventMulticaster eventMulticaster;
        /// <summary>
        /// Keeps the event connection made in CreateSink so that DetachSink can disconnect it.
        /// </summary>
        private AxHost.ConnectionPointCookie cookie;

        /// <summary>
        /// Passes the base the same class id that the Clsid attribute carries.
        /// </summary>
        public AxPTIncident()
            : base("1f5451f9-c7e2-490f-b315-780acfe4f443")
        {
        }

        /// <summary>
        /// A handler can set bCancel on the event object it receives; see
        /// __PTIncident_BeforeSaveEvent.
        /// </summary>
        public event __PTIncident_BeforeSaveEventHandler BeforeSave;
        public event EventHandler AfterSave;
        /// <summary>
        /// Named CancelEvent because this class already has a method named Cancel, and C# does not
        /// allow an event and a method with the same name.
        /// </summary>
        public event EventHandler CancelEvent;
        /// <summary>
        /// MouseDownEvent and MouseUpEvent carry the Event suffix so they do not clash with the
        /// MouseDown and MouseUp events that the host inherits from Control.
        /// </summary>
        public event __PTIncident_MouseDownEventHandler MouseDownEvent;
        public event __PTIncident_MouseUpEventHandler MouseUpEvent;
        public event EventHandler LogIncident;
        public event __PTIncident_FieldFocusChangedEventHandler FieldFocusChanged;

        /// <summary>
        /// DispId gives each member's dispatch id on the object. The getter and setter follow the
        /// pattern used by every property below: throw when ocx is null, otherwise call get_ or
        /// set_ on the object.
        /// </summary>
        [DispId(1745027139)]
        public virtual string CursorPosition
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("CursorPosition", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_CursorPosition(); }
            // set_ takes its argument by ref, so the setter's value parameter is passed as a
            // local; a change the object makes to it does not reach the caller.
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("CursorPosition", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_CursorPosition(ref value); }
        }

        [DispId(1745027138)]
        public virtual PTIncidentOCX.CameraDirStyles CameraDirectionStyle
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("CameraDirectionStyle", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_CameraDirectionStyle(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("CameraDirectionStyle", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_CameraDirectionStyle(ref value); }
        }

        [DispId(1745027137)]
        public virtual bool DefaultCameraDirIsUpstream
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("DefaultCameraDirIsUpstream", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_DefaultCameraDirIsUpstream(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("DefaultCameraDirIsUpstream", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_DefaultCameraDirIsUpstream(ref value); }
        }

        [DispId(1745027136)]
        public virtual bool DebugMode
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("DebugMode", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_DebugMode(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("DebugMode", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_DebugMode(ref value); }
        }

        [DispId(1745027134)]
        public virtual bool FlagEnabled
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("FlagEnabled", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_FlagEnabled(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("FlagEnabled", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_FlagEnabled(ref value); }
        }

        [DispId(1745027126)]
        public virtual string HelpFile
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("HelpFile", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_HelpFile(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("HelpFile", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_HelpFile(ref value); }
        }

        [DispId(1745027125)]
        public virtual int HelpContextID
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("HelpContextID", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_HelpContextID(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("HelpContextID", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_HelpContextID(ref value); }
        }

        [DispId(1745027124)]
        public virtual int HelpContextID2
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("HelpContextID2", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_HelpContextID2(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("HelpContextID2", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_HelpContextID2(ref value); }
        }

        /// <summary>The control's own Enabled (the host's until the control is created).</summary>
        [DispId(1745027122)]
        public override bool Enabled
        {
            get { if (ocx != null) return ocx.get_Enabled(); return base.Enabled; }
            set { base.Enabled = value; if (ocx != null) ocx.set_Enabled(ref value); }
        }

        [DispId(1745027121)]
        public virtual float iLocation
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iLocation", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iLocation(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iLocation", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iLocation(ref value); }
        }

        [DispId(1745027118)]
        public virtual float iLocationTo
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iLocationTo", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iLocationTo(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iLocationTo", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iLocationTo(ref value); }
        }

        [DispId(1745027117)]
        public virtual bool iMeasuredFromUp
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iMeasuredFromUp", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iMeasuredFromUp(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iMeasuredFromUp", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iMeasuredFromUp(ref value); }
        }

        [DispId(1745027123)]
        public virtual ADODB.Connection Connection
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("Connection", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_Connection(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("Connection", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_Connection(ref value); }
        }

        [DispId(1745027116)]
        public virtual bool SaveVisible
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("SaveVisible", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_SaveVisible(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("SaveVisible", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_SaveVisible(ref value); }
        }

        [DispId(1745027115)]
        public virtual bool iContinuous
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iContinuous", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iContinuous(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iContinuous", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iContinuous(ref value); }
        }

        [DispId(1745027114)]
        public virtual bool ReadOnly
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("ReadOnly", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_ReadOnly(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("ReadOnly", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_ReadOnly(ref value); }
        }

        [DispId(1745027111)]
        public virtual Font LabelFont
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("LabelFont", AxHost.ActiveXInvokeKind.PropertyGet); return AxHost.GetFontFromIFont(ocx.get_LabelFont()); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("LabelFont", AxHost.ActiveXInvokeKind.PropertySet); stdole.StdFont font = (stdole.StdFont)AxHost.GetIFontFromFont(value); ocx.set_LabelFont(ref font); }
        }

        [DispId(1745027109)]
        public virtual bool TabOnEnter
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("TabOnEnter", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_TabOnEnter(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("TabOnEnter", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_TabOnEnter(ref value); }
        }

        [DispId(1745027108)]
        public virtual bool iTestPass
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iTestPass", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iTestPass(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iTestPass", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iTestPass(ref value); }
        }

        [DispId(1745027107)]
        public virtual int iFrame
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iFrame", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iFrame(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iFrame", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iFrame(ref value); }
        }

        [DispId(1745027106)]
        public virtual bool iTestFail
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iTestFail", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iTestFail(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iTestFail", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iTestFail(ref value); }
        }

        [DispId(1745027104)]
        public virtual string PACPLogicDB
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("PACPLogicDB", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_PACPLogicDB(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("PACPLogicDB", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_PACPLogicDB(ref value); }
        }

        [DispId(1745027102)]
        public virtual int FieldSpacingY
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("FieldSpacingY", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_FieldSpacingY(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("FieldSpacingY", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_FieldSpacingY(ref value); }
        }

        [DispId(1745027101)]
        public virtual bool ShowListOnFlag
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("ShowListOnFlag", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_ShowListOnFlag(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("ShowListOnFlag", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_ShowListOnFlag(ref value); }
        }

        [DispId(1745027100)]
        public virtual int DetailID
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("DetailID", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_DetailID(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("DetailID", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_DetailID(ref value); }
        }

        [DispId(1745027099)]
        public virtual bool iCameraUpstream
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iCameraUpstream", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iCameraUpstream(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iCameraUpstream", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iCameraUpstream(ref value); }
        }

        [DispId(1745027098)]
        public virtual string VideoHash
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("VideoHash", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_VideoHash(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("VideoHash", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_VideoHash(ref value); }
        }

        [DispId(1745027097)]
        public virtual bool UseFrameID
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("UseFrameID", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_UseFrameID(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("UseFrameID", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_UseFrameID(ref value); }
        }

        [DispId(1745027095)]
        public virtual string iFrameID
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iFrameID", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iFrameID(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iFrameID", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iFrameID(ref value); }
        }

        [DispId(1745027094)]
        public virtual string iCode
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iCode", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iCode(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iCode", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iCode(ref value); }
        }

        [DispId(1745027093)]
        public virtual string iSeverity
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iSeverity", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iSeverity(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iSeverity", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iSeverity(ref value); }
        }

        [DispId(1745027092)]
        public virtual string iPositionFrom
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iPositionFrom", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iPositionFrom(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iPositionFrom", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iPositionFrom(ref value); }
        }

        [DispId(1745027091)]
        public virtual string iPositionTo
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iPositionTo", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iPositionTo(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iPositionTo", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iPositionTo(ref value); }
        }

        [DispId(1745027090)]
        public virtual string iModifier
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iModifier", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iModifier(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iModifier", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iModifier(ref value); }
        }

        [DispId(1745027088)]
        public virtual string iServiceAddress
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iServiceAddress", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iServiceAddress(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iServiceAddress", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iServiceAddress(ref value); }
        }

        [DispId(1745027087)]
        public virtual string iJoint
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iJoint", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iJoint(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iJoint", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iJoint(ref value); }
        }

        [DispId(1745027086)]
        public virtual string iDimension
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iDimension", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iDimension(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iDimension", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iDimension(ref value); }
        }

        [DispId(1745027085)]
        public virtual string iDimension2
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iDimension2", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iDimension2(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iDimension2", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iDimension2(ref value); }
        }

        [DispId(1745027084)]
        public virtual string iIntrusion
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iIntrusion", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iIntrusion(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iIntrusion", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iIntrusion(ref value); }
        }

        [DispId(1745027083)]
        public virtual string iPercentage
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iPercentage", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iPercentage(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iPercentage", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iPercentage(ref value); }
        }

        [DispId(1745027082)]
        public virtual string iGroutVolume
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iGroutVolume", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iGroutVolume(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iGroutVolume", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iGroutVolume(ref value); }
        }

        [DispId(1745027081)]
        public virtual string iComment
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iComment", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iComment(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iComment", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iComment(ref value); }
        }

        [DispId(1745027080)]
        public virtual string iPanoramoFrame
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iPanoramoFrame", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_iPanoramoFrame(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("iPanoramoFrame", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_iPanoramoFrame(ref value); }
        }

        [DispId(1745027079)]
        public virtual PTIncidentOCX.InspectionType InspectionType
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("InspectionType", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_InspectionType(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("InspectionType", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_InspectionType(ref value); }
        }

        [DispId(1745027078)]
        public virtual int InspectionID
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("InspectionID", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_InspectionID(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("InspectionID", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_InspectionID(ref value); }
        }

        [DispId(1745027076)]
        public virtual bool Metric
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("Metric", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_Metric(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("Metric", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_Metric(ref value); }
        }

        [DispId(1745027074)]
        public virtual PTIncidentOCX.ContinuousMode CurrentContinuousMode
        {
            get { if (ocx == null) throw new AxHost.InvalidActiveXStateException("CurrentContinuousMode", AxHost.ActiveXInvokeKind.PropertyGet); return ocx.get_CurrentContinuousMode(); }
            set { if (ocx == null) throw new AxHost.InvalidActiveXStateException("CurrentContinuousMode", AxHost.ActiveXInvokeKind.PropertySet); ocx.set_CurrentContinuousMode(ref value); }
        }

        /// <summary>
        /// Each method checks ocx and throws with MethodInvoke as the kind, then calls the object's
        /// method of the same name.
        /// </summary>
        public virtual void ConfigureGPS()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("ConfigureGPS", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.ConfigureGPS();
        }

        /// <summary>
        /// MainForm treats this call as showing a configuration dialog and arms a timer that acts
        /// on that dialog before calling it.
        /// </summary>
        public virtual void Admin()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("Admin", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Admin();
        }

        public virtual void CodeOrder()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("CodeOrder", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.CodeOrder();
        }

        public virtual void Clear()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("Clear", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Clear();
        }

        /// <summary>
        /// The argument is passed by ref, so the caller's variable receives any value the object
        /// writes back.
        /// </summary>
        public virtual void ClickPassFail(ref bool bolPass)
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("ClickPassFail", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.ClickPassFail(ref bolPass);
        }

        public virtual void ClickMeasuredFromUp(ref bool bolChecked)
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("ClickMeasuredFromUp", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.ClickMeasuredFromUp(ref bolChecked);
        }

        public virtual void ClickContinuous()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("ClickContinuous", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.ClickContinuous();
        }

        /// <summary>
        /// Both arguments are ref: the caller's footage and frame variables are handed to the
        /// object, and any values it writes back reach the caller.
        /// </summary>
        public virtual void CloseContinuous(ref float sngFootage, ref int lngFrame)
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("CloseContinuous", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.CloseContinuous(ref sngFootage, ref lngFrame);
        }

        public virtual void NormalizeContinuous()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("NormalizeContinuous", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.NormalizeContinuous();
        }

        /// <summary>
        /// Returns the object's bool result; the id is passed by ref like the other ref arguments.
        /// </summary>
        public virtual bool DeleteIncident(ref int lngDetailID)
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("DeleteIncident", AxHost.ActiveXInvokeKind.MethodInvoke);
            return ocx.DeleteIncident(ref lngDetailID);
        }

        /// <summary>
        /// MainForm closes the connection before this call and then checks Connection for null.
        /// </summary>
        public virtual void ReleaseConnection()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("ReleaseConnection", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.ReleaseConnection();
        }

        /// <summary>
        /// Named CtlRefresh so it does not collide with the Refresh that the host inherits from
        /// Control; it calls the object's own Refresh.
        /// </summary>
        public virtual void CtlRefresh()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("CtlRefresh", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Refresh();
        }

        public virtual void Save()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("Save", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Save();
        }

        public virtual void Cancel()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("Cancel", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Cancel();
        }

        public virtual void ShowDefectList()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("ShowDefectList", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.ShowDefectList();
        }

        public virtual bool Validate()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("Validate", AxHost.ActiveXInvokeKind.MethodInvoke);
            return ocx.Validate();
        }

        public virtual void UserControl_Terminate()
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("UserControl_Terminate", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.UserControl_Terminate();
        }

        public virtual void CancelEnableStatus(ref bool Status)
        {
            if (ocx == null) throw new AxHost.InvalidActiveXStateException("CancelEnableStatus", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.CancelEnableStatus(ref Status);
        }

        /// <summary>
        /// Connects eventMulticaster to the object's __PTIncident event interface. Any exception is
        /// swallowed, which leaves no cookie and no events raised to handlers.
        /// </summary>
        protected override void CreateSink()
        {
            try
            {
                eventMulticaster = new AxPTIncidentEventMulticaster(this);
                cookie = new AxHost.ConnectionPointCookie(ocx, eventMulticaster, typeof(PTIncidentOCX.__PTIncident));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// If CreateSink failed, cookie is null and the resulting exception is swallowed here along
        /// with any error from Disconnect.
        /// </summary>
        protected override void DetachSink()
        {
            try
            {
                cookie.Disconnect();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Casts the object to _PTIncident. If the cast fails, the exception is swallowed and ocx
        /// stays null, so every member except Enabled throws.
        /// </summary>
        protected override void AttachInterfaces()
        {
            try
            {
                ocx = (PTIncidentOCX._PTIncident)GetOcx();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The internal RaiseOn methods let event-sink code in this assembly fire the public
        /// events; each does nothing when no handler is attached.
        /// </summary>
        internal void RaiseOnBeforeSave(object sender, __PTIncident_BeforeSaveEvent e) { if (BeforeSave != null) BeforeSave(sender, e); }
        internal void RaiseOnAfterSave(object sender, EventArgs e) { if (AfterSave != null) AfterSave(sender, e); }
        internal void RaiseOnCancelEvent(object sender, EventArgs e) { if (CancelEvent != null) CancelEvent(sender, e); }
        internal void RaiseOnMouseDownEvent(object sender, __PTIncident_MouseDownEvent e) { if (MouseDownEvent != null) MouseDownEvent(sender, e); }
        internal void RaiseOnMouseUpEvent(object sender, __PTIncident_MouseUpEvent e) { if (MouseUpEvent != null) MouseUpEvent(sender, e); }
        internal void RaiseOnLogIncident(object sender, EventArgs e) { if (LogIncident != null) LogIncident(sender, e); }
        internal void RaiseOnFieldFocusChanged(object sender, __PTIncident_FieldFocusChangedEvent e) { if (FieldFocusChanged != null) FieldFocusChanged(sender, e); }
    }

    /// <summary>
    /// A class, not a struct, so every handler and the code that raised the event share one object,
    /// and a bCancel set by a handler is still there when the handlers return.
    /// </summary>
    public class __PTIncident_BeforeSaveEvent
    {
        /// <summary>
        /// Public and writable so that handlers can change it. MainForm's handler assigns its
        /// CancelNextSave flag here.
        /// </summary>
        public bool bCancel;
        public __PTIncident_BeforeSaveEvent(bool bCancel) { this.bCancel = bCancel; }
    }

    public class __PTIncident_MouseDownEvent
    {
        /// <summary>
        /// Button and shift states as shorts, as the object passes them; x and y are floats.
        /// </summary>
        public short button, shift;
        public float x, y;
        public __PTIncident_MouseDownEvent(short button, short shift, float x, float y) { this.button = button; this.shift = shift; this.x = x; this.y = y; }
    }

    public class __PTIncident_MouseUpEvent
    {
        public short button, shift;
        public float x, y;
        public __PTIncident_MouseUpEvent(short button, short shift, float x, float y) { this.button = button; this.shift = shift; this.x = x; this.y = y; }
    }

    public class __PTIncident_FieldFocusChangedEvent
    {
        /// <summary>
        /// The name of the field that took focus. MainForm prints it, for example after Auto
        /// focuses the "Comment" box.
        /// </summary>
        public string fieldName;
        public __PTIncident_FieldFocusChangedEvent(string fieldName) { this.fieldName = fieldName; }
    }

    /// <summary>
    /// One delegate for each event whose arguments are not plain EventArgs; AfterSave, CancelEvent
    /// and LogIncident use EventHandler instead.
    /// </summary>
    public delegate void __PTIncident_BeforeSaveEventHandler(object sender, __PTIncident_BeforeSaveEvent e);
    public delegate void __PTIncident_MouseDownEventHandler(object sender, __PTIncident_MouseDownEvent e);
    public delegate void __PTIncident_MouseUpEventHandler(object sender, __PTIncident_MouseUpEvent e);
    public delegate void __PTIncident_FieldFocusChangedEventHandler(object sender, __PTIncident_FieldFocusChangedEvent e);
}
