/*
 * Handler type for HeaderChangedEvent: a changed flag, plus the field name with its old and new
 * data, all passed by value.
 */
using System.Runtime.InteropServices;
using PTHeaderOCX;

namespace PTHeaderOCX
{
	[ComVisible(false)]
	public delegate void __PTHeader_HeaderChangedEventEventHandler([In] bool bolHeaderChanged, [MarshalAs(UnmanagedType.BStr)] [In] string strFieldName, [MarshalAs(UnmanagedType.BStr)] [In] string strOldData, [MarshalAs(UnmanagedType.BStr)] [In] string strNewData);
}
