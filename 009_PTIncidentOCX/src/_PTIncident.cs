/*
 * Declares the COM interface that managed code uses to drive an incident-entry control object.
 * Each property appears as a get_ and set_ method pair that share one DispId, and each action is a
 * plain method. Every call crosses into the COM object through runtime interop, so all property
 * state lives in that object and not in managed fields. Setters and the action methods that take
 * parameters pass their arguments by [In, Out] ref, so callers must supply variables, and the
 * control may write new values back into them. A failing HRESULT reaches the caller as an
 * exception, not as a return code.
 */
namespace PTIncidentOCX
{
   using System.Runtime.InteropServices;
   
   
   /// <summary>
   /// The GUID is the interface ID that the runtime sends to QueryInterface when a control object
   /// is cast to this type. It must match the ID the control registers, or the cast throws
   /// InvalidCastException. With ComImport and no InterfaceType attribute, the interface is treated
   /// as dual, so calls bind to vtable slots in declaration order. Reordering, inserting or
   /// deleting any member shifts every later slot, and later calls would then land on the wrong
   /// method.
   /// </summary>
   [System.Runtime.InteropServices.GuidAttribute("BBC45A18-4329-47EC-B697-377E12508DCB")]
   [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
   [System.Runtime.InteropServices.ComImport()]
   [System.Runtime.InteropServices.ComConversionLossAttribute()]
   public interface _PTIncident
   {
      
      /// <summary>
      /// InternalCall means the runtime supplies the body by forwarding the call to the COM object,
      /// so there is no managed implementation to step into. Because the interface does not set
      /// PreserveSig, a failing HRESULT from this or any other member is turned into an exception,
      /// usually a COMException.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809414)]
      void ConfigureGPS();
      
      /// <summary>
      /// SpecialName and the get_ prefix mark this as the read half of CursorPosition, but C# does
      /// not fold the pair into a property, so callers write get_CursorPosition(). The marshaler
      /// copies the returned BSTR into a managed string and frees the BSTR, so the caller holds
      /// only the managed copy.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027139)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_CursorPosition();
      
      /// <summary>
      /// This setter shares DispId 1745027139 with the getter above, and that shared DispId is how
      /// late-bound callers see a single CursorPosition property. The value goes by ref, so a
      /// literal can't be passed. For example, with string pos = current; set_CursorPosition(ref
      /// pos); the variable pos afterwards holds whatever string the control left in the BSTR. A
      /// null string crosses as a null BSTR.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027139)]
      void set_CursorPosition([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// An enum marshals as its underlying integer value, so a cast value with no named
      /// CameraDirStyles member still goes through unchanged, and only the control decides what to
      /// do with it. This setter is declared before its getter, and that order fixes both vtable
      /// slots.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027138)]
      void set_CameraDirectionStyle([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref CameraDirStyles p0);
      
      /// <summary>
      /// The style comes back as a bare integer wrapped in the enum type, so a value with no named
      /// member is possible, and a switch over it needs a default branch.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027138)]
      CameraDirStyles get_CameraDirectionStyle();
      
      /// <summary>
      /// In a COM interface method, a managed bool marshals by default as VARIANT_BOOL. So true
      /// travels as -1 and false as 0, and any nonzero value the control writes back is read as
      /// true.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027137)]
      void set_DefaultCameraDirIsUpstream([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// This getter is paired with the setter above through DispId 1745027137. Here the getter
      /// follows the setter, while for DebugMode below the getter comes first. Only the declared
      /// position, not the name, decides which slot is called.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027137)]
      bool get_DefaultCameraDirIsUpstream();
      
      /// <summary>
      /// Reading takes no argument, so unlike the setter it can be called without creating a local
      /// variable.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027136)]
      bool get_DebugMode();
      
      /// <summary>
      /// Example: bool on = true; set_DebugMode(ref on); sends -1 to the control, which may
      /// overwrite on before the call returns. Re-read the variable if the caller keeps using it.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027136)]
      void set_DebugMode([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// DispId 1745027134 follows DebugMode's 1745027136, so 1745027135 is not used by any member
      /// here. DispIds need not be contiguous, but each must stay exactly as the control defines
      /// it, because late-bound callers dispatch by number.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027134)]
      void set_FlagEnabled([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// Read and write share DispId 1745027134, so a late-bound lookup of FlagEnabled resolves to
      /// this pair.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027134)]
      bool get_FlagEnabled();
      
      /// <summary>
      /// The help file path comes back as a BSTR and is copied into a new managed string on each
      /// call. Comparing two results therefore means comparing values, not references.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027126)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_HelpFile();
      
      /// <summary>
      /// The DispId jumps from 1745027134 down to 1745027126, leaving a gap of unused numbers. The
      /// string goes in by ref as a BSTR, and the control may rewrite it in place.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027126)]
      void set_HelpFile([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// int maps to a 32-bit COM integer, so any value from -2147483648 to 2147483647 passes
      /// through unchanged. No range check happens on the managed side.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027125)]
      void set_HelpContextID([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);
      
      /// <summary>
      /// This getter returns the 32-bit value paired with set_HelpContextID through DispId
      /// 1745027125.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027125)]
      int get_HelpContextID();
      
      /// <summary>
      /// HelpContextID2 is a separate property with its own DispId, 1745027124, one below
      /// HelpContextID's 1745027125. Setting one does not go through the other's accessor.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027124)]
      void set_HelpContextID2([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);
      
      /// <summary>
      /// This getter reads the second context ID as a 32-bit int and uses the same DispId as its
      /// setter.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027124)]
      int get_HelpContextID2();
      
      /// <summary>
      /// Admin takes no arguments and returns nothing, so its only visible effects are later
      /// property values or an exception if the control fails. Action methods carry DispIds in the
      /// 1610809xxx range, while property accessors use 1745027xxx.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809422)]
      void Admin();
      
      /// <summary>
      /// CodeOrder has DispId 1610809423, the number after Admin's 1610809422. Its vtable slot
      /// still comes from its position after Admin, not from that number.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809423)]
      void CodeOrder();
      
      /// <summary>
      /// Clear takes no input, so nothing tells the caller what was cleared. Any state change can
      /// only be seen by reading properties afterwards.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809424)]
      void Clear();
      
      /// <summary>
      /// The flag goes by [In, Out] ref like the property setters, so pass a local bool. The
      /// control receives a VARIANT_BOOL and may change the variable before returning.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809425)]
      void ClickPassFail([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool bolPass);
      
      /// <summary>
      /// As with ClickPassFail, bolChecked must be a variable. Whatever bool it holds after the
      /// call is what the control wrote back, so don't assume it keeps the value passed in.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809426)]
      void ClickMeasuredFromUp([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool bolChecked);
      
      /// <summary>
      /// ClickContinuous is a parameterless action, DispId 1610809427, declared just before
      /// CloseContinuous.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809427)]
      void ClickContinuous();
      
      /// <summary>
      /// Both arguments are in-out, so both need variables, and either may hold a value written by
      /// the control afterwards. The float is single precision, so a footage of 1234.56 arrives as
      /// 1234.56005859375. The int carries a 32-bit frame number.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809428)]
      void CloseContinuous([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref float sngFootage, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int lngFrame);
      
      /// <summary>
      /// NormalizeContinuous takes no arguments, so any adjustment it makes appears only through
      /// later property reads.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809429)]
      void NormalizeContinuous();
      
      /// <summary>
      /// Unlike the other actions, this returns a bool marshaled from VARIANT_BOOL, so any nonzero
      /// result reads as true. The detail ID goes by ref and may be rewritten. Because PreserveSig
      /// is not set, a failing HRESULT still throws instead of returning false.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809430)]
      bool DeleteIncident([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int lngDetailID);
      
      /// <summary>
      /// Enabled uses DispId 1745027122, which skips 1745027123; that number belongs to the
      /// Connection accessors declared further down.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027122)]
      void set_Enabled([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// This getter reads the Enabled flag, which crosses as a VARIANT_BOOL and converts to a
      /// managed bool.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027122)]
      bool get_Enabled();
      
      /// <summary>
      /// The location is a 4-byte float, so it keeps about seven significant digits. For example, a
      /// stored 1234.56 reads back as 1234.56005859375, and a comparison with a double literal
      /// needs a tolerance.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027121)]
      float get_iLocation();
      
      /// <summary>
      /// The float goes by ref, so pass a float variable. A double must be narrowed with an
      /// explicit cast first, which can round the value.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027121)]
      void set_iLocation([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref float p0);
      
      /// <summary>
      /// iLocationTo has DispId 1745027118, so 1745027119 and 1745027120 are not used between it
      /// and iLocation's 1745027121.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027118)]
      float get_iLocationTo();
      
      /// <summary>
      /// Like set_iLocation, this takes a single-precision variable by ref, and the control may
      /// write a different value back into it.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027118)]
      void set_iLocationTo([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref float p0);
      
      /// <summary>
      /// This getter reads the iMeasuredFromUp flag as a VARIANT_BOOL converted to bool, under the
      /// same DispId as its setter.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027117)]
      bool get_iMeasuredFromUp();
      
      /// <summary>
      /// Pass a bool variable; after the call it holds whatever the control left there.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027117)]
      void set_iMeasuredFromUp([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// The ADODB connection to the inspection's data file, which the host hands in and later closes;
      /// ReleaseConnection lets go of it. (An object property: its declaration was lost in conversion.)
      /// </summary>
      [System.Runtime.InteropServices.DispIdAttribute(1745027123)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
      ADODB.Connection get_Connection();
      /// <summary>
      /// The connection crosses as a COM interface pointer, and a null reference crosses as a null
      /// pointer. These accessors use DispId 1745027123 even though they are declared after members
      /// with lower numbers, which shows that vtable order follows declaration order, not DispId
      /// order.
      /// </summary>
      [System.Runtime.InteropServices.DispIdAttribute(1745027123)]
      void set_Connection([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref ADODB.Connection p0);
      /// <summary>
      /// ReleaseConnection takes no argument, so it can be called without building the variable
      /// that set_Connection's ref parameter needs.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809432)]
      void ReleaseConnection();
      
      /// <summary>
      /// SaveVisible starts a run of properties whose DispIds go down by one per property, from
      /// 1745027116 through 1745027114.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027116)]
      void set_SaveVisible([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// This getter reads SaveVisible back as a bool; only a zero VARIANT_BOOL reads as false.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027116)]
      bool get_SaveVisible();
      
      /// <summary>
      /// iContinuous has DispId 1745027115. The flag goes by ref and may be changed by the control
      /// during the call.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027115)]
      void set_iContinuous([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// This getter reads iContinuous; any nonzero VARIANT_BOOL from the control reads as true.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027115)]
      bool get_iContinuous();
      
      /// <summary>
      /// ReadOnly has DispId 1745027114. As with the other setters, a bool literal can't be passed;
      /// pass a variable.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027114)]
      void set_ReadOnly([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// This getter reads the ReadOnly flag back as a bool.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027114)]
      bool get_ReadOnly();
      
      /// <summary>
      /// The font crosses as a COM interface pointer of type stdole.StdFont, under DispId
      /// 1745027111. A System.Drawing.Font can't be passed directly.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027111)]
      void set_LabelFont([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref stdole.StdFont p0);
      
      /// <summary>
      /// The font comes back as an interface pointer wrapped for managed use. Read its members
      /// through the stdole.StdFont interface.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027111)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
      stdole.StdFont get_LabelFont();
      
      /// <summary>
      /// Refresh has DispId 1610809434, so 1610809433 is not used between it and
      /// ReleaseConnection's 1610809432.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809434)]
      void Refresh();
      
      /// <summary>
      /// Save is parameterless and returns nothing, so a failed save can only show up as an
      /// exception from a failing HRESULT or through later property reads.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809436)]
      void Save();
      
      /// <summary>
      /// Cancel has DispId 1610809437, immediately after Save's 1610809436, and is declared
      /// directly after Save.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809437)]
      void Cancel();
      
      /// <summary>
      /// ShowDefectList has DispId 1610809444, which leaves 1610809438 to 1610809443 unused by this
      /// interface.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809444)]
      void ShowDefectList();
      
      /// <summary>
      /// TabOnEnter has DispId 1745027109. The flag is passed by [In, Out] ref and marshaled as
      /// VARIANT_BOOL.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027109)]
      void set_TabOnEnter([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// This getter reads the TabOnEnter flag as a managed bool.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027109)]
      bool get_TabOnEnter();
      
      /// <summary>
      /// iTestPass and iTestFail are two independent properties with DispIds 1745027108 and
      /// 1745027106, not a single enum. Reading one does not read the other.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027108)]
      void set_iTestPass([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// This getter reads iTestPass under the same DispId as its setter.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027108)]
      bool get_iTestPass();
      
      /// <summary>
      /// The frame is a 32-bit int passed by ref, so frame numbers above 2147483647 can't be
      /// represented.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027107)]
      void set_iFrame([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);
      
      /// <summary>
      /// This getter reads iFrame as a 32-bit int, under DispId 1745027107.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027107)]
      int get_iFrame();
      
      /// <summary>
      /// iTestFail uses DispId 1745027106; the separate ClickPassFail method takes one bolPass
      /// flag.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027106)]
      void set_iTestFail([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// This getter reads iTestFail back as a bool.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027106)]
      bool get_iTestFail();
      
      /// <summary>
      /// The string crosses as a BSTR by ref, under DispId 1745027104, which skips 1745027105.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027104)]
      void set_PACPLogicDB([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// The getter returns a new managed copy of the PACPLogicDB string on each call.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027104)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_PACPLogicDB();
      
      /// <summary>
      /// FieldSpacingY is a 32-bit int, so negative values pass the marshaler unchanged and any
      /// range rule is left to the control.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027102)]
      int get_FieldSpacingY();
      
      /// <summary>
      /// Pass an int variable; the control may adjust it in place before returning.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027102)]
      void set_FieldSpacingY([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);
      
      /// <summary>
      /// ShowListOnFlag has DispId 1745027101. As with FieldSpacingY above, the getter is declared
      /// before the setter here.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027101)]
      bool get_ShowListOnFlag();
      
      /// <summary>
      /// The bool goes in by ref as VARIANT_BOOL, so the caller's variable may come back changed.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027101)]
      void set_ShowListOnFlag([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// DetailID is a 32-bit int under DispId 1745027100, and DeleteIncident takes an int detail
      /// ID by ref as well.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027100)]
      int get_DetailID();
      
      /// <summary>
      /// Pass an int variable. After the call, it holds whatever ID the control left there.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027100)]
      void set_DetailID([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);
      
      /// <summary>
      /// iCameraUpstream is a bool property separate from DefaultCameraDirIsUpstream; the two have
      /// different DispIds, 1745027099 and 1745027137.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027099)]
      bool get_iCameraUpstream();
      
      /// <summary>
      /// This setter writes iCameraUpstream by ref and converts the bool to VARIANT_BOOL on the way
      /// in.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027099)]
      void set_iCameraUpstream([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// The value comes back as a BSTR copied into a managed string, so its format is whatever the
      /// control produces.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027098)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_VideoHash();
      
      /// <summary>
      /// A null string crosses as a null BSTR, and what the control does with it is up to the
      /// control.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027098)]
      void set_VideoHash([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// UseFrameID is a bool under DispId 1745027097; iFrameID, a separate string property,
      /// follows further down.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027097)]
      bool get_UseFrameID();
      
      /// <summary>
      /// Pass a bool variable by ref; the control may overwrite it.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027097)]
      void set_UseFrameID([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// iFrameID is a string, while iFrame is a 32-bit int under a different DispId, so the two
      /// are separate values and neither converts to the other here.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027095)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iFrameID();
      
      /// <summary>
      /// iFrameID has DispId 1745027095, leaving 1745027096 unused between it and UseFrameID.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027095)]
      void set_iFrameID([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// From iCode through iPanoramoFrame, the string properties come in pairs under consecutive
      /// DispIds, 1745027094 down to 1745027080, except that 1745027089 is not used.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027094)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iCode();
      
      /// <summary>
      /// The code string goes by ref as a BSTR and may come back rewritten by the control.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027094)]
      void set_iCode([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// iSeverity is a string, not a number, so any numeric comparison first needs a parse of
      /// whatever text the control returns.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027093)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iSeverity();
      
      /// <summary>
      /// This setter sends the severity as a BSTR under DispId 1745027093.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027093)]
      void set_iSeverity([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// iPositionFrom is a string, while iLocation is a float, so the two are read and written
      /// through different types and DispIds.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027092)]
      void set_iPositionFrom([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// The getter copies the iPositionFrom BSTR into a new managed string on each call.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027092)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iPositionFrom();
      
      /// <summary>
      /// iPositionTo mirrors iPositionFrom under DispId 1745027091 and is also passed as a BSTR by
      /// ref.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027091)]
      void set_iPositionTo([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// This getter returns the iPositionTo string; a null BSTR would come back as a null managed
      /// string.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027091)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iPositionTo();
      
      /// <summary>
      /// iModifier has DispId 1745027090, and the getter is declared before the setter.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027090)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iModifier();
      
      /// <summary>
      /// The string goes by ref, so pass a variable that can take a value written back by the
      /// control.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027090)]
      void set_iModifier([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// iServiceAddress has DispId 1745027088, so 1745027089 is skipped after iModifier.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027088)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iServiceAddress();
      
      /// <summary>
      /// This setter sends iServiceAddress as a BSTR by ref.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027088)]
      void set_iServiceAddress([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// iJoint is a string property under DispId 1745027087.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027087)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iJoint();
      
      /// <summary>
      /// Pass a string variable, which may be rewritten by the control.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027087)]
      void set_iJoint([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// iDimension is returned as text, so any unit or number format is the control's own.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027086)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iDimension();
      
      /// <summary>
      /// The string crosses as a BSTR; reading back through get_iDimension returns a fresh managed
      /// copy.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027086)]
      void set_iDimension([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// iDimension2 is a separate property under DispId 1745027085, next to iDimension's
      /// 1745027086.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027085)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iDimension2();
      
      /// <summary>
      /// This setter writes iDimension2 by ref as a BSTR.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027085)]
      void set_iDimension2([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// iIntrusion is declared as a BSTR, not a number, so converting it to a numeric value is the
      /// caller's job.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027084)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iIntrusion();
      
      /// <summary>
      /// Pass a string variable for iIntrusion; it may be changed during the call.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027084)]
      void set_iIntrusion([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// iPercentage is a string, so a value such as 25 arrives as text, and parsing it should
      /// respect whatever format the control returns.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027083)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iPercentage();
      
      /// <summary>
      /// This setter sends the percentage as a BSTR under DispId 1745027083.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027083)]
      void set_iPercentage([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// iGroutVolume is also text, not a float, unlike iLocation and the footage in
      /// CloseContinuous.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027082)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iGroutVolume();
      
      /// <summary>
      /// This setter writes iGroutVolume by ref as a BSTR.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027082)]
      void set_iGroutVolume([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// iComment is a free string returned as a BSTR, copied into a managed string on each read.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027081)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iComment();
      
      /// <summary>
      /// The comment goes in by ref and may come back altered by the control.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027081)]
      void set_iComment([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// iPanoramoFrame is a string under DispId 1745027080, separate from both iFrame and
      /// iFrameID.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027080)]
      [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
      string get_iPanoramoFrame();
      
      /// <summary>
      /// This setter writes iPanoramoFrame as a BSTR by ref.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027080)]
      void set_iPanoramoFrame([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string p0);
      
      /// <summary>
      /// InspectionType crosses as its underlying integer, so a value with no named member can be
      /// returned and should be handled as a default case.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027079)]
      InspectionType get_InspectionType();
      
      /// <summary>
      /// The enum goes by ref, so pass a variable of type InspectionType, not a constant.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027079)]
      void set_InspectionType([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref InspectionType p0);
      
      /// <summary>
      /// InspectionID is a 32-bit int under DispId 1745027078.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027078)]
      int get_InspectionID();
      
      /// <summary>
      /// This setter writes the ID by ref, so pass an int variable.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027078)]
      void set_InspectionID([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int p0);
      
      /// <summary>
      /// Metric has DispId 1745027076, leaving 1745027077 unused after InspectionID.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027076)]
      bool get_Metric();
      
      /// <summary>
      /// The Metric flag goes by ref as VARIANT_BOOL; true is sent as -1.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027076)]
      void set_Metric([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool p0);
      
      /// <summary>
      /// The result is a VARIANT_BOOL turned into a bool, so any nonzero value means true. A
      /// failing HRESULT throws instead of producing false.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809446)]
      bool Validate();
      
      /// <summary>
      /// UserControl_Terminate has DispId 1610809599, far above the other action DispIds, and it is
      /// called like any other method on this interface.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809599)]
      void UserControl_Terminate();
      
      /// <summary>
      /// CurrentContinuousMode is the last property, under DispId 1745027074, leaving 1745027075
      /// unused. The enum crosses as its underlying integer.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027074)]
      void set_CurrentContinuousMode([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref ContinuousMode p0);
      
      /// <summary>
      /// The mode comes back as a bare integer wrapped in ContinuousMode, so values without a named
      /// member are possible.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.CompilerServices.SpecialNameAttribute()]
      [System.Runtime.InteropServices.DispIdAttribute(1745027074)]
      ContinuousMode get_CurrentContinuousMode();
      
      /// <summary>
      /// CancelEnableStatus is the last vtable slot. Adding members after it leaves the earlier
      /// slots in place, while inserting above it moves this slot. Status is passed by [In, Out]
      /// ref as VARIANT_BOOL, so pass a variable.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
      [System.Runtime.InteropServices.DispIdAttribute(1610809606)]
      void CancelEnableStatus([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool Status);
   }
}
