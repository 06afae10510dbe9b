/*
 * Declares the dispatch-only event interface of the header control. A sink implementing it
 * receives mouse, keyboard, header-change and field-focus notifications, matched by DispIds 1 to
 * 8. Most parameters are by ref, so a handler's changes travel back to the control when the event
 * returns.
 */
using System;
using System.Runtime.InteropServices;

namespace PTHeaderOCX
{
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FHidden)]
	[Guid("B1AE7A83-397C-4963-A9A8-6B261953C9F8")]
	public interface __PTHeader
	{
		[PreserveSig]
		[DispId(1)]
		void MouseDown([In] [Out] ref short Button, [In] [Out] ref short Shift, [In] [Out] ref float X, [In] [Out] ref float Y);

		[PreserveSig]
		[DispId(2)]
		void MouseUp([In] [Out] ref short Button, [In] [Out] ref short Shift, [In] [Out] ref float X, [In] [Out] ref float Y);

		[PreserveSig]
		[DispId(3)]
		void MouseMove([In] [Out] ref short Button, [In] [Out] ref short Shift, [In] [Out] ref float X, [In] [Out] ref float Y);

		[PreserveSig]
		[DispId(4)]
		void KeyDown([In] [Out] ref short KeyCode, [In] [Out] ref short Shift);

		[PreserveSig]
		[DispId(5)]
		void KeyPress([In] [Out] ref short KeyAscii);

		[PreserveSig]
		[DispId(6)]
		void KeyUp([In] [Out] ref short KeyCode, [In] [Out] ref short Shift);

		/// <summary>
		/// Unlike the other events, all four arguments arrive by value, so a handler can't send
		/// changes back through them.
		/// </summary>
		[PreserveSig]
		[DispId(7)]
		void HeaderChangedEvent([In] bool bolHeaderChanged, [In] [MarshalAs(UnmanagedType.BStr)] string strFieldName, [In] [MarshalAs(UnmanagedType.BStr)] string strOldData, [In] [MarshalAs(UnmanagedType.BStr)] string strNewData);

		[PreserveSig]
		[DispId(8)]
		void FieldFocusChanged([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string FieldName);
	}
}
