/*
 * Declares managed COM interop types for an incident control and a condition-code object, so .NET
 * code can call into and receive events from them without any managed implementation. __PTIncident
 * describes the event interface the control calls out through, and each delegate below mirrors one
 * of its methods so managed handlers can share its signatures. clsConditionCodeClass is a
 * runtime-callable wrapper bound to its class Guid, and _clsConditionCode lists the same property
 * accessors under the same dispatch IDs. None of these members have bodies, so all behaviour comes
 * from the registered COM component.
 */
namespace PTIncidentOCX
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Dispatch-only interface, so the COM source calls these methods late-bound by the DispId on
    /// each member rather than by vtable slot. Changing a DispId breaks the match with what the
    /// control raises.
    /// </summary>
    [ComImport, TypeLibType((short) 0x1090), Guid("579B8063-2CAE-4E3C-914D-8675E9304C51"), InterfaceType((short) 2)]
    public interface __PTIncident
    {
        /// <summary>
        /// Because bCancel is passed in and out by reference, the value a handler leaves in it is
        /// marshalled back to the caller that raised the event.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        void BeforeSave([In, Out] ref bool bCancel);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        void AfterSave();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        void Cancel();
        /// <summary>
        /// Button, Shift, X and Y are all by-reference, so a handler can change them and the new
        /// values go back to the control. MouseUp below has the same shape.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        void MouseDown([In, Out] ref short Button, [In, Out] ref short Shift, [In, Out] ref float X, [In, Out] ref float Y);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
        void MouseUp([In, Out] ref short Button, [In, Out] ref short Shift, [In, Out] ref float X, [In, Out] ref float Y);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        void LogIncident();
        /// <summary>
        /// The field name crosses as a COM BSTR in both directions, so a handler may replace the
        /// string the caller sees.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(7)]
        void FieldFocusChanged([MarshalAs(UnmanagedType.BStr), In, Out] ref string FieldName);
    }

    /// <summary>
    /// ClassInterfaceType.None means no extra class interface is generated, and callers reach the
    /// object only through the interfaces it lists. Creating an instance activates the COM class
    /// registered under this Guid.
    /// </summary>
    [Guid("0EE88472-5786-458F-897E-F866B37370B9"), ClassInterface(ClassInterfaceType.None), ComImport]
    public class clsConditionCodeClass : _clsConditionCode, clsConditionCode
    {
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030004)]
        public virtual extern void set_ConditionCode([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030004)]
        public virtual extern string get_ConditionCode();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030003)]
        public virtual extern void set_ConditionCodeID([In, Out] ref int p0);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030003)]
        public virtual extern int get_ConditionCodeID();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030002)]
        public virtual extern void set_CategoryColor([In, Out, ComAliasName("stdole.OLE_COLOR")] ref uint p0);
        [return: ComAliasName("stdole.OLE_COLOR")]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030002)]
        public virtual extern uint get_CategoryColor();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030001)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_Category();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030001)]
        public virtual extern void set_Category([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030000)]
        public virtual extern string get_Description();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030000)]
        public virtual extern void set_Description([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
    }

    /// <summary>
    /// Its DispIds and signatures match the class members one for one, so calls through this
    /// interface and through the class reach the same properties.
    /// </summary>
    [Guid("EDE69E84-3E37-4ED0-9560-AF8F08F2E4E6"), TypeLibType((short) 0x10d0), ComImport]
    public interface _clsConditionCode
    {
        [DispId(0x68030004), MethodImpl(MethodImplOptions.InternalCall)]
        void set_ConditionCode([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0x68030004), MethodImpl(MethodImplOptions.InternalCall)]
        string get_ConditionCode();
        [DispId(0x68030003), MethodImpl(MethodImplOptions.InternalCall)]
        void set_ConditionCodeID([In, Out] ref int p0);
        [DispId(0x68030003), MethodImpl(MethodImplOptions.InternalCall)]
        int get_ConditionCodeID();
        [DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall)]
        void set_CategoryColor([ComAliasName("stdole.OLE_COLOR"), In, Out] ref uint p0);
        [return: ComAliasName("stdole.OLE_COLOR")]
        [DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall)]
        uint get_CategoryColor();
        [DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_Category();
        [DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall)]
        void set_Category([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        [DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_Description();
        [DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall)]
        void set_Description([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
    }

    /// <summary>
    /// The delegates are hidden from COM export, and each signature repeats the matching
    /// __PTIncident method, including its by-reference parameters.
    /// </summary>
    [ComVisible(false)]
    public delegate void __PTIncident_AfterSaveEventHandler();

    /// <summary>
    /// A handler that assigns bCancel changes the value the caller reads once the event returns.
    /// </summary>
    [ComVisible(false)]
    public delegate void __PTIncident_BeforeSaveEventHandler([In, Out] ref bool bCancel);

    [ComVisible(false)]
    public delegate void __PTIncident_CancelEventHandler();

    [ComVisible(false)]
    public delegate void __PTIncident_FieldFocusChangedEventHandler([MarshalAs(UnmanagedType.BStr), In, Out] ref string FieldName);

    [ComVisible(false)]
    public delegate void __PTIncident_LogIncidentEventHandler();

    /// <summary>
    /// The four by-reference values follow the MouseDown event's order: Button, Shift, X, Y.
    /// </summary>
    [ComVisible(false)]
    public delegate void __PTIncident_MouseDownEventHandler([In, Out] ref short Button, [In, Out] ref short Shift, [In, Out] ref float X, [In, Out] ref float Y);

    [ComVisible(false)]
    public delegate void __PTIncident_MouseUpEventHandler([In, Out] ref short Button, [In, Out] ref short Shift, [In, Out] ref float X, [In, Out] ref float Y);
}
