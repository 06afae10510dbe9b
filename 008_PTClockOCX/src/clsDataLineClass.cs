/*
 * Wraps a COM class with three properties: Position, Label and Outlet. Each property is a get and
 * set method pair, and the runtime forwards every call to the underlying COM object.
 */
namespace PTClockOCX {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// With ClassInterface None, no class interface is generated, so callers reach these members
    /// only through the two implemented interfaces.
    /// </summary>
    [ComImport]
    [Guid("10AB02D0-C918-4EAE-AA0C-3CFA5EEFB9AC")]
    [ClassInterface(ClassInterfaceType.None)]
    public class clsDataLineClass : _clsDataLine, clsDataLine {
        
        /// <summary>
        /// The getter and setter of a property share one DispId, so late-bound callers see them as
        /// a single property.
        /// </summary>
        [DispId(1745027074)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_Position([In] [Out()] ref int p0);
        
        [DispId(1745027074)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int get_Position();
        
        /// <summary>
        /// The ref parameter makes the string marshal as a BSTR in both directions.
        /// </summary>
        [DispId(1745027073)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_Label([In] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string p0);
        
        [DispId(1745027073)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_Label();
        
        [DispId(1745027072)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool get_Outlet();
        
        [DispId(1745027072)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_Outlet([In] [Out()] ref bool p0);
    }
}
