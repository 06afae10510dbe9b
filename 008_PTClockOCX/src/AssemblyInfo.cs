namespace PTClockOCX {
    using System;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    ///This handler is declared to handle the MouseUp event.
    ///</summary>
    [ComVisible(false)]
    public delegate void __PTClock_MouseUpEventHandler([In, Out] ref System.Int16 Button, [In, Out] ref System.Int16 Shift, [In, Out] ref System.Single X, [In, Out] ref System.Single Y);
    
    /// <summary>
    ///This handler is declared to handle the MouseMove event.
    ///</summary>
    [ComVisible(false)]
    public delegate void __PTClock_MouseMoveEventHandler([In, Out] ref System.Int16 Button, [In, Out] ref System.Int16 Shift, [In, Out] ref System.Single X, [In, Out] ref System.Single Y);
    
    /// <summary>
    ///This handler is declared to handle the MouseDown event.
    ///</summary>
    [ComVisible(false)]
    public delegate void __PTClock_MouseDownEventHandler([In, Out] ref System.Int16 Button, [In, Out] ref System.Int16 Shift, [In, Out] ref System.Single X, [In, Out] ref System.Single Y);
    
    /// <summary>
    ///This handler is declared to handle the Change event.
    ///</summary>
    [ComVisible(false)]
    public delegate void __PTClock_ChangeEventHandler();
    
    /// <summary>
    ///This handler is declared to handle the KeyDown event.
    ///</summary>
    [ComVisible(false)]
    public delegate void __PTClock_KeyDownEventHandler([In, Out] ref System.Int16 KeyCode, [In, Out] ref System.Int16 Shift);
    
    /// <summary>
    ///This handler is declared to handle the KeyUp event.
    ///</summary>
    [ComVisible(false)]
    public delegate void __PTClock_KeyUpEventHandler([In, Out] ref System.Int16 KeyCode, [In, Out] ref System.Int16 Shift);
    
    /// <summary>
    ///This handler is declared to handle the SelectAll event.
    ///</summary>
    [ComVisible(false)]
    public delegate void __PTClock_SelectAllEventHandler();
}
namespace PTClockOCX {
    
    
    /// <summary>
    ///This class sinks the events to the delegates.
    ///</summary>
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class __PTClock_SinkHelper : __PTClock {
        
        public __PTClock_SelectAllEventHandler m_SelectAllDelegate;
        
        public __PTClock_MouseUpEventHandler m_MouseUpDelegate;
        
        public __PTClock_MouseMoveEventHandler m_MouseMoveDelegate;
        
        public __PTClock_MouseDownEventHandler m_MouseDownDelegate;
        
        public __PTClock_ChangeEventHandler m_ChangeDelegate;
        
        public __PTClock_KeyDownEventHandler m_KeyDownDelegate;
        
        public __PTClock_KeyUpEventHandler m_KeyUpDelegate;
        
        public int m_dwCookie;
        
        // 
        // Methods for raising events.
        // 
        public void SelectAll() {
            if ((this.m_SelectAllDelegate != null)) {
                this.m_SelectAllDelegate();
            }
        }
        
        public void MouseUp(ref System.Int16 Button, ref System.Int16 Shift, ref System.Single X, ref System.Single Y) {
            if ((this.m_MouseUpDelegate != null)) {
                this.m_MouseUpDelegate(ref Button, ref Shift, ref X, ref Y);
            }
        }
        
        public void MouseMove(ref System.Int16 Button, ref System.Int16 Shift, ref System.Single X, ref System.Single Y) {
            if ((this.m_MouseMoveDelegate != null)) {
                this.m_MouseMoveDelegate(ref Button, ref Shift, ref X, ref Y);
            }
        }
        
        public void MouseDown(ref System.Int16 Button, ref System.Int16 Shift, ref System.Single X, ref System.Single Y) {
            if ((this.m_MouseDownDelegate != null)) {
                this.m_MouseDownDelegate(ref Button, ref Shift, ref X, ref Y);
            }
        }
        
        public void Change() {
            if ((this.m_ChangeDelegate != null)) {
                this.m_ChangeDelegate();
            }
        }
        
        public void KeyDown(ref System.Int16 KeyCode, ref System.Int16 Shift) {
            if ((this.m_KeyDownDelegate != null)) {
                this.m_KeyDownDelegate(ref KeyCode, ref Shift);
            }
        }
        
        public void KeyUp(ref System.Int16 KeyCode, ref System.Int16 Shift) {
            if ((this.m_KeyUpDelegate != null)) {
                this.m_KeyUpDelegate(ref KeyCode, ref Shift);
            }
        }
        
        internal __PTClock_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_SelectAllDelegate = null;
            this.m_MouseUpDelegate = null;
            this.m_MouseMoveDelegate = null;
            this.m_MouseDownDelegate = null;
            this.m_ChangeDelegate = null;
            this.m_KeyDownDelegate = null;
            this.m_KeyUpDelegate = null;
        }
    }
}
