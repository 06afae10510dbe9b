/*
 * Lets .NET code create a COM object registered under the class GUID and drive it through plain
 * method calls. Every method here is extern with InternalCall, so the runtime forwards each call
 * to the COM object and no logic runs on the managed side. All state lives in that object.
 * Properties appear as get_/set_ pairs that share one DispId, with each setter taking its value by
 * ref, and action methods sit beside them. Notifications come back the other way through seven
 * events tied to the __PTIncident source interface.
 */
namespace PTIncidentOCX
{

/// <summary>
/// ComImport plus Guid means `new PTIncidentClass()` asks COM to create the object registered under
/// that class id. If nothing is registered, construction throws a COMException instead of returning
/// an instance. The ComSourceInterfaces string lists source interface names separated and ended by
/// null characters. Here it names only __PTIncident, which is what the events at the bottom of the
/// class bind to.
/// </summary>
[global::System.Runtime.InteropServices.ComImport, 
global::System.Runtime.InteropServices.Guid("1F5451F9-C7E2-490F-B315-780ACFE4F443"), 
global::System.Runtime.InteropServices.TypeLibType(36), 
global::System.Runtime.InteropServices.ClassInterface((short) 0), 
global::System.Runtime.InteropServices.ComSourceInterfaces("PTIncidentOCX.__PTIncident\0\0")]
public class PTIncidentClass : _PTIncident, PTIncident, __PTIncident_Event
{
    /// <summary>
    /// The call takes no arguments and returns nothing, so any effect happens inside the COM
    /// object. If the COM side returns a failure HRESULT, interop turns it into a managed
    /// exception, usually a COMException, and the same holds for every member below.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x60030046)]
    public virtual extern void ConfigureGPS();
    /// <summary>
    /// BStr marshaling converts the returned COM string into a new managed string on each call. Two
    /// reads can therefore give two distinct string instances even when the text is equal.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030043)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_CursorPosition();
    /// <summary>
    /// It shares DispId 0x68030043 with the getter above, which is how COM treats the two as one
    /// property. The ref parameter is marked In and Out, so the value goes to the COM object and
    /// whatever it holds afterward is copied back into the caller's variable. Callers must pass a
    /// variable, never a literal, and should not assume the variable keeps its old value.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030043), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_CursorPosition([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// The setter appears before its getter here. Declaration order varies across this class, and
    /// the two halves are tied by the shared DispId 0x68030042, not by position. CameraDirStyles
    /// values cross the boundary as their underlying integer.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030042)]
    public virtual extern void set_CameraDirectionStyle([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref CameraDirStyles p0);
    /// <summary>
    /// The getter returns the enum exactly as the COM object reports it. A number outside the named
    /// CameraDirStyles members would still arrive as that raw value, since enum marshaling does no
    /// range check.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030042), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern CameraDirStyles get_CameraDirectionStyle();
    /// <summary>
    /// bool in COM interop marshals by default as VARIANT_BOOL, where true travels as -1 and false
    /// as 0. The ref In/Out copy-back applies here as it does for every setter in this class.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030041)]
    public virtual extern void set_DefaultCameraDirIsUpstream([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// Getter for DispId 0x68030041. Its result is converted from VARIANT_BOOL, so any nonzero
    /// value from the COM side reads as true.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030041), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern bool get_DefaultCameraDirIsUpstream();
    /// <summary>
    /// The DebugMode getter comes before its setter, the reverse of the pair above. The shared
    /// DispId 0x68030040 is what links them.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030040), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern bool get_DebugMode();
    /// <summary>
    /// The value is passed by ref In/Out like the other setters, so the caller's bool may be
    /// rewritten after the call returns.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030040)]
    public virtual extern void set_DebugMode([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// FlagEnabled uses DispId 0x6803003E for both accessors. A separate ShowListOnFlag property
    /// sits further down with its own DispId, so the two are set independently.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803003E), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_FlagEnabled([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// Returns the current FlagEnabled state as a VARIANT_BOOL converted to bool.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x6803003E)]
    public virtual extern bool get_FlagEnabled();
    /// <summary>
    /// HelpFile is a BStr string property at DispId 0x68030036. The path text is passed through
    /// unchanged in both directions.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030036)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_HelpFile();
    /// <summary>
    /// Setter for HelpFile, using the same ref In/Out BStr pattern as CursorPosition.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030036), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_HelpFile([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// HelpContextID and HelpContextID2 below are separate 32-bit int properties with adjacent
    /// DispIds, 0x68030035 and 0x68030034. Setting one leaves the other's DispId untouched.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030035)]
    public virtual extern void set_HelpContextID([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref int p0);
    /// <summary>
    /// Returns a plain 32-bit int. Values outside Int32 cannot cross this boundary.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030035), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern int get_HelpContextID();
    /// <summary>
    /// Setter for the second help context id at DispId 0x68030034. It is passed by ref like the
    /// others.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030034)]
    public virtual extern void set_HelpContextID2([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref int p0);
    /// <summary>
    /// Getter matching the setter above through DispId 0x68030034.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030034), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern int get_HelpContextID2();
    /// <summary>
    /// Admin, CodeOrder and Clear take no arguments and return nothing. Their whole effect lies in
    /// the COM object's state or display, and their DispIds run consecutively from 0x6003004E.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6003004E), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void Admin();
    /// <summary>
    /// Parameterless action at DispId 0x6003004F.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6003004F), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void CodeOrder();
    /// <summary>
    /// Parameterless action at DispId 0x60030050.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x60030050), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void Clear();
    /// <summary>
    /// Unlike the property setters, this action takes a named bool, bolPass. It is still ref
    /// In/Out, so the COM side may write a value back into the caller's variable.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x60030051), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void ClickPassFail([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool bolPass);
    /// <summary>
    /// Takes bolChecked by ref. There is also an iMeasuredFromUp property pair further down, but
    /// nothing on the managed side links the two, so any link exists only inside the COM object.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x60030052), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void ClickMeasuredFromUp([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool bolChecked);
    /// <summary>
    /// ClickContinuous, CloseContinuous and NormalizeContinuous are separate calls with no managed
    /// ordering enforced between them. Any required sequence is checked, if at all, by the COM
    /// object.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x60030053), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void ClickContinuous();
    /// <summary>
    /// Both arguments are ref In/Out: sngFootage is a 32-bit float and lngFrame a 32-bit int. The
    /// call can therefore return two values through the caller's variables, and callers should read
    /// them back after it returns instead of reusing what they passed.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x60030054), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void CloseContinuous([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref float sngFootage, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref int lngFrame);
    /// <summary>
    /// Parameterless action at DispId 0x60030055.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x60030055), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void NormalizeContinuous();
    /// <summary>
    /// This is one of two action methods that return a value, the other being Validate. The bool
    /// comes back as a VARIANT_BOOL, and lngDetailID is passed by ref, so the id variable the
    /// caller supplied may be changed by the call.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x60030056), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern bool DeleteIncident([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref int lngDetailID);
    /// <summary>
    /// Enabled sits at DispId 0x68030032, between HelpContextID and iLocation in DispId order.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030032), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_Enabled([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// Getter for Enabled, returning the COM object's current value.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030032), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern bool get_Enabled();
    /// <summary>
    /// iLocation is a 32-bit float, so it keeps about seven significant digits. For example, 0.1 is
    /// stored as roughly 0.100000001, and a reading such as 12345.678 can come back as 12345.677,
    /// because the float step near 12345 is about 0.001.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030031), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern float get_iLocation();
    /// <summary>
    /// The float is passed by ref In/Out. After the call, the caller's variable holds whatever
    /// value the COM side kept.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030031), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_iLocation([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref float p0);
    /// <summary>
    /// iLocationTo has the same float precision limits as iLocation, at its own DispId 0x6803002E.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x6803002E), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern float get_iLocationTo();
    /// <summary>
    /// Setter for iLocationTo. It is ref In/Out, so the caller's float may be overwritten.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803002E)]
    public virtual extern void set_iLocationTo([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref float p0);
    /// <summary>
    /// iMeasuredFromUp is a bool property at DispId 0x6803002D, read as VARIANT_BOOL.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6803002D), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern bool get_iMeasuredFromUp();
    /// <summary>
    /// Setter for iMeasuredFromUp, following the same ref In/Out pattern.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6803002D), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_iMeasuredFromUp([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// Unlike the other accessors, this pair carries no SpecialName attribute, so it is declared as
    /// plain methods rather than as a marked property accessor. It still shares DispId 0x68030033
    /// with set_Connection, and the result is an ADODB.Connection COM interface reference, not a
    /// copied value.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), global::System.Runtime.InteropServices.DispId(0x68030033)]
    public virtual extern ADODB.Connection get_Connection();
    /// <summary>
    /// The parameter is ref without explicit In or Out. For a ref parameter, interop already
    /// defaults to In and Out, so the caller's Connection variable can be replaced by whatever
    /// reference the COM side holds afterward.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), global::System.Runtime.InteropServices.DispId(0x68030033)]
    public virtual extern void set_Connection(ref ADODB.Connection p0);
    /// <summary>
    /// The call takes no arguments. Whatever it does to the connection reference handed over
    /// through set_Connection happens inside the COM object.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x60030058)]
    public virtual extern void ReleaseConnection();
    /// <summary>
    /// SaveVisible is a bool property at DispId 0x6803002C.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x6803002C)]
    public virtual extern void set_SaveVisible([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// Getter for SaveVisible, converted from VARIANT_BOOL.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x6803002C), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern bool get_SaveVisible();
    /// <summary>
    /// iContinuous is a bool. CurrentContinuousMode further down is a separate ContinuousMode enum
    /// property, so the two hold independent values as far as the managed side is concerned.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6803002B), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_iContinuous([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// Getter for iContinuous at DispId 0x6803002B.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6803002B), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern bool get_iContinuous();
    /// <summary>
    /// ReadOnly is a bool property at DispId 0x6803002A. The managed side does not stop setters or
    /// actions from being called while it is true, so any enforcement happens only in the COM
    /// object.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803002A), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_ReadOnly([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// Getter for ReadOnly.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803002A)]
    public virtual extern bool get_ReadOnly();
    /// <summary>
    /// MarshalAs Interface passes the StdFont as a COM interface pointer, not as a value. The ref
    /// In/Out means the caller's font variable may end up pointing to a different font object after
    /// the call.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030027)]
    public virtual extern void set_LabelFont([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] ref stdole.StdFont p0);
    /// <summary>
    /// Returns the StdFont as an interface reference, marshaled the same way as the setter.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030027), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
    public virtual extern stdole.StdFont get_LabelFont();
    /// <summary>
    /// Refresh, Save, Cancel and ShowDefectList are parameterless calls with DispIds scattered
    /// between 0x6003005A and 0x60030064. Each runs only on the COM side.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6003005A), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void Refresh();
    /// <summary>
    /// Save returns nothing, so a failed save reaches the caller only through an exception or
    /// through events such as BeforeSave and AfterSave, if the COM object raises them.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x6003005C)]
    public virtual extern void Save();
    /// <summary>
    /// Parameterless action at DispId 0x6003005D. It is separate from the CancelEvent event and
    /// from CancelEnableStatus at the end of the class.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x6003005D)]
    public virtual extern void Cancel();
    /// <summary>
    /// Parameterless action at DispId 0x60030064.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x60030064)]
    public virtual extern void ShowDefectList();
    /// <summary>
    /// TabOnEnter is a bool property at DispId 0x68030025.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030025), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_TabOnEnter([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// Getter for TabOnEnter.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030025)]
    public virtual extern bool get_TabOnEnter();
    /// <summary>
    /// iTestPass and iTestFail below are two separate bools at DispIds 0x68030024 and 0x68030022.
    /// Nothing here keeps them mutually exclusive, so both can be read as true unless the COM
    /// object prevents it.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030024)]
    public virtual extern void set_iTestPass([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// Getter for iTestPass.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030024), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern bool get_iTestPass();
    /// <summary>
    /// iFrame is a 32-bit int. A separate string property, iFrameID, sits further down alongside a
    /// UseFrameID bool.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030023), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_iFrame([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref int p0);
    /// <summary>
    /// Getter for iFrame at DispId 0x68030023.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030023), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern int get_iFrame();
    /// <summary>
    /// Setter for iTestFail. It is ref In/Out like the others.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030022), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_iTestFail([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// Getter for iTestFail.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030022)]
    public virtual extern bool get_iTestFail();
    /// <summary>
    /// PACPLogicDB is a BStr string at DispId 0x68030020. The text is passed unchanged, and any
    /// parsing of it happens on the COM side.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030020), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_PACPLogicDB([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// Getter for PACPLogicDB, returning a new managed string on each call.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030020), 
global::System.Runtime.CompilerServices.SpecialName]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_PACPLogicDB();
    /// <summary>
    /// FieldSpacingY is a 32-bit int property at DispId 0x6803001E.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803001E)]
    public virtual extern int get_FieldSpacingY();
    /// <summary>
    /// Setter for FieldSpacingY. The int is passed by ref In/Out.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803001E), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_FieldSpacingY([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref int p0);
    /// <summary>
    /// ShowListOnFlag is a bool at DispId 0x6803001D, separate from FlagEnabled.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803001D), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern bool get_ShowListOnFlag();
    /// <summary>
    /// Setter for ShowListOnFlag.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x6803001D), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_ShowListOnFlag([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// DetailID is a 32-bit int. DeleteIncident takes a detail id by ref as its own argument rather
    /// than reading this property.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803001C)]
    public virtual extern int get_DetailID();
    /// <summary>
    /// Setter for DetailID at DispId 0x6803001C.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803001C), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_DetailID([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref int p0);
    /// <summary>
    /// iCameraUpstream is a bool at DispId 0x6803001B. It is distinct from
    /// DefaultCameraDirIsUpstream and CameraDirectionStyle.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803001B), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern bool get_iCameraUpstream();
    /// <summary>
    /// Setter for iCameraUpstream.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6803001B), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_iCameraUpstream([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// VideoHash is a BStr string at DispId 0x6803001A.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803001A)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_VideoHash();
    /// <summary>
    /// Setter for VideoHash. The caller's string variable may be replaced by the COM side's value.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6803001A), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_VideoHash([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// UseFrameID is a bool at DispId 0x68030019. Its neighbor iFrameID holds text, while iFrame
    /// holds an int.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030019), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern bool get_UseFrameID();
    /// <summary>
    /// Setter for UseFrameID.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030019), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_UseFrameID([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// iFrameID is a string, so a frame reference given here is text, unlike the int iFrame.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030017), 
global::System.Runtime.CompilerServices.SpecialName]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iFrameID();
    /// <summary>
    /// Setter for iFrameID, using the ref In/Out BStr pattern.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030017)]
    public virtual extern void set_iFrameID([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// The incident text fields from here down to iPanoramoFrame are all BStr strings with DispIds
    /// descending from 0x68030016. Callers hand over text, and any conversion to numbers happens
    /// inside the COM object.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030016)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iCode();
    /// <summary>
    /// Setter for iCode.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030016), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_iCode([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// iSeverity is carried as a string, not as a number or an enum.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030015), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iSeverity();
    /// <summary>
    /// Setter for iSeverity.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030015), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_iSeverity([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// iPositionFrom and iPositionTo are strings, while iLocation and iLocationTo are floats. The
    /// two pairs are separate properties with separate DispIds.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030014), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_iPositionFrom([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// Getter for iPositionFrom at DispId 0x68030014.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030014), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iPositionFrom();
    /// <summary>
    /// Setter for iPositionTo at DispId 0x68030013.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030013)]
    public virtual extern void set_iPositionTo([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// Getter for iPositionTo.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030013)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iPositionTo();
    /// <summary>
    /// iModifier is a string at DispId 0x68030012.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030012), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iModifier();
    /// <summary>
    /// Setter for iModifier.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030012), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_iModifier([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// iServiceAddress is a string at DispId 0x68030010. DispId 0x68030011 is not used by any
    /// member of this class.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030010)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iServiceAddress();
    /// <summary>
    /// Setter for iServiceAddress.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030010), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_iServiceAddress([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// iJoint is a string at DispId 0x6803000F.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x6803000F), 
global::System.Runtime.CompilerServices.SpecialName]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iJoint();
    /// <summary>
    /// Setter for iJoint.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6803000F), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_iJoint([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// iDimension and iDimension2 are strings, so measurements pass as text. Formatting a double
    /// with the current culture can produce "12,5" instead of "12.5", and the COM side receives
    /// exactly that text.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6803000E), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iDimension();
    /// <summary>
    /// Setter for iDimension.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6803000E), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_iDimension([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// Getter for iDimension2 at DispId 0x6803000D.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803000D)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iDimension2();
    /// <summary>
    /// Setter for iDimension2.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803000D), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_iDimension2([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// iIntrusion is a string at DispId 0x6803000C.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x6803000C), 
global::System.Runtime.CompilerServices.SpecialName]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iIntrusion();
    /// <summary>
    /// Setter for iIntrusion.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x6803000C), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_iIntrusion([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// iPercentage is text, not a number. For example, "25" and "25%" both cross unchanged, and how
    /// they are read is up to the COM object.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803000B), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iPercentage();
    /// <summary>
    /// Setter for iPercentage.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803000B)]
    public virtual extern void set_iPercentage([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// iGroutVolume is also carried as a string, with the same culture caveat on number formatting
    /// as iDimension.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803000A), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iGroutVolume();
    /// <summary>
    /// Setter for iGroutVolume.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x6803000A)]
    public virtual extern void set_iGroutVolume([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// iComment is a string at DispId 0x68030009.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030009), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iComment();
    /// <summary>
    /// Setter for iComment.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030009), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_iComment([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// iPanoramoFrame is a string at DispId 0x68030008, separate from the int iFrame and the string
    /// iFrameID.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030008), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    public virtual extern string get_iPanoramoFrame();
    /// <summary>
    /// Setter for iPanoramoFrame.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030008), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_iPanoramoFrame([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
    /// <summary>
    /// InspectionType is an enum property at DispId 0x68030007. Its value crosses the boundary as
    /// the underlying integer.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030007), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern InspectionType get_InspectionType();
    /// <summary>
    /// Setter for InspectionType, passed by ref In/Out.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030007), 
global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_InspectionType([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref InspectionType p0);
    /// <summary>
    /// InspectionID is a 32-bit int at DispId 0x68030006. It is separate from DetailID.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030006), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern int get_InspectionID();
    /// <summary>
    /// Setter for InspectionID.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030006), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_InspectionID([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref int p0);
    /// <summary>
    /// Metric is a bool at DispId 0x68030004. The float and string measurement properties carry no
    /// unit, so how this flag affects them is decided inside the COM object.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(0x68030004), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern bool get_Metric();
    /// <summary>
    /// Setter for Metric.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030004), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern void set_Metric([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);
    /// <summary>
    /// Validate takes no arguments and returns a VARIANT_BOOL converted to bool. Any reasons for a
    /// false result are not reported through this signature.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x60030066)]
    public virtual extern bool Validate();
    /// <summary>
    /// This routine is public at DispId 0x600300FF like every other member, so a host can call it
    /// directly. What it does runs entirely in the COM object.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x600300FF)]
    public virtual extern void UserControl_Terminate();
    /// <summary>
    /// CurrentContinuousMode is a ContinuousMode enum at DispId 0x68030002, set by ref In/Out.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x68030002), 
global::System.Runtime.CompilerServices.SpecialName]
    public virtual extern void set_CurrentContinuousMode([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref ContinuousMode p0);
    /// <summary>
    /// Getter for CurrentContinuousMode. It returns the raw enum value reported by the COM object.
    /// </summary>
    [global::System.Runtime.CompilerServices.SpecialName, 
global::System.Runtime.InteropServices.DispId(0x68030002), 
global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
    public virtual extern ContinuousMode get_CurrentContinuousMode();
    /// <summary>
    /// Status is passed by ref In/Out, so the COM side can hand a bool back through the caller's
    /// variable.
    /// </summary>
    [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall), 
global::System.Runtime.InteropServices.DispId(0x60030106)]
    public virtual extern void CancelEnableStatus([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool Status);
    /// <summary>
    /// Each event is extern, so adding or removing a handler is routed to the COM object through
    /// the __PTIncident source interface named on the class. Handlers run only when the COM object
    /// raises the matching event.
    /// </summary>
    public virtual extern event __PTIncident_BeforeSaveEventHandler BeforeSave;
    /// <summary>
    /// AfterSave is a separate event from BeforeSave, with its own handler delegate type.
    /// </summary>
    public virtual extern event __PTIncident_AfterSaveEventHandler AfterSave;
    /// <summary>
    /// CancelEvent is an event, distinct from the Cancel method, which the host calls itself.
    /// </summary>
    public virtual extern event __PTIncident_CancelEventHandler CancelEvent;
    /// <summary>
    /// MouseDown and MouseUp are forwarded from the COM object. Their argument shapes come from the
    /// handler delegate types.
    /// </summary>
    public virtual extern event __PTIncident_MouseDownEventHandler MouseDown;
    public virtual extern event __PTIncident_MouseUpEventHandler MouseUp;
    /// <summary>
    /// LogIncident uses its own handler type, __PTIncident_LogIncidentEventHandler, and fires only
    /// when the COM object raises it.
    /// </summary>
    public virtual extern event __PTIncident_LogIncidentEventHandler LogIncident;
    /// <summary>
    /// FieldFocusChanged is the last of the seven events bound to the __PTIncident source
    /// interface.
    /// </summary>
    public virtual extern event __PTIncident_FieldFocusChangedEventHandler FieldFocusChanged;
}
}
