// The PTHeader control's own run and field objects (VB6 classes clsRun and clsField of PTHeaderOCX,
// not in the repo): the header record the control shows, as the host reads it through Runs.
using System;
using Microsoft.VisualBasic;

namespace PTHeaderOCX
{
	/// <summary>
	/// One header record: its key (RunID) and its fields, indexed from 1 or by field name.
	/// </summary>
	public class HeaderRun : clsRun
	{
		private readonly Collection fields = new Collection();
		private string currentDateFormat = "";
		private string currentTimeFormat = "";
		private enuInspectionType3 inspectionType;

		public HeaderRun(int runID, enuInspectionType3 inspectionType)
		{
			RunID = runID;
			this.inspectionType = inspectionType;
		}

		public int RunID { get; internal set; }

		public Collection Fields { get { return fields; } }

		public clsField Add(ref clsField objNewMember, ref string sKey)
		{
			if (string.IsNullOrEmpty(sKey)) fields.Add(objNewMember);
			else fields.Add(objNewMember, sKey);
			return objNewMember;
		}

		/// <summary>The field of that name (any case), or null.</summary>
		public HeaderField Field(string fieldName)
		{
			return fields.Contains(fieldName) ? (HeaderField)fields[fieldName] : null;
		}

		public void set_CurrentDateFormat(ref string p0) { currentDateFormat = p0; }
		public string get_CurrentDateFormat() { return currentDateFormat; }
		public void set_CurrentTimeFormat(ref string p0) { currentTimeFormat = p0; }
		public string get_CurrentTimeFormat() { return currentTimeFormat; }
		public void set_InspectionType(ref enuInspectionType3 p0) { inspectionType = p0; }
		public enuInspectionType3 get_InspectionType() { return inspectionType; }
	}

	/// <summary>
	/// One column of the header record: its name, its type as the data file gives it, and its value
	/// (as read from the file, DBNull when empty, or what the user or host put in).
	/// </summary>
	public class HeaderField : clsField
	{
		private object data;

		public HeaderField(string fieldName, enuFieldType fieldType, int size, object data)
		{
			FieldName = fieldName;
			FieldType = fieldType;
			Size = size;
			this.data = data;
		}

		public string FieldName { get; private set; }

		public enuFieldType FieldType { get; private set; }

		public int Size { get; private set; }

		/// <summary>Told of every change of Data (the control marks its header changed).</summary>
		internal Action<HeaderField> Changed;

		public object Data
		{
			get { return data; }
			set
			{
				if (Equals(data, value)) return;
				data = value;
				if (Changed != null) Changed(this);
			}
		}

		public void let_Data(object p0)
		{
			Data = p0;
		}
	}
}
