 /*
  * Declares the COM dual interface through which .NET code drives the header control: its methods,
  * plus its properties, which appear as get_/set_ method pairs. [ComImport] means nothing here has
  * a body. Every call goes through the interface with this Guid to the registered COM object. The
  * two halves of each property share one DispId, so a late-bound caller sees them as a single
  * property. Setters take their value by ref, so the caller must pass a variable rather than a
  * literal.
  */
 using System;
using System.Runtime.InteropServices;
using ADODB;
using PTHeaderOCX;

namespace PTHeaderOCX
{
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FHidden)]
	[Guid("197A3E16-16B6-484A-94B6-6482475C0790")]
	public interface _PTHeader
	{
		[DispId(1610809374)]
		void DemoFill();

		/// <summary>
		/// The argument is [In] [Out], so whatever the control leaves in p0 is copied back into the
		/// caller's variable after the call.
		/// </summary>
		[DispId(1745027101)]
		void set_InspectionType([In] [Out] ref enuInspectionType p0);

		[DispId(1745027101)]
		enuInspectionType get_InspectionType();

		[DispId(1745027100)]
		bool get_GradingEnabled();

		[DispId(1745027100)]
		void set_GradingEnabled([In] [Out] ref bool p0);

		/// <summary>
		/// The string comes back as a COM BSTR, which the marshaller turns into a .NET string.
		/// </summary>
		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1745027099)]
		string get_DiscNumber();

		[DispId(1745027099)]
		void set_DiscNumber([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

		/// <summary>
		/// The ADODB Connection crosses as an interface pointer, so the control is given a
		/// reference to the caller's connection object.
		/// </summary>
		[DispId(1745027098)]
		void set_ConnData([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref Connection p0);

		[return: MarshalAs(UnmanagedType.Interface)]
		[DispId(1745027098)]
		Connection get_ConnData();

		[DispId(1610809375)]
		void RefreshBoxes();

		[DispId(1610809376)]
		void ReleaseConnection();

		[DispId(1745027097)]
		void set_FieldValuesDB([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1745027097)]
		string get_FieldValuesDB();

		[DispId(1610809377)]
		void RefreshFieldValues();

		[DispId(1745027096)]
		void set_CurrentDateField([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1745027096)]
		string get_CurrentDateField();

		[DispId(1745027095)]
		void set_DateFormat([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1745027095)]
		string get_DateFormat();

		[DispId(1745027094)]
		void set_CurrentTimeField([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1745027094)]
		string get_CurrentTimeField();

		[DispId(1745027093)]
		void set_TimeFormat([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1745027093)]
		string get_TimeFormat();

		[DispId(1610809402)]
		void UserControl_Terminate();

		[DispId(1745027092)]
		bool get_AutoValidate();

		[DispId(1745027092)]
		void set_AutoValidate([In] [Out] ref bool p0);

		[TypeLibFunc(TypeLibFuncFlags.FNonBrowsable)]
		[DispId(1745027089)]
		[return: MarshalAs(UnmanagedType.Interface)]
		clsRun get_Runs();

		/// <summary>
		/// The getter returns a typed clsRun, but the setter takes a VARIANT object; both halves
		/// are hidden from browsing.
		/// </summary>
		[TypeLibFunc(TypeLibFuncFlags.FNonBrowsable)]
		[DispId(1745027089)]
		void set_Runs([In] [MarshalAs(UnmanagedType.Struct)] object p0);

		/// <summary>
		/// If omitted, lngRunID and lngMHRunMHID default to -1 and bolForceSave to false. The two
		/// IDs are by ref, so the control can hand values back through them.
		/// </summary>
		[DispId(1610809406)]
		bool SaveData([In] [Out] [Optional] [DefaultParameterValue(-1)] ref int lngRunID, [Optional] [DefaultParameterValue(false)] [In] bool bolForceSave, [In] [Out] [Optional] [DefaultParameterValue(-1)] ref int lngMHRunMHID);

		[DispId(1745027088)]
		void set_SortOrder([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1745027088)]
		string get_SortOrder();

		[DispId(1610809407)]
		bool ChangeSortOrder();

		/// <summary>
		/// lngRunID is required and passed by ref; bolReset defaults to false.
		/// </summary>
		[DispId(1610809408)]
		bool GetData([In] [Out] ref int lngRunID, [In] bool bolReset = false);

		/// <summary>
		/// bolShowMessage defaults to true when omitted and is passed by ref.
		/// </summary>
		[DispId(1610809411)]
		bool Validate([In] [Out] [Optional] [DefaultParameterValue(true)] ref bool bolShowMessage);

		[DispId(1745027081)]
		void set_IsImperial([In] [Out] ref bool p0);

		[DispId(1745027081)]
		bool get_IsImperial();

		[DispId(1745027141)]
		int get_MACPInspectionLevel();

		[DispId(1745027141)]
		void set_MACPInspectionLevel([In] [Out] ref int p0);

		[DispId(1745027140)]
		bool get_SkipFocusonValidate();

		[DispId(1745027140)]
		void set_SkipFocusonValidate([In] [Out] ref bool p0);
	}
}
