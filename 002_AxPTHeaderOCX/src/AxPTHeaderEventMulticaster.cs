/*
 * Forwards each event from the header control into the AxPTHeader wrapper. The one field, parent,
 * is set by the constructor and never changes. Every method builds its event object from the
 * arguments, raises it through the matching RaiseOn method on parent, and then copies any
 * by-reference arguments back. Handlers run synchronously, so the copy-back picks up whatever they
 * changed.
 */
namespace AxPTHeaderOCX
{
	/// <summary>
	/// The sink that AxPTHeader advises on the control's __PTHeader connection point: each event
	/// becomes an event object raised through the wrapper, and by-reference arguments take back
	/// what the wrapper's handlers left in that object.
	/// </summary>
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public class AxPTHeaderEventMulticaster : PTHeaderOCX.__PTHeader
	{
		private AxPTHeader parent;

		public AxPTHeaderEventMulticaster(AxPTHeader parent)
		{
			this.parent = parent;
		}

		public virtual void MouseDown(ref short button, ref short shift, ref float x, ref float y)
		{
			// The event object takes copies of the ref values, so a handler can change them only
			// through e.
			__PTHeader_MouseDownEvent e = new __PTHeader_MouseDownEvent(button, shift, x, y);
			this.parent.RaiseOnMouseDownEvent(this.parent, e);
			// The event object's fields are written back into the ref parameters after every
			// handler has run, so an edit made in any handler reaches the control.
			button = e.button; shift = e.shift; x = e.x; y = e.y;
		}

		public virtual void MouseUp(ref short button, ref short shift, ref float x, ref float y)
		{
			__PTHeader_MouseUpEvent e = new __PTHeader_MouseUpEvent(button, shift, x, y);
			this.parent.RaiseOnMouseUpEvent(this.parent, e);
			button = e.button; shift = e.shift; x = e.x; y = e.y;
		}

		public virtual void MouseMove(ref short button, ref short shift, ref float x, ref float y)
		{
			__PTHeader_MouseMoveEvent e = new __PTHeader_MouseMoveEvent(button, shift, x, y);
			this.parent.RaiseOnMouseMoveEvent(this.parent, e);
			button = e.button; shift = e.shift; x = e.x; y = e.y;
		}

		public virtual void KeyDown(ref short keyCode, ref short shift)
		{
			__PTHeader_KeyDownEvent e = new __PTHeader_KeyDownEvent(keyCode, shift);
			this.parent.RaiseOnKeyDownEvent(this.parent, e);
			keyCode = e.keyCode; shift = e.shift;
		}

		public virtual void KeyPress(ref short keyAscii)
		{
			__PTHeader_KeyPressEvent e = new __PTHeader_KeyPressEvent(keyAscii);
			this.parent.RaiseOnKeyPressEvent(this.parent, e);
			keyAscii = e.keyAscii;
		}

		public virtual void KeyUp(ref short keyCode, ref short shift)
		{
			__PTHeader_KeyUpEvent e = new __PTHeader_KeyUpEvent(keyCode, shift);
			this.parent.RaiseOnKeyUpEvent(this.parent, e);
			keyCode = e.keyCode; shift = e.shift;
		}

		public virtual void HeaderChangedEvent(bool bolHeaderChanged, string strFieldName, string strOldData, string strNewData)
		{
			// All four arguments are passed by value, so nothing is written back from this event.
			__PTHeader_HeaderChangedEventEvent e = new __PTHeader_HeaderChangedEventEvent(bolHeaderChanged, strFieldName, strOldData, strNewData);
			this.parent.RaiseOnHeaderChangedEvent(this.parent, e);
		}

		public virtual void FieldFocusChanged(ref string fieldName)
		{
			__PTHeader_FieldFocusChangedEvent e = new __PTHeader_FieldFocusChangedEvent(fieldName);
			this.parent.RaiseOnFieldFocusChanged(this.parent, e);
			// A handler may replace the field name, and the control receives the replacement
			// through this ref parameter.
			fieldName = e.fieldName;
		}
	}
}
