/*
 * Declares the managed view of a COM interface so .NET code can drive a header component through
 * COM interop. The runtime builds every call from these signatures, so no member has a managed
 * body. Most values appear as explicit get_/set_ method pairs that share one DispId, and many of
 * the setters take their argument by reference. The interface has no InterfaceType attribute, so
 * the runtime treats it as dual and binds early-bound calls by vtable slot. For that reason, the
 * order of the declarations below must stay in step with the component's type library.
 */
namespace PTHeaderOCX {
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The Guid is the interface ID the runtime asks for when a COM object is cast to this type,
    /// and that cast fails if the Guid changes. TypeLibType 16 is TypeLibTypeFlags.FHidden, which
    /// hides the interface from type browsers without changing how calls bind.
    /// </summary>
    [GuidAttribute("963B4353-296D-4D49-A90B-8752449D76B7")]
    [ComImportAttribute()]
    [TypeLibTypeAttribute(((short)(16)))]
    public interface PTHeader___v0 {
        
        /// <summary>
        /// InternalCall on a ComImport interface means the COM object supplies the body. Late-bound
        /// callers find the member by its DispId through IDispatch, while early-bound calls use the
        /// vtable slot given by this declaration's position.
        /// </summary>
        [DispIdAttribute(1610809374)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DemoFill();
        
        /// <summary>
        /// The setter is declared before its getter here, and each declaration takes the next
        /// vtable slot, so swapping the two would route calls to the wrong function. The argument
        /// is [In, Out] by reference, so the caller must pass a variable, and the component may
        /// write a value back into it.
        /// </summary>
        [DispIdAttribute(1745027101)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_InspectionType([In()] [System.Runtime.InteropServices.Out()] ref PTHeaderOCX.enuInspectionType p0);
        
        /// <summary>
        /// Shares its DispId with set_InspectionType above, so through IDispatch the two act as the
        /// get and put of one property.
        /// </summary>
        [DispIdAttribute(1745027101)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        PTHeaderOCX.enuInspectionType get_InspectionType();
        
        /// <summary>
        /// In COM interop methods a bool is marshaled as a VARIANT_BOOL, so the component's true
        /// arrives as -1 and is turned back into a managed true. Here the getter comes before the
        /// setter, which is the reverse of InspectionType.
        /// </summary>
        [DispIdAttribute(1745027100)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        bool get_GradingEnabled();
        
        /// <summary>
        /// As with the other explicit setters, the bool is passed by reference, and any value the
        /// component leaves in it is copied back to the caller's variable.
        /// </summary>
        [DispIdAttribute(1745027100)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_GradingEnabled([In()] [System.Runtime.InteropServices.Out()] ref bool p0);
        
        /// <summary>
        /// The returned BSTR is copied into a managed string, and the runtime then frees the
        /// unmanaged copy.
        /// </summary>
        [DispIdAttribute(1745027099)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_DiscNumber();
        
        /// <summary>
        /// With [In, Out] and BStr, the runtime passes a pointer to a BSTR and copies back whatever
        /// string the component leaves there after the call. A null managed string crosses as a
        /// null BSTR.
        /// </summary>
        [DispIdAttribute(1745027099)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_DiscNumber([In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
        
        /// <summary>
        /// The connection is marshaled as a COM interface pointer held by reference, so the caller
        /// must hold it in a variable of type ADODB.Connection.
        /// </summary>
        [DispIdAttribute(1745027098)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_ConnData([In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref ADODB.Connection p0);
        
        /// <summary>
        /// Returns the connection as an interface, wrapped for managed use by a runtime callable
        /// wrapper.
        /// </summary>
        [DispIdAttribute(1745027098)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ADODB.Connection get_ConnData();
        
        /// <summary>
        /// A failing HRESULT from any call through this interface surfaces in managed code as an
        /// exception, since no member is marked PreserveSig. This applies to methods like this one
        /// that take and return nothing.
        /// </summary>
        [DispIdAttribute(1610809375)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RefreshBoxes();
        
        /// <summary>
        /// Takes no arguments, so whatever the component does on this call depends only on its own
        /// state, such as the connection given through set_ConnData.
        /// </summary>
        [DispIdAttribute(1610809376)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ReleaseConnection();
        
        /// <summary>
        /// The setter again precedes its getter; this pair and the date and time pairs below all
        /// keep that set-then-get order.
        /// </summary>
        [DispIdAttribute(1745027097)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_FieldValuesDB([In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
        
        [DispIdAttribute(1745027097)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_FieldValuesDB();
        
        /// <summary>
        /// Method DispIds run in a separate sequence from property DispIds. They only have to match
        /// what the component reports through IDispatch, not the declaration order.
        /// </summary>
        [DispIdAttribute(1610809377)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RefreshFieldValues();
        
        /// <summary>
        /// Takes the value as a BSTR by reference, like the other string setters.
        /// </summary>
        [DispIdAttribute(1745027096)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_CurrentDateField([In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
        
        [DispIdAttribute(1745027096)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_CurrentDateField();
        
        /// <summary>
        /// Same set-then-get layout as CurrentDateField. Both the setter's string and the getter's
        /// result are BSTRs.
        /// </summary>
        [DispIdAttribute(1745027095)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_DateFormat([In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
        
        [DispIdAttribute(1745027095)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_DateFormat();
        
        /// <summary>
        /// Set-then-get pair for CurrentTimeField, marshaled like the date pair above it.
        /// </summary>
        [DispIdAttribute(1745027094)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_CurrentTimeField([In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
        
        [DispIdAttribute(1745027094)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_CurrentTimeField();
        
        /// <summary>
        /// Set-then-get pair for TimeFormat, marshaled like DateFormat.
        /// </summary>
        [DispIdAttribute(1745027093)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_TimeFormat([In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
        
        [DispIdAttribute(1745027093)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_TimeFormat();
        
        /// <summary>
        /// Exposed on the interface like any other method, so a managed caller can invoke it
        /// directly. It takes and returns nothing.
        /// </summary>
        [DispIdAttribute(1610809402)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void UserControl_Terminate();
        
        /// <summary>
        /// Unlike the pairs just above, this pair is get-then-set, and the slots must stay in that
        /// order.
        /// </summary>
        [DispIdAttribute(1745027092)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        bool get_AutoValidate();
        
        [DispIdAttribute(1745027092)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_AutoValidate([In()] [System.Runtime.InteropServices.Out()] ref bool p0);
        
        /// <summary>
        /// Declared as a C# property, so the compiler emits get_Columns and then set_Columns, each
        /// taking a vtable slot in that order. Unlike the explicit set_ methods, the set accessor
        /// receives its value by value rather than by reference.
        /// </summary>
        [DispIdAttribute(1745027091)]
        int Columns {
            [DispIdAttribute(1745027091)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027091)]
            [param: In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// TypeLibFunc 1024 is TypeLibFuncFlags.FNonBrowsable. It hides DBPath from property
        /// browsers, but the property can still be called normally.
        /// </summary>
        [DispIdAttribute(1745027090)]
        string DBPath {
            [TypeLibFuncAttribute(((short)(1024)))]
            [DispIdAttribute(1745027090)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [TypeLibFuncAttribute(((short)(1024)))]
            [DispIdAttribute(1745027090)]
            [param: In()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Returns a clsRun interface and is marked non-browsable, like DBPath.
        /// </summary>
        [DispIdAttribute(1745027089)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [TypeLibFuncAttribute(((short)(1024)))]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        clsRun get_Runs();
        
        /// <summary>
        /// The setter takes an object marshaled as a VARIANT and passed by value, so any object is
        /// accepted at compile time and the component sees its actual type only at run time. The
        /// getter, by contrast, returns a typed clsRun.
        /// </summary>
        [DispIdAttribute(1745027089)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [TypeLibFuncAttribute(((short)(1024)))]
        void set_Runs([In()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object p0);
        
        /// <summary>
        /// Both run IDs are optional, passed by reference, and default to -1, and bolForceSave is
        /// optional by value with a default of false. A late-bound caller that omits all three
        /// therefore sends -1, false and -1, and the component may write new IDs back into the two
        /// ref variables. The bool result comes back as a VARIANT_BOOL.
        /// </summary>
        [DispIdAttribute(1610809406)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool SaveData([In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.DefaultParameterValue(-1)] ref int lngRunID, [System.Runtime.InteropServices.OptionalAttribute()] [DefaultParameterValueAttribute(false)] [In()] bool bolForceSave, [In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.DefaultParameterValue(-1)] ref int lngMHRunMHID);
        
        /// <summary>
        /// Set-then-get pair for SortOrder, both sides carried as BSTRs.
        /// </summary>
        [DispIdAttribute(1745027088)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_SortOrder([In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
        
        [DispIdAttribute(1745027088)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_SortOrder();
        
        /// <summary>
        /// Takes no arguments and returns a bool, so any change it makes is visible only through
        /// the component's own state, such as get_SortOrder.
        /// </summary>
        [DispIdAttribute(1610809407)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool ChangeSortOrder();
        
        /// <summary>
        /// The default written as bolReset = false makes the compiler emit the same Optional and
        /// default-value metadata that SaveData spells out with attributes. lngRunID is [In, Out]
        /// by reference, so the component can hand back a run ID in the caller's variable.
        /// </summary>
        [DispIdAttribute(1610809408)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool GetData([In()] [System.Runtime.InteropServices.Out()] ref int lngRunID, [In()] bool bolReset = false);
        
        /// <summary>
        /// Both accessors carry the same DispId and take separate vtable slots, getter first.
        /// </summary>
        [DispIdAttribute(1745027087)]
        bool ReadOnly {
            [DispIdAttribute(1745027087)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027087)]
            [param: In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Has only a getter, so it takes exactly one vtable slot. Adding a setter would shift
        /// every later member onto the wrong slot.
        /// </summary>
        [DispIdAttribute(1745027086)]
        bool HeaderChanged {
            [DispIdAttribute(1745027086)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
        
        /// <summary>
        /// Stands alongside the Font property, using its own DispId rather than the font's.
        /// </summary>
        [DispIdAttribute(1745027085)]
        bool FontBold {
            [DispIdAttribute(1745027085)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027085)]
            [param: System.Runtime.InteropServices.In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// DispId -512 is the standard DISPID_FONT, so hosts that look up the stock font property
        /// by that ID find this one. The value crosses as a stdole.StdFont interface pointer.
        /// </summary>
        [DispIdAttribute(-512)]
        stdole.StdFont Font {
            [DispIdAttribute(-512)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(-512)]
            [param: In()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// A float is marshaled as a 4-byte single in both directions.
        /// </summary>
        [DispIdAttribute(1745027084)]
        float FontSize {
            [DispIdAttribute(1745027084)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027084)]
            [param: System.Runtime.InteropServices.In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// bolShowMessage is optional, passed by reference, and defaults to true, so a call that
        /// omits it runs as if true had been passed. The result is a VARIANT_BOOL turned into a
        /// managed bool.
        /// </summary>
        [DispIdAttribute(1610809411)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool Validate([In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.DefaultParameterValue(true)] ref bool bolShowMessage);
        
        /// <summary>
        /// Non-browsable like DBPath. The string travels as a BSTR in both accessors.
        /// </summary>
        [DispIdAttribute(1745027083)]
        string RunNumber {
            [TypeLibFuncAttribute(((short)(1024)))]
            [DispIdAttribute(1745027083)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [TypeLibFuncAttribute(((short)(1024)))]
            [DispIdAttribute(1745027083)]
            [param: In()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Plain browsable string property with BSTR marshaling on both sides.
        /// </summary>
        [DispIdAttribute(1745027082)]
        string GISMap {
            [DispIdAttribute(1745027082)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027082)]
            [param: In()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Set-then-get again, with the bool passed by reference and marshaled as a VARIANT_BOOL.
        /// </summary>
        [DispIdAttribute(1745027081)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_IsImperial([In()] [System.Runtime.InteropServices.Out()] ref bool p0);
        
        [DispIdAttribute(1745027081)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        bool get_IsImperial();
        
        /// <summary>
        /// String property marshaled as a BSTR, with the getter's slot first.
        /// </summary>
        [DispIdAttribute(1745027080)]
        string MPEGPath {
            [DispIdAttribute(1745027080)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027080)]
            [param: In()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Declared like MPEGPath, with a getter then a setter.
        /// </summary>
        [DispIdAttribute(1745027079)]
        string EndFrame {
            [DispIdAttribute(1745027079)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027079)]
            [param: In()]
            [param: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// The value is an enum type from the VSViewPort8Lib interop library, so it crosses as that
        /// enum's underlying integer.
        /// </summary>
        [DispIdAttribute(1745027078)]
        VSViewPort8Lib.BorderStyleSettings BorderStyle {
            [DispIdAttribute(1745027078)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027078)]
            [param: System.Runtime.InteropServices.In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Marshaled the same way as BorderStyle, as the enum's underlying integer.
        /// </summary>
        [DispIdAttribute(1745027077)]
        VSViewPort8Lib.AppearanceSettings Appearance {
            [DispIdAttribute(1745027077)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027077)]
            [param: System.Runtime.InteropServices.In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// A double is marshaled as an 8-byte floating value, and no range is enforced on the
        /// managed side.
        /// </summary>
        [DispIdAttribute(1745027076)]
        double LargeChangeHorz {
            [DispIdAttribute(1745027076)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027076)]
            [param: System.Runtime.InteropServices.In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Vertical counterpart of LargeChangeHorz, with the same double marshaling.
        /// </summary>
        [DispIdAttribute(1745027075)]
        double LargeChangeVert {
            [DispIdAttribute(1745027075)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027075)]
            [param: System.Runtime.InteropServices.In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Same layout and double marshaling as the LargeChange properties.
        /// </summary>
        [DispIdAttribute(1745027074)]
        double SmallChangeHorz {
            [DispIdAttribute(1745027074)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027074)]
            [param: System.Runtime.InteropServices.In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Vertical counterpart of SmallChangeHorz.
        /// </summary>
        [DispIdAttribute(1745027073)]
        double SmallChangeVert {
            [DispIdAttribute(1745027073)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027073)]
            [param: System.Runtime.InteropServices.In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Bool property whose accessors marshal as VARIANT_BOOL, getter slot first.
        /// </summary>
        [DispIdAttribute(1745027072)]
        bool EmptyBoxes {
            [DispIdAttribute(1745027072)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [DispIdAttribute(1745027072)]
            [param: System.Runtime.InteropServices.In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// These last members carry higher DispIds than those above them, but vtable slots come
        /// from declaration position, so they still occupy the final slots. DispIds matter only to
        /// IDispatch lookups.
        /// </summary>
        [DispIdAttribute(1745027141)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        int get_MACPInspectionLevel();
        
        /// <summary>
        /// The int is passed by reference, so the component may write back into the caller's
        /// variable.
        /// </summary>
        [DispIdAttribute(1745027141)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_MACPInspectionLevel([In()] [System.Runtime.InteropServices.Out()] ref int p0);
        
        /// <summary>
        /// Get-then-set pair, and the final two slots of the interface.
        /// </summary>
        [DispIdAttribute(1745027140)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        bool get_SkipFocusonValidate();
        
        [DispIdAttribute(1745027140)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_SkipFocusonValidate([In()] [System.Runtime.InteropServices.Out()] ref bool p0);
    }
}
