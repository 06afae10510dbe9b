 using System;
using System.Runtime.InteropServices;
using PTHeaderOCX;

namespace PTHeaderOCX
{
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FHidden)]
	[Guid("91AFA5D1-C757-4899-9322-48D5A5D3DB87")]
	public interface _clsField
	{
		/// <summary>
		/// The let half of the Data property. It is set as a VARIANT through a let call, so any value type
		/// is accepted.
		/// </summary>
		[DispId(1745027074)]
		void let_Data([MarshalAs(UnmanagedType.Struct)] [In] object p0);

		string FieldName { get; }

		object Data { get; set; }
	}
}
