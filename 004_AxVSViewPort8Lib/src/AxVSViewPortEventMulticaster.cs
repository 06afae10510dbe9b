/*
 * Receives the COM control's event callbacks through _IVSViewPortEvents and forwards each one to
 * the owning AxVSViewPort, with that parent as sender. Mouse callbacks pack button, shift and
 * coordinates into event-argument objects, while Click, DblClick and Scroll pass empty EventArgs.
 */
namespace AxVSViewPort8Lib {
    /// <summary>
    /// With ClassInterfaceType.None, COM gets no class interface for this type and reaches it only
    /// through the event interface it implements.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class AxVSViewPortEventMulticaster : VSViewPort8Lib._IVSViewPortEvents {    
        
        /// <summary>
        /// This is set once by the constructor and read by every callback, so a null parent makes
        /// each event throw.
        /// </summary>
        private AxVSViewPort parent;
        
        public AxVSViewPortEventMulticaster(AxVSViewPort parent) {
            this.parent = parent;
        }
        
        public virtual void Click() {
            this.parent.RaiseOnClickEvent(parent, new System.EventArgs());
        }
        
        public virtual void DblClick() {
            this.parent.RaiseOnDblClick(parent, new System.EventArgs());
        }
        
        public virtual void MouseDown(short button, short shift, float x, float y) {
            this.parent.RaiseOnMouseDownEvent(parent, new _IVSViewPortEvents_MouseDownEvent(button, shift, x, y));
        }
        
        public virtual void MouseMove(short button, short shift, float x, float y) {
            this.parent.RaiseOnMouseMoveEvent(parent, new _IVSViewPortEvents_MouseMoveEvent(button, shift, x, y));
        }
        
        public virtual void MouseUp(short button, short shift, float x, float y) {
            this.parent.RaiseOnMouseUpEvent(parent, new _IVSViewPortEvents_MouseUpEvent(button, shift, x, y));
        }
        
        public virtual void Scroll() {
            this.parent.RaiseOnScroll(parent, new System.EventArgs());
        }
    }
}
