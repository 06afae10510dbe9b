/*
 * Handler type for FieldFocusChanged; FieldName is by ref and can be changed.
 */
using System.Runtime.InteropServices;

namespace PTHeaderOCX
{
	[ComVisible(false)]
	public delegate void __PTHeader_FieldFocusChangedEventHandler([MarshalAs(UnmanagedType.BStr)] [Out] [In] ref string FieldName);
}
