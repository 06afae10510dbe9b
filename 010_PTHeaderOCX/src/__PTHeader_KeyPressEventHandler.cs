/*
 * Handler type for KeyPress; KeyAscii is by ref and changeable.
 */
using System.Runtime.InteropServices;

namespace PTHeaderOCX
{
	[ComVisible(false)]
	public delegate void __PTHeader_KeyPressEventHandler([Out] [In] ref short KeyAscii);
}
