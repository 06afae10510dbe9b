 using System;
using System.Runtime.InteropServices;
using PTHeaderOCX;

namespace PTHeaderOCX
{
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FHidden)]
	[Guid("5479F109-E10A-4900-B929-822E2654B6EE")]
	public interface _clsRun
	{
		/// <summary>
		/// Adds a field to the run and returns it. Both arguments are ByRef, and sKey is optional.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(1610809358)]
		clsField Add([Out] [MarshalAs(UnmanagedType.Interface)] [In] ref clsField objNewMember, [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] [In] ref string sKey);

		[DispId(1745027074)]
		void set_CurrentDateFormat([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1745027074)]
		string get_CurrentDateFormat();

		[DispId(1745027073)]
		void set_CurrentTimeFormat([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1745027073)]
		string get_CurrentTimeFormat();

		/// <summary>
		/// This property uses enuInspectionType3, a different enum from the header's
		/// enuInspectionType, so values cannot be passed between them without conversion.
		/// </summary>
		[DispId(1745027072)]
		void set_InspectionType([In] [Out] ref enuInspectionType3 p0);

		[DispId(1745027072)]
		enuInspectionType3 get_InspectionType();

		/// <summary>
		/// Key of the header's record (RunID, or MHID, ConnectionID, MHRunID by inspection type);
		/// 0 while the record is not saved yet.
		/// </summary>
		int RunID { get; }

		/// <summary>
		/// The header's clsField items in table order, indexed from 1 or by field name.
		/// </summary>
		Microsoft.VisualBasic.Collection Fields { get; }
	}
}
