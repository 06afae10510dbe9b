namespace AxVSViewPort8Lib
{

    /// <summary>Event arg for 'event' event</summary>
    public class _IVSViewPortEvents_MouseDownEvent
    {
        /// <summary>Event argument</summary>
        public short button;
        /// <summary>Event argument</summary>
        public short shift;
        /// <summary>Event argument</summary>
        public float x;
        /// <summary>Event argument</summary>
        public float y;

        /// <summary>Constructor</summary>
        public _IVSViewPortEvents_MouseDownEvent(short button, short shift, float x, float y)
        {
            // The "this." qualifier is required because the parameters share the field names.
            // Without it each line assigns a parameter to itself and the fields stay zero.
            this.button = button;
            this.shift = shift;
            // Coordinates are stored exactly as passed, with no conversion or range check.
            this.x = x;
            this.y = y;
        }
    }

    /// <summary>Event arg for 'event' event</summary>
    public class _IVSViewPortEvents_MouseMoveEvent
    {
        /// <summary>Event argument</summary>
        public short button;
        /// <summary>Event argument</summary>
        public short shift;
        /// <summary>Event argument</summary>
        public float x;
        /// <summary>Event argument</summary>
        public float y;

        /// <summary>Constructor</summary>
        public _IVSViewPortEvents_MouseMoveEvent(short button, short shift, float x, float y)
        {
            // Values are copied unchecked. Any short or float is accepted, and the fields stay
            // public and writable after construction.
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    /// <summary>Event arg for 'event' event</summary>
    public class _IVSViewPortEvents_MouseUpEvent
    {
        /// <summary>Event argument</summary>
        public short button;
        /// <summary>Event argument</summary>
        public short shift;
        /// <summary>Event argument</summary>
        public float x;
        /// <summary>Event argument</summary>
        public float y;

        /// <summary>Constructor</summary>
        public _IVSViewPortEvents_MouseUpEvent(short button, short shift, float x, float y)
        {
            // Same field-per-parameter order as the down and move classes, so handlers read all
            // three alike.
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }
}
