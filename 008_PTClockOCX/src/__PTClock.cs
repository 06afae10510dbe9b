/*
 * Describes the events the COM control raises, as a dispatch interface that the control calls back
 * into. The control fires an event by invoking a DispId. __PTClock_SinkHelper implements this
 * interface, so each call reaches the matching delegate, or does nothing when no delegate is set.
 */
namespace PTClockOCX {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    ///Event handler for sinking events.
    ///</summary>
    [ComImport()]
    [TypeLibType(((short)(4240)))]
    [Guid("CCB007FC-1606-452E-AAFF-43FD560EDB1E")]
    [InterfaceType(((short)(2)))]
    public interface __PTClock {
        
        /// <summary>
        /// At dispatch time, ids 1 to 7 are what identify each event, so renumbering one sends that
        /// event to a different sink method.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SelectAll();
        
        /// <summary>
        /// The arguments are in/out refs, so a handler may change Button, Shift, X or Y, and the
        /// new values go back to the control.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void MouseUp([In, Out] ref short Button, [In, Out] ref short Shift, [In, Out] ref float X, [In, Out] ref float Y);
        
        [DispId(3)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void MouseMove([In, Out] ref short Button, [In, Out] ref short Shift, [In, Out] ref float X, [In, Out] ref float Y);
        
        [DispId(4)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void MouseDown([In, Out] ref short Button, [In, Out] ref short Shift, [In, Out] ref float X, [In, Out] ref float Y);
        
        [DispId(5)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Change();
        
        [DispId(6)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void KeyDown([In, Out] ref short KeyCode, [In, Out] ref short Shift);
        
        [DispId(7)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void KeyUp([In, Out] ref short KeyCode, [In, Out] ref short Shift);
    }
}
