/*
 * Lets .NET code create and drive a licensed COM control whose implementation is outside this
 * assembly. Each method is extern and marked for runtime handling, so the runtime forwards each
 * call, property access and event subscription to the single COM object behind the wrapper
 * instance, and all state lives in that object. Properties are get_/set_ pairs that share a
 * DispId. Strings cross as BSTRs, while the connection and run objects cross as COM interfaces.
 * Events arrive through the event source interface named on the class.
 */
namespace PTHeaderOCX
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport with the Guid makes new PTHeaderClass() create the COM object by that class ID
    /// instead of running managed code. FLicensed marks the class as needing a license at creation,
    /// so creation can fail where none is available. ClassInterfaceType.None means callers reach
    /// members only through the listed interfaces. ComSourceInterfaces names the outgoing interface
    /// the runtime hooks for the events at the end of the class.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FLicensed | TypeLibTypeFlags.FControl), Guid("F46A6936-A2AC-4BC2-9A1A-0BD07C904FCB"), ComSourceInterfaces("PTHeaderOCX.__PTHeader\0\0"), ClassInterface(ClassInterfaceType.None)]
    public class PTHeaderClass : _PTHeader, PTHeader, __PTHeader_Event
    {
        /// <summary>
        /// InternalCall with MethodCodeType.Runtime means there is no managed body: the runtime
        /// dispatches the call to the COM object. DispId gives the member's dispatch identifier,
        /// which must match the one the control's type library declares.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003001e)]
        public virtual extern void DemoFill();
        /// <summary>
        /// The getter and setter carry the same DispId, which is how the pair forms one COM
        /// property; changing one id without the other splits them into unrelated members.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030014)]
        public virtual extern bool get_AutoValidate();
        /// <summary>
        /// The setter takes its value by ref with In and Out, so the value is sent in, and whatever
        /// the COM side leaves in it is copied back into the caller's variable after the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030014)]
        public virtual extern void set_AutoValidate([In, Out] ref bool p0);
        /// <summary>
        /// BStr marshalling converts the COM BSTR result into a new managed string for the caller.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030018), System.Runtime.CompilerServices.SpecialName]
        public virtual extern string get_CurrentDateField();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030018)]
        public virtual extern void set_CurrentDateField([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030016)]
        public virtual extern string get_CurrentTimeField();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030016), System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_CurrentTimeField([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030015)]
        public virtual extern string get_TimeFormat();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030015), System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_TimeFormat([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030017)]
        public virtual extern string get_DateFormat();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030017), System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_DateFormat([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x6803001b)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_DiscNumber();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x6803001b)]
        public virtual extern void set_DiscNumber([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803001c), System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_GradingEnabled();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x6803001c)]
        public virtual extern void set_GradingEnabled([In, Out] ref bool p0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003001f)]
        public virtual extern void RefreshBoxes();
        /// <summary>
        /// The enum crosses as its underlying integer, so enuInspectionType members must keep the
        /// numeric values the COM side expects.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x6803001d)]
        public virtual extern enuInspectionType get_InspectionType();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x6803001d)]
        public virtual extern void set_InspectionType([In, Out] ref enuInspectionType p0);
        [DispId(0x60030021), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void RefreshFieldValues();
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030019)]
        public virtual extern string get_FieldValuesDB();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030019), System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_FieldValuesDB([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030020)]
        public virtual extern void ReleaseConnection();
        /// <summary>
        /// The result is a runtime callable wrapper over the interface the control returns. Closing
        /// or changing the connection through this reference acts on that COM object itself, not on
        /// a copy.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803001a)]
        public virtual extern ADODB.Connection get_ConnData();
        /// <summary>
        /// Passed by ref as an interface pointer, so after the call the caller's variable holds
        /// whatever interface the COM side left there.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x6803001a)]
        public virtual extern void set_ConnData([Out, MarshalAs(UnmanagedType.Interface), In] ref ADODB.Connection p0);
        /// <summary>
        /// FNonBrowsable only hides the property from property browsers; code can still call it.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030011), TypeLibFunc(TypeLibFuncFlags.FNonBrowsable)]
        public virtual extern clsRun get_Runs();
        /// <summary>
        /// Unlike the other setters, this one takes a plain object marshalled as a VARIANT and
        /// passed in only. The compiler accepts any object here, the COM side decides what it
        /// accepts, and nothing is copied back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030011), TypeLibFunc(TypeLibFuncFlags.FNonBrowsable), System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_Runs([In, MarshalAs(UnmanagedType.Struct)] object p0);
        /// <summary>
        /// This is exposed as an ordinary public method with its own DispId, so managed callers can
        /// invoke it directly like any other member.
        /// </summary>
        [DispId(0x6003003a), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void UserControl_Terminate();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003003f)]
        public virtual extern bool ChangeSortOrder();
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030010)]
        public virtual extern string get_SortOrder();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030010)]
        public virtual extern void set_SortOrder([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        /// <summary>
        /// Optional with DefaultParameterValue(true) means that when callers leave the argument
        /// out, true is sent. The value is still In/Out, so what the COM side leaves in it is
        /// copied back.
        /// </summary>
        [DispId(0x60030043), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Validate([Optional, DefaultParameterValue(true), In, Out] ref bool bolShowMessage);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030009), System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_IsImperial();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030009), System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_IsImperial([In, Out] ref bool p0);
        /// <summary>
        /// The int crosses as a 32-bit COM integer. The setter passes it by ref, so the caller's
        /// variable may change after the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030045)]
        public virtual extern int get_MACPInspectionLevel();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030045), System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_MACPInspectionLevel([Out, In] ref int p0);
        /// <summary>
        /// The bool result is the method's return value, separate from lngRunID, which is In/Out
        /// and copied back after the call. bolReset goes in only and defaults to false.
        /// </summary>
        [DispId(0x60030040), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool GetData([In, Out] ref int lngRunID, [In] bool bolReset = false);
        /// <summary>
        /// All three parameters are optional: both ids default to -1 and bolForceSave to false. The
        /// two ids are In/Out, so a caller passing its own variables gets back whatever values the
        /// COM side leaves in them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003003e)]
        public virtual extern bool SaveData([Optional, DefaultParameterValue(-1), In, Out] ref int lngRunID, [Optional, DefaultParameterValue(false), In] bool bolForceSave, [Optional, DefaultParameterValue(-1), In, Out] ref int lngMHRunMHID);
        /// <summary>
        /// Like the other bool properties, this is a getter and by-ref setter pair sharing one
        /// DispId.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030044), System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_SkipFocusonValidate();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), System.Runtime.CompilerServices.SpecialName, DispId(0x68030044)]
        public virtual extern void set_SkipFocusonValidate([Out, In] ref bool p0);
        /// <summary>
        /// The runtime wires each extern event to the event source interface: adding a handler
        /// connects a sink to the COM object, and attached handlers keep receiving callbacks until
        /// they are removed.
        /// </summary>
        public virtual extern event __PTHeader_MouseDownEventHandler MouseDown;
        public virtual extern event __PTHeader_MouseUpEventHandler MouseUp;
        public virtual extern event __PTHeader_MouseMoveEventHandler MouseMove;
        public virtual extern event __PTHeader_KeyDownEventHandler KeyDown;
        public virtual extern event __PTHeader_KeyPressEventHandler KeyPress;
        public virtual extern event __PTHeader_KeyUpEventHandler KeyUp;
        /// <summary>
        /// A handler runs when the COM object fires the matching member of the event source
        /// interface, so each delegate's parameters must match that member's signature.
        /// </summary>
        public virtual extern event __PTHeader_HeaderChangedEventEventHandler HeaderChangedEvent;
        public virtual extern event __PTHeader_FieldFocusChangedEventHandler FieldFocusChanged;
    }
}
