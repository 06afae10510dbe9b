/*
 * Declares two COM interfaces that the runtime binds to by GUID. One is a data line with Position,
 * Label and Outlet properties, and the other is the control's own method set. Each property is a
 * getter and setter pair that shares one DispId. All members are InternalCall, so their bodies
 * live in the COM object.
 */
namespace PTClockOCX {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("82E188E6-411B-4540-AC1A-7E98CE16388C")]
    [TypeLibType(((short)(4304)))]
    public interface _clsDataLine {
        
        /// <summary>
        /// Setters take their value by ref, in and out, so the object may write back into the
        /// caller's variable.
        /// </summary>
        [DispId(1745027074)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_Position([In, Out] ref int p0);
        
        [DispId(1745027074)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int get_Position();
        
        /// <summary>
        /// Labels cross the boundary as BSTRs in both directions.
        /// </summary>
        [DispId(1745027073)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_Label([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        
        [DispId(1745027073)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_Label();
        
        [DispId(1745027072)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool get_Outlet();
        
        [DispId(1745027072)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_Outlet([In, Out] ref bool p0);
    }
    
    [TypeLibType(((short)(4304)))]
    [Guid("E4C325FC-7326-4D20-A1B0-C4E0D699F367")]
    [ComImport()]
    public interface _PTClock {
        
        /// <summary>
        /// PTClockClass repeats these members with the same DispIds, so a change here needs the
        /// same change there.
        /// </summary>
        [DispId(1745027082)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool get_DataLines();
        
        [DispId(1745027082)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_DataLines([In, Out] ref bool p0);
        
        [DispId(1610809356)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int DataLineCount();
        
        [DispId(1610809357)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DataLineClear();
        
        /// <summary>
        /// The three arguments line up with the Position, Label and Outlet properties of
        /// _clsDataLine, and each is passed by ref.
        /// </summary>
        [DispId(1610809358)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DataLineAdd([In, Out] ref int lngPosition, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string strLabel, [In, Out] ref bool bolOutlet);
        
        /// <summary>
        /// The key is marshalled as a VARIANT, so any automation value can be passed, and whatever
        /// the control writes back replaces the caller's object.
        /// </summary>
        [DispId(1610809359)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DataLineRemove([In, Out, MarshalAs(UnmanagedType.Struct)] ref object sKey);
        
        [DispId(1610809360)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Clear();
        
        [DispId(1610809361)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Refresh();
    }
}
