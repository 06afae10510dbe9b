namespace AxVSViewPort8Lib {
    /// <summary>
    /// With no class interface generated, COM sees this sink only through _IVSViewPortEvents, so
    /// the control's event calls land on these methods.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class AxVSViewPortEventMulticaster : VSViewPort8Lib._IVSViewPortEvents {    
        
        /// <summary>
        /// Every event is raised on this wrapper, which is also passed as sender, so handlers see
        /// the host control rather than this sink.
        /// </summary>
        private AxVSViewPort parent;
        
        public AxVSViewPortEventMulticaster(AxVSViewPort parent) {
            this.parent = parent;
        }
        
        public virtual void Click() {
            System.EventArgs e = new System.EventArgs();
            this.parent.RaiseOnClickEvent(parent, e);
        }
        
        public virtual void DblClick() {
            System.EventArgs e = new System.EventArgs();
            this.parent.RaiseOnDblClick(parent, e);
        }
        
        public virtual void MouseDown(short button, short shift, float x, float y) {
            _IVSViewPortEvents_MouseDownEvent e = new _IVSViewPortEvents_MouseDownEvent(button, shift, x, y);
            this.parent.RaiseOnMouseDownEvent(parent, e);
        }
        
        public virtual void MouseMove(short button, short shift, float x, float y) {
            _IVSViewPortEvents_MouseMoveEvent e = new _IVSViewPortEvents_MouseMoveEvent(button, shift, x, y);
            this.parent.RaiseOnMouseMoveEvent(parent, e);
        }
        
        public virtual void MouseUp(short button, short shift, float x, float y) {
            _IVSViewPortEvents_MouseUpEvent e = new _IVSViewPortEvents_MouseUpEvent(button, shift, x, y);
            this.parent.RaiseOnMouseUpEvent(parent, e);
        }
        
        public virtual void Scroll() {
            System.EventArgs e = new System.EventArgs();
            this.parent.RaiseOnScroll(parent, e);
        }
    }
}
