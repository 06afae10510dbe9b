/*
 * Handler type for MouseUp: button, shift state and X, Y, all by ref.
 */
using System.Runtime.InteropServices;

namespace PTHeaderOCX
{
	[ComVisible(false)]
	public delegate void __PTHeader_MouseUpEventHandler([Out] [In] ref short Button, [Out] [In] ref short Shift, [Out] [In] ref float X, [Out] [In] ref float Y);
}
