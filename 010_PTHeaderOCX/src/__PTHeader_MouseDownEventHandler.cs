/*
 * Handler type for MouseDown: button, shift state and X, Y, all by ref.
 */
using System.Runtime.InteropServices;

namespace PTHeaderOCX
{
	[ComVisible(false)]
	public delegate void __PTHeader_MouseDownEventHandler([In] [Out] ref short Button, [In] [Out] ref short Shift, [In] [Out] ref float X, [In] [Out] ref float Y);
}
