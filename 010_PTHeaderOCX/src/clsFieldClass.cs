 /*
  * Imports the creatable COM class behind clsField. Its extern members have no .NET body, so each
  * call goes through COM to the registered object with this Guid.
  */
 using System;
using System.Runtime.InteropServices;
using PTHeaderOCX;

namespace PTHeaderOCX
{
	[Guid("434054FC-0954-4A05-B3A5-15505661C5E9")]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class clsFieldClass : _clsField, clsField
	{
		[DispId(1745027074)]
		public extern virtual void let_Data([In] [MarshalAs(UnmanagedType.Struct)] object p0);
		public extern virtual string FieldName { get; }
		public extern virtual object Data { get; set; }
	}
}
