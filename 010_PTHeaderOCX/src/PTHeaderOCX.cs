/*
 * Declares a COM-imported run class and three enums passed across that boundary. Every class
 * member is extern with no managed body, so each call goes to the COM object behind the class
 * GUID. Each getter and setter pair shares one DispId, so both reach the same COM property.
 */
namespace PTHeaderOCX
{

    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ClassInterfaceType.None means no class interface is generated, so callers reach these
    /// members through _clsRun or clsRun.
    /// </summary>
    [TypeLibType(((short)(2)))]
    [Guid("9695A08B-9ABE-406B-A869-507B226118AD")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class clsRunClass : _clsRun, clsRun
    {

        // Methods
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003000E)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern clsField Add([In, Out, MarshalAs(UnmanagedType.Interface)] ref clsField objNewMember, [In, Out, Optional, MarshalAs(UnmanagedType.BStr)] ref string sKey);
        /// <summary>
        /// Setters take their value by ref, so a caller must pass a variable, not a literal or a
        /// property.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x68030002)]
        public virtual extern void set_CurrentDateFormat([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x68030002)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_CurrentDateFormat();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x68030001)]
        public virtual extern void set_CurrentTimeFormat([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x68030001)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_CurrentTimeFormat();
        /// <summary>
        /// This takes enuInspectionType3, not enuInspectionType, so a value of the aliased enum
        /// needs a cast first.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x68030000)]
        public virtual extern void set_InspectionType([In, Out] ref enuInspectionType3 p0);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x68030000)]
        public virtual extern enuInspectionType3 get_InspectionType();
        /// <summary>
        /// Unlike the accessor pairs above, RunID and Fields have only getters and no DispId.
        /// </summary>
        public virtual extern int RunID { get; }
        public virtual extern Microsoft.VisualBasic.Collection Fields { get; }
    }

    [Guid("53549503-F267-4410-B19E-B40B5F2A24C0")]
    public enum enuFieldType
    {
        /// <summary>
        /// Values are not contiguous, so a cast from an integer may produce a value outside these
        /// nine.
        /// </summary>
        IntegerNumber = 2,
        LongNumber = 3,
        SingleNumber = 4,
        DoubleNumber = 5,
        DateTime = 7,
        YesNo = 11,
        ByteNumber = 17,
        Text = 202,
        Memo = 203
    }

    [Guid("49F702EA-566F-47D8-BFF7-17D11BAA5E1B")]
    public enum enuInspectionType
    {
        /// <summary>
        /// Each non-zero value is a distinct power of two, so a combination such as Manhole |
        /// Connection = 5 matches no single member.
        /// </summary>
        None = 0,
        Manhole = 1,
        Mainline = 2,
        Connection = 4,
        Grout = 8,
        MHRuns = 16,
        // The names the host program (026) uses for the same values.
        ptManhole = Manhole,
        ptMainline = Mainline,
        TypeManhole = Manhole,
        TypeConnection = Connection,
        Manhole_Inspection = Manhole,
        InletOutlet = MHRuns
    }

    [Guid("B2E5F02F-B60F-4741-8F5E-BD767C6760D1")]
    public enum enuInspectionType3
    {
        /// <summary>
        /// Same numbers as enuInspectionType without the aliases, so a cast between the two keeps
        /// each value.
        /// </summary>
        None = 0,
        Manhole = 1,
        Mainline = 2,
        Connection = 4,
        Grout = 8,
        MHRuns = 16
    }

}
