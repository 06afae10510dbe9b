/*
 * Handler type for KeyUp; KeyCode and Shift are by ref and changeable.
 */
using System.Runtime.InteropServices;

namespace PTHeaderOCX
{
	[ComVisible(false)]
	public delegate void __PTHeader_KeyUpEventHandler([In] [Out] ref short KeyCode, [In] [Out] ref short Shift);
}
