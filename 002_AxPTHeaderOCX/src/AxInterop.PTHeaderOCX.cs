/*
 * Holds the data for a header control's mouse, keyboard, header-change and field-focus
 * notifications, with one delegate type per data class for handlers to receive it. Each
 * constructor copies its arguments unchanged into public fields of matching names. Nothing is
 * validated or defaulted, so null strings pass through as given. Whoever raises a notification
 * builds one data object and passes it, with the sender, to the matching delegate.
 */
namespace AxPTHeaderOCX
{
	/// <summary>
	/// The mouse-up and mouse-move classes below have the same four fields and take them in the
	/// same constructor order: button, shift, x, y.
	/// </summary>
	public class __PTHeader_MouseDownEvent
	{
		public short button;
		public short shift;
		/// <summary>
		/// The coordinates are floats, while button and shift are shorts; all are stored as passed.
		/// </summary>
		public float x;
		public float y;

		public __PTHeader_MouseDownEvent(short button, short shift, float x, float y)
		{
			this.button = button;
			this.shift = shift;
			this.x = x;
			this.y = y;
		}
	}

	public class __PTHeader_MouseUpEvent
	{
		public short button;
		public short shift;
		public float x;
		public float y;

		public __PTHeader_MouseUpEvent(short button, short shift, float x, float y)
		{
			this.button = button;
			this.shift = shift;
			this.x = x;
			this.y = y;
		}
	}

	public class __PTHeader_MouseMoveEvent
	{
		public short button;
		public short shift;
		public float x;
		public float y;

		public __PTHeader_MouseMoveEvent(short button, short shift, float x, float y)
		{
			this.button = button;
			this.shift = shift;
			this.x = x;
			this.y = y;
		}
	}

	public class __PTHeader_KeyDownEvent
	{
		public short keyCode;
		public short shift;

		public __PTHeader_KeyDownEvent(short keyCode, short shift)
		{
			this.keyCode = keyCode;
			this.shift = shift;
		}
	}

	/// <summary>
	/// Key-press data has a single short, while key down and key up also carry shift.
	/// </summary>
	public class __PTHeader_KeyPressEvent
	{
		public short keyAscii;

		public __PTHeader_KeyPressEvent(short keyAscii)
		{
			this.keyAscii = keyAscii;
		}
	}

	public class __PTHeader_KeyUpEvent
	{
		public short keyCode;
		public short shift;

		public __PTHeader_KeyUpEvent(short keyCode, short shift)
		{
			this.keyCode = keyCode;
			this.shift = shift;
		}
	}

	/// <summary>
	/// The flag comes first, then the field name and its old and new text. The two text parameters
	/// share a type, so swapping them at a call site still compiles.
	/// </summary>
	public class __PTHeader_HeaderChangedEventEvent
	{
		public bool bolHeaderChanged;
		public string strFieldName;
		public string strOldData;
		public string strNewData;

		public __PTHeader_HeaderChangedEventEvent(bool bolHeaderChanged, string strFieldName, string strOldData, string strNewData)
		{
			this.bolHeaderChanged = bolHeaderChanged;
			this.strFieldName = strFieldName;
			this.strOldData = strOldData;
			this.strNewData = strNewData;
		}
	}

	public class __PTHeader_FieldFocusChangedEvent
	{
		public string fieldName;

		public __PTHeader_FieldFocusChangedEvent(string fieldName)
		{
			this.fieldName = fieldName;
		}
	}

	/// <summary>
	/// Each delegate is marked ComVisible(false), which keeps these handler types out of what is
	/// exposed to COM; every one has the (sender, data) shape.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public delegate void __PTHeader_FieldFocusChangedEventHandler(object sender, __PTHeader_FieldFocusChangedEvent e);

	[System.Runtime.InteropServices.ComVisible(false)]
	public delegate void __PTHeader_HeaderChangedEventEventHandler(object sender, __PTHeader_HeaderChangedEventEvent e);

	[System.Runtime.InteropServices.ComVisible(false)]
	public delegate void __PTHeader_KeyDownEventHandler(object sender, __PTHeader_KeyDownEvent e);

	[System.Runtime.InteropServices.ComVisible(false)]
	public delegate void __PTHeader_KeyPressEventHandler(object sender, __PTHeader_KeyPressEvent e);

	[System.Runtime.InteropServices.ComVisible(false)]
	public delegate void __PTHeader_KeyUpEventHandler(object sender, __PTHeader_KeyUpEvent e);

	[System.Runtime.InteropServices.ComVisible(false)]
	public delegate void __PTHeader_MouseDownEventHandler(object sender, __PTHeader_MouseDownEvent e);

	[System.Runtime.InteropServices.ComVisible(false)]
	public delegate void __PTHeader_MouseMoveEventHandler(object sender, __PTHeader_MouseMoveEvent e);

	[System.Runtime.InteropServices.ComVisible(false)]
	public delegate void __PTHeader_MouseUpEventHandler(object sender, __PTHeader_MouseUpEvent e);
}
