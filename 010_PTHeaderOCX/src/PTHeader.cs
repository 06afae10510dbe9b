using System.Runtime.InteropServices;

namespace PTHeaderOCX
{
	/// <summary>
	/// The PTHeader coclass interface: the class interface and the control's events together.
	/// </summary>
	[ComImport]
	[Guid("197A3E16-16B6-484A-94B6-6482475C0790")]
	[CoClass(typeof(PTHeaderClass))]
	public interface PTHeader : _PTHeader, __PTHeader_Event
	{
	}

	/// <summary>
	/// The control's events as .NET events; __PTHeader_EventProvider connects them to the control's
	/// __PTHeader connection point.
	/// </summary>
	[ComEventInterface(typeof(__PTHeader), typeof(__PTHeader_EventProvider))]
	[ComVisible(false)]
	public interface __PTHeader_Event
	{
		event __PTHeader_MouseDownEventHandler MouseDown;
		event __PTHeader_MouseUpEventHandler MouseUp;
		event __PTHeader_MouseMoveEventHandler MouseMove;
		event __PTHeader_KeyDownEventHandler KeyDown;
		event __PTHeader_KeyPressEventHandler KeyPress;
		event __PTHeader_KeyUpEventHandler KeyUp;
		event __PTHeader_HeaderChangedEventEventHandler HeaderChangedEvent;
		event __PTHeader_FieldFocusChangedEventHandler FieldFocusChanged;
	}

	[ComImport]
	[Guid("5479F109-E10A-4900-B929-822E2654B6EE")]
	[CoClass(typeof(clsRunClass))]
	public interface clsRun : _clsRun
	{
	}

	[ComImport]
	[Guid("91AFA5D1-C757-4899-9322-48D5A5D3DB87")]
	[CoClass(typeof(clsFieldClass))]
	public interface clsField : _clsField
	{
	}
}
