/*
 * Declares the managed class through which .NET code calls the COM clock control and subscribes to
 * its events. Every member is extern with InternalCall, so there is no managed body, and the
 * runtime forwards each call to the COM object. Methods come from _PTClock. Events are tied to
 * __PTClock, the source interface named in ComSourceInterfaces.
 */
namespace PTClockOCX {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("845E32BF-BE13-41C2-9EEE-7C1A789C5034")]
    [TypeLibType(((short)(32)))]
    [ClassInterface(((short)(0)))]
    [ComSourceInterfaces("PTClockOCX.__PTClock\0\0")]
    public class PTClockClass : _PTClock, PTClock, __PTClock_Event {
        
        /// <summary>
        /// The getter and setter share one DispId, which is how COM pairs them as a single
        /// DataLines property. These ids must match the ones on _PTClock.
        /// </summary>
        [DispId(1745027082)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool get_DataLines();
        
        /// <summary>
        /// The ref bool is marshalled in both directions, so the control may overwrite the caller's
        /// variable.
        /// </summary>
        [DispId(1745027082)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_DataLines([In, Out] ref bool p0);
        
        [DispId(1610809356)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int DataLineCount();
        
        [DispId(1610809357)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void DataLineClear();
        
        [DispId(1610809358)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void DataLineAdd([In, Out] ref int lngPosition, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string strLabel, [In, Out] ref bool bolOutlet);
        
        [DispId(1610809359)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void DataLineRemove([In, Out, MarshalAs(UnmanagedType.Struct)] ref object sKey);
        
        [DispId(1610809360)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Clear();
        
        [DispId(1610809361)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Refresh();
        public virtual extern event __PTClock_SelectAllEventHandler SelectAll;
        public virtual extern event __PTClock_MouseUpEventHandler MouseUp;
        public virtual extern event __PTClock_MouseMoveEventHandler MouseMove;
        public virtual extern event __PTClock_MouseDownEventHandler MouseDown;
        public virtual extern event __PTClock_ChangeEventHandler Change;
        public virtual extern event __PTClock_KeyDownEventHandler KeyDown;
        public virtual extern event __PTClock_KeyUpEventHandler KeyUp;
    }
}
