// The PTHeader control of PTHeaderOCX (the product's own VB6 control, whose build is not in the repo):
// shows the header record of an inspection, one labelled box per column, from the data file on ConnData:
// the row of Runs (mainline, grout), Manholes (manhole), Connections (connection) or MHRuns (a manhole's
// inlet/outlet). Boxes follow SortOrder; FieldValues lists give drop-down boxes. It is registered under
// PTHeaderClass's CLSID, so AxPTHeader creates it (through AxHosting.AxHost) as COM would, and it raises
// the __PTHeader events through its connection point.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Windows.Forms;
using AxHosting;
using VSViewPort8Lib;

namespace PTHeaderOCX
{
	/// <summary>
	/// Shows one HeaderRun as a grid of label and box pairs and keeps it in step with its record.
	/// GetData reads the record into a new HeaderRun, and Bind hooks each field's Changed and
	/// builds the boxes. Edits go through BoxChanged into the fields' Data and set headerChanged,
	/// and SaveData writes the fields back. Key, mouse, focus and change events go to every sink on
	/// the connection point.
	/// </summary>
	[Guid("F46A6936-A2AC-4BC2-9A1A-0BD07C904FCB")]
	[ProgId("PTHeaderOCX.PTHeader")]
	[ClassInterface(ClassInterfaceType.None)]
	public class PTHeaderControl : UserControl, _PTHeader, PTHeader___v0, IConnectionPointContainer
	{
		/// <summary>
		/// Holds the host's __PTHeader sinks; each event below is raised by looping over its Sinks.
		/// </summary>
		private readonly ConnectionPoint events;
		private readonly TableLayoutPanel table;
		/// <summary>
		/// Maps each shown field to its box. BuildBoxes refills it, and RefreshBoxes treats a field
		/// without an entry as a sign that the boxes must be rebuilt.
		/// </summary>
		private readonly Dictionary<HeaderField, Control> boxes = new Dictionary<HeaderField, Control>();
		/// <summary>
		/// Field name (any case) to its drop-down items and whether other values may be typed: true
		/// gives an editable DropDown, false a DropDownList. ReadFieldValues replaces the whole
		/// map.
		/// </summary>
		private Dictionary<string, KeyValuePair<string[], bool>> valueLists = new Dictionary<string, KeyValuePair<string[], bool>>(StringComparer.OrdinalIgnoreCase);
		private HeaderRun run;
		private ADODB.Connection conn;
		private enuInspectionType inspectionType = enuInspectionType.Mainline;
		private string dbPath = "", sortOrder = "", fieldValuesDB = "", currentDateField = "", currentTimeField = "";
		private string dateFormat = "MM/dd/yyyy", timeFormat = "HH:mm";
		private string discNumber = "", gisMap = "", runNumber = "", mpegPath = "", endFrame = "";
		/// <summary>
		/// headerChanged is set by FieldChanged, BoxChanged and DemoFill, and cleared after a load
		/// or save; refreshing makes BoxChanged ignore the box changes RefreshBoxes itself makes.
		/// </summary>
		private bool headerChanged, readOnly, autoValidate, gradingEnabled, isImperial, emptyBoxes, skipFocusonValidate, refreshing;
		/// <summary>
		/// Label and box pairs per row; each pair takes two table columns.
		/// </summary>
		private int columns = 2, macpInspectionLevel;
		private BorderStyleSettings borderStyle = BorderStyleSettings.bsNone;

		public PTHeaderControl()
		{
			events = new ConnectionPoint(this, typeof(__PTHeader));
			// An own font, so that the host (which reads the font from here) is never asked back.
			base.Font = new Font(Control.DefaultFont, FontStyle.Regular);
			// The table sizes itself to its content, so a header larger than the control is
			// reached by scrolling.
			AutoScroll = true;
			table = new TableLayoutPanel { AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, Location = new Point(0, 0), Padding = new Padding(4) };
			Controls.Add(table);
		}

		/// <summary>
		/// Answers the host's request for a connection point by interface id, looked up among this
		/// control's events.
		/// </summary>
		public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP) { ppCP = ConnectionPoint.Find(riid, events); }
		public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }

		private List<__PTHeader> Sinks { get { return events.Sinks<__PTHeader>(); } }

		/// <summary>The table and key column that hold the header of an inspection type.</summary>
		private static string TableOf(enuInspectionType type, out string key)
		{
			// Grout has no case, so it shares the Runs table and RunID key with Mainline.
			switch (type)
			{
				case enuInspectionType.Manhole: key = "MHID"; return "Manholes";
				case enuInspectionType.Connection: key = "ConnectionID"; return "Connections";
				case enuInspectionType.MHRuns: key = "MHRunID"; return "MHRuns";
				default: key = "RunID"; return "Runs";
			}
		}

		/// <summary>
		/// Values bind to the ? marks in order. The count of records affected is returned; SaveData
		/// inserts when an update reports 0.
		/// </summary>
		private static int Run(ADODB.Connection connection, string sql, params object[] values)
		{
			ADODB.Command cmd = new ADODB.Command();
			cmd.ActiveConnection = connection;
			cmd.CommandText = sql;
			object affected;
			object parameters = values;
			cmd.Execute(out affected, ref parameters);
			return Convert.ToInt32(affected);
		}

		/// <summary>
		/// Same binding as Run, but returns the recordset, which the caller closes.
		/// </summary>
		private static ADODB.Recordset Select(ADODB.Connection connection, string sql, params object[] values)
		{
			ADODB.Command cmd = new ADODB.Command();
			cmd.ActiveConnection = connection;
			cmd.CommandText = sql;
			object affected;
			object parameters = values;
			return cmd.Execute(out affected, ref parameters);
		}

		// ---- loading and saving -------------------------------------------------------------

		/// <summary>
		/// Loads the header record lngRunID of the inspection type from ConnData. A record that is not
		/// there, an ID of 0 or less, or bolReset gives an empty (new) header whose date and time fields
		/// hold the current date and time; lngRunID comes back as the loaded record's key (0 for new).
		/// </summary>
		public bool GetData(ref int lngRunID, bool bolReset = false)
		{
			// Without an open connection nothing is loaded and the shown header stays as it is.
			if (conn == null || conn.State != (int)ADODB.ObjectStateEnum.adStateOpen) return false;
			string key;
			string tableName = TableOf(inspectionType, out key);
			// With bolReset the key 0 is asked for. The recordset still carries the columns, so an
			// empty header can be built from them.
			ADODB.Recordset rs = Select(conn, "SELECT * FROM [" + tableName + "] WHERE [" + key + "] = ?", bolReset ? 0 : lngRunID);
			bool found = !rs.EOF;
			HeaderRun newRun = new HeaderRun(0, (enuInspectionType3)(int)inspectionType);
			foreach (ADODB.Field f in rs.Fields)
			{
				// When no row came back, every field starts as DBNull; the ADO column type becomes
				// enuFieldType by its number.
				HeaderField field = new HeaderField(f.Name, (enuFieldType)(int)f.Type, f.DefinedSize, found ? f.Value : DBNull.Value);
				string name = f.Name;
				clsField member = field;
				// Keyed by column name, so Field(name) finds it in any case.
				newRun.Add(ref member, ref name);
			}
			rs.Close();
			// The record's key comes from its own key column.
			if (found) newRun.RunID = Convert.ToInt32(newRun.Field(key).Data);
			else FillDateTime(newRun);
			// Read before Bind, because BuildBoxes picks a ComboBox only for names found in
			// valueLists.
			ReadFieldValues();
			Bind(newRun);
			// A freshly loaded header counts as unchanged, filled date and time of a new header
			// included.
			headerChanged = false;
			lngRunID = newRun.RunID;
			return true;
		}

		private void FillDateTime(HeaderRun newRun)
		{
			DateTime now = DateTime.Now;
			HeaderField date = currentDateField.Length > 0 ? newRun.Field(currentDateField) : null;
			HeaderField time = currentTimeField.Length > 0 ? newRun.Field(currentTimeField) : null;
			// A DateTime column gets today at midnight, a text column gets the date in dateFormat;
			// a name not among the fields is skipped.
			if (date != null) date.Data = date.FieldType == enuFieldType.DateTime ? (object)now.Date : now.ToString(dateFormat, CultureInfo.InvariantCulture);
			// For example, at 2:07 pm a text time field with timeFormat "HH:mm" gets "14:07".
			if (time != null) time.Data = time.FieldType == enuFieldType.DateTime ? (object)now : now.ToString(timeFormat, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Writes the header to its record: lngRunID (or, when -1, the loaded record) is updated, a new
		/// header is added and lngRunID comes back as its new key. An unchanged saved header is not
		/// written unless bolForceSave. For an inlet/outlet, lngMHRunMHID (when 0 or more) is its manhole.
		/// </summary>
		public bool SaveData(ref int lngRunID, bool bolForceSave, ref int lngMHRunMHID)
		{
			// Nothing is written while no header is loaded.
			if (conn == null || run == null) return false;
			// With AutoValidate, validation comes even before the unchanged check, so a bad value
			// stops every save.
			if (autoValidate)
			{
				bool show = true;
				if (!Validate(ref show)) return false;
			}
			// An lngRunID of 0 or -1 falls back to the loaded key, which is 0 for a new header.
			int id = lngRunID > 0 ? lngRunID : run.RunID;
			// Only a header that already has a key can skip the write; a new one is always
			// inserted.
			if (!headerChanged && !bolForceSave && id > 0)
			{
				lngRunID = id;
				return true;
			}
			// A value its column refuses is reported here too, not thrown, when AutoValidate is off.
			bool showMessage = true;
			if (!autoValidate && !Validate(ref showMessage)) return false;
			string key;
			string tableName = TableOf(inspectionType, out key);
			// The manhole key is set before the values are built so that it is written too; a
			// negative lngMHRunMHID leaves MHID as it is.
			if (inspectionType == enuInspectionType.MHRuns && lngMHRunMHID >= 0 && run.Field("MHID") != null) run.Field("MHID").Data = lngMHRunMHID;
			// The key column is never written: it is the WHERE of an update and comes from the
			// table on an insert.
			List<HeaderField> columnsToWrite = run.Fields.Cast<HeaderField>().Where(f => !f.FieldName.Equals(key, StringComparison.OrdinalIgnoreCase)).ToList();
			List<object> values = columnsToWrite.Select(ToDb).ToList();
			int written = 0;
			if (id > 0)
			{
				// The key is the last parameter, matching the final ? of the WHERE. It is removed
				// again so the same list serves an insert.
				values.Add(id);
				written = Run(conn, "UPDATE [" + tableName + "] SET " + string.Join(", ", columnsToWrite.Select(f => "[" + f.FieldName + "] = ?")) + " WHERE [" + key + "] = ?", values.ToArray());
				values.RemoveAt(values.Count - 1);
			}
			// 0 records updated, either because no record has that key or because there was no
			// key, gives an insert.
			if (written == 0)
			{
				Run(conn, "INSERT INTO [" + tableName + "] (" + string.Join(", ", columnsToWrite.Select(f => "[" + f.FieldName + "]")) + ") VALUES (" + string.Join(", ", columnsToWrite.Select(f => "?")) + ")", values.ToArray());
				// The new record's identity value is read back on the same connection.
				ADODB.Recordset rs = Select(conn, "SELECT @@IDENTITY");
				id = Convert.ToInt32(rs.Fields[0].Value);
				rs.Close();
			}
			run.RunID = id;
			// The key field takes the new key too, so its box shows it after the RefreshBoxes
			// below.
			if (run.Field(key) != null) run.Field(key).Data = id;
			headerChanged = false;
			RefreshBoxes();
			lngRunID = id;
			return true;
		}

		/// <summary>A field's value as its column takes it (DBNull when empty); throws when it does not convert.</summary>
		private object ToDb(HeaderField f)
		{
			object v = f.Data;
			// Null, DBNull and a blank or all-space string all become a database null.
			if (v == null || v is DBNull) return DBNull.Value;
			string s = v as string;
			if (s != null && s.Trim().Length == 0) return DBNull.Value;
			// Numbers convert in the current culture. For example, "300" in a ByteNumber field
			// throws OverflowException, which Validate reports.
			CultureInfo culture = CultureInfo.CurrentCulture;
			switch (f.FieldType)
			{
				case enuFieldType.ByteNumber: return Convert.ToByte(v, culture);
				case enuFieldType.IntegerNumber: return Convert.ToInt16(v, culture);
				case enuFieldType.LongNumber: return Convert.ToInt32(v, culture);
				case enuFieldType.SingleNumber: return Convert.ToSingle(v, culture);
				case enuFieldType.DoubleNumber: return Convert.ToDouble(v, culture);
				case enuFieldType.YesNo:
					if (s == null) return Convert.ToBoolean(v, culture);
					// Text "yes", "-1" or "1" gives true, "no" or "0" gives false in any case,
					// "true" and "false" too; anything else, such as "maybe", goes to
					// Convert.ToBoolean and throws FormatException.
					return new[] { "TRUE", "YES", "-1", "1" }.Contains(s.Trim().ToUpperInvariant()) || (new[] { "FALSE", "NO", "0" }.Contains(s.Trim().ToUpperInvariant()) ? false : Convert.ToBoolean(s, culture));
				case enuFieldType.DateTime:
					if (v is DateTime) return v;
					DateTime d;
					// Text is tried against dateFormat, timeFormat and both joined by a space.
					// "14:07" with "HH:mm" gives today at 14:07; other text falls back to the
					// current culture.
					if (DateTime.TryParseExact(s, new[] { dateFormat, timeFormat, dateFormat + " " + timeFormat }, CultureInfo.InvariantCulture, DateTimeStyles.None, out d)) return d;
					return Convert.ToDateTime(v, culture);
				default:
					// Text, Memo and the other types are written as strings.
					return Convert.ToString(v, culture);
			}
		}

		/// <summary>
		/// Checks that every field's value suits its column; the first that does not is reported
		/// (when bolShowMessage) and gets the focus (unless SkipFocusonValidate).
		/// </summary>
		public bool Validate(ref bool bolShowMessage)
		{
			// With no header there is nothing to check.
			if (run == null) return true;
			foreach (HeaderField f in run.Fields)
			{
				try
				{
					// ToDb is called only for its exceptions; its value is not kept.
					ToDb(f);
				}
				catch (Exception ex)
				{
					// Only conversion failures count as an invalid value; any other exception goes
					// on to the caller.
					if (ex is FormatException || ex is InvalidCastException || ex is OverflowException)
					{
						if (bolShowMessage) MessageBox.Show(this, "The value of " + f.FieldName.Replace("_", " ") + " is not valid.", "Header", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						Control box;
						if (!skipFocusonValidate && boxes.TryGetValue(f, out box)) box.Focus();
						// The check stops at the first bad field in collection order, not in
						// display order.
						return false;
					}
					throw;
				}
			}
			return true;
		}

		/// <summary>Reads the drop-down lists (FieldValues of FieldValuesDB, else of ConnData) for this inspection type.</summary>
		private void ReadFieldValues()
		{
			// A new map each time, so lists of an earlier inspection type never linger, even when
			// the read fails.
			valueLists = new Dictionary<string, KeyValuePair<string[], bool>>(StringComparer.OrdinalIgnoreCase);
			ADODB.Connection source = conn;
			// A separate file is used only when FieldValuesDB names one that exists; otherwise the
			// lists come from ConnData.
			bool own = fieldValuesDB.Length > 0 && File.Exists(fieldValuesDB);
			try
			{
				if (own)
				{
					source = new ADODB.Connection();
					source.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + fieldValuesDB);
				}
				// No ConnData and no separate file gives no lists.
				if (source == null) return;
				// InspectionType in FieldValues is a bit mask; a row with the Mainline bit lists
				// its values for both Mainline and Grout.
				int bit = inspectionType == enuInspectionType.Mainline || inspectionType == enuInspectionType.Grout ? (int)enuInspectionType.Mainline : (int)inspectionType;
				ADODB.Recordset rs = Select(source, "SELECT FieldName, FieldValue, Typed_Value, InspectionType FROM FieldValues");
				while (!rs.EOF)
				{
					object type = rs.Fields["InspectionType"].Value, name = rs.Fields["FieldName"].Value, list = rs.Fields["FieldValue"].Value, typed = rs.Fields["Typed_Value"].Value;
					// Rows with no type, name or list are skipped.
					if (!(type is DBNull) && (Convert.ToInt32(type) & bit) != 0 && !(name is DBNull) && !(list is DBNull))
					{
						string text = Convert.ToString(list);
						// "A;B;C" lists values; with "|", values and |descriptions| alternate.
						string[] parts = text.Split(';');
						// For example, "A;|Alpha|;B;|Beta|" splits into four parts and step 2
						// keeps A and B. Empty parts are dropped, so "A;;B" gives A and B.
						int step = text.Contains("|") ? 2 : 1;
						List<string> items = new List<string>();
						for (int i = 0; i < parts.Length; i += step)
							if (parts[i].Length > 0) items.Add(parts[i]);
						// A later row of the same name replaces an earlier one.
						valueLists[Convert.ToString(name)] = new KeyValuePair<string[], bool>(items.ToArray(), !(typed is DBNull) && Convert.ToBoolean(typed));
					}
					rs.MoveNext();
				}
				rs.Close();
			}
			catch (COMException)
			{
				// A data file without FieldValues gives plain boxes.
			}
			finally
			{
				// Only the connection opened here is closed; ConnData stays as the host left it.
				if (own && source != null && source.State == (int)ADODB.ObjectStateEnum.adStateOpen) source.Close();
			}
		}

		// ---- boxes ------------------------------------------------------------------------------

		private void Bind(HeaderRun newRun)
		{
			// Unhooks the old fields, so edits of a run the host still holds no longer mark this
			// header changed.
			if (run != null) foreach (HeaderField f in run.Fields) f.Changed = null;
			run = newRun;
			// Changes the host makes through Runs mark the header changed as well.
			if (run != null) foreach (HeaderField f in run.Fields) f.Changed = FieldChanged;
			BuildBoxes();
		}

		private void FieldChanged(HeaderField f)
		{
			headerChanged = true;
		}

		/// <summary>The field names in display order: those named in SortOrder first, then the rest in table order.</summary>
		private List<HeaderField> Ordered()
		{
			// For example, SortOrder "Date; RunID" with fields RunID, Street and Date gives Date,
			// RunID, Street. Unknown names are skipped and a name given twice counts once.
			List<HeaderField> all = run.Fields.Cast<HeaderField>().ToList();
			List<HeaderField> ordered = new List<HeaderField>();
			foreach (string name in sortOrder.Split(';'))
			{
				HeaderField f = all.FirstOrDefault(x => x.FieldName.Equals(name.Trim(), StringComparison.OrdinalIgnoreCase));
				if (f != null && !ordered.Contains(f)) ordered.Add(f);
			}
			ordered.AddRange(all.Where(f => !ordered.Contains(f)));
			return ordered;
		}

		private bool IsKey(HeaderField f)
		{
			string key;
			TableOf(inspectionType, out key);
			return f.FieldName.Equals(key, StringComparison.OrdinalIgnoreCase);
		}

		private void BuildBoxes()
		{
			table.SuspendLayout();
			// Old labels and boxes are disposed together with the handlers bound to the old
			// fields.
			foreach (Control c in table.Controls.Cast<Control>().ToList()) c.Dispose();
			table.Controls.Clear();
			boxes.Clear();
			if (run != null)
			{
				List<HeaderField> fields = Ordered();
				// For example, five fields in two columns give four table columns and three rows,
				// and the fifth field goes to column 0 of row 2.
				table.ColumnCount = Math.Max(1, columns) * 2;
				table.RowCount = (fields.Count + Math.Max(1, columns) - 1) / Math.Max(1, columns);
				for (int i = 0; i < fields.Count; i++)
				{
					HeaderField f = fields[i];
					int col = (i % Math.Max(1, columns)) * 2, row = i / Math.Max(1, columns);
					table.Controls.Add(new Label { Text = f.FieldName.Replace("_", " "), AutoSize = true, Anchor = AnchorStyles.Left }, col, row);
					Control box = MakeBox(f);
					boxes[f] = box;
					table.Controls.Add(box, col + 1, row);
				}
			}
			table.ResumeLayout();
			// The new boxes get their values only here, while refreshing stops them from counting
			// as edits.
			RefreshBoxes();
		}

		private Control MakeBox(HeaderField f)
		{
			Control box;
			KeyValuePair<string[], bool> list;
			// A YesNo field is always a check box, even when a list names it.
			if (f.FieldType == enuFieldType.YesNo)
			{
				CheckBox check = new CheckBox { AutoSize = true };
				// The box passes the text that Display gives a bool, so that BoxChanged can
				// compare them, and stores the bool itself.
				check.CheckedChanged += delegate { BoxChanged(f, check.Checked ? "True" : "False", check.Checked); };
				box = check;
			}
			else if (valueLists.TryGetValue(f.FieldName, out list))
			{
				ComboBox combo = new ComboBox { Width = 160, DropDownStyle = list.Value ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList };
				combo.Items.AddRange(list.Key);
				// Both events go through BoxChanged; the second one for the same text finds
				// Display equal and returns early.
				combo.TextChanged += delegate { BoxChanged(f, combo.Text, combo.Text); };
				combo.SelectedIndexChanged += delegate { BoxChanged(f, combo.Text, combo.Text); };
				box = combo;
			}
			else
			{
				// The key box is read-only, so its key can only change by loading or saving.
				TextBox text = new TextBox { Width = 160, ReadOnly = IsKey(f) };
				if (f.FieldType == enuFieldType.Memo) { text.Multiline = true; text.Height = 40; }
				else if (f.FieldType == enuFieldType.Text && f.Size > 0) text.MaxLength = f.Size;
				text.TextChanged += delegate { BoxChanged(f, text.Text, text.Text); };
				box = text;
			}
			box.Name = f.FieldName;
			box.Tag = f;
			// Tells the sinks which field the user moved to.
			box.Enter += delegate
			{
				string name = f.FieldName;
				foreach (__PTHeader s in Sinks) s.FieldFocusChanged(ref name);
			};
			// Passes the key code and the modifier mask from Shift.
			box.KeyDown += (s, e) => { short code = (short)e.KeyCode, shift = Shift(e.Modifiers); foreach (__PTHeader sink in Sinks) sink.KeyDown(ref code, ref shift); };
			box.KeyUp += (s, e) => { short code = (short)e.KeyCode, shift = Shift(e.Modifiers); foreach (__PTHeader sink in Sinks) sink.KeyUp(ref code, ref shift); };
			box.KeyPress += (s, e) =>
			{
				short ascii = (short)e.KeyChar;
				foreach (__PTHeader sink in Sinks) sink.KeyPress(ref ascii);
				// A sink may change the character through ref: 0 swallows the key, and any other
				// value, such as 65, is typed as that character ('A').
				if (ascii == 0) e.Handled = true; else e.KeyChar = (char)ascii;
			};
			return box;
		}

		/// <summary>A user's edit of a box: the field takes it, and HeaderChangedEvent tells the old and new text.</summary>
		private void BoxChanged(HeaderField f, string text, object value)
		{
			// Box changes made by RefreshBoxes are not user edits.
			if (refreshing) return;
			string old = Display(f);
			// The same text as shown changes nothing and raises no event.
			if (old == text) return;
			// Setting Data also calls Changed, but headerChanged is set here too for a field Bind
			// has not hooked.
			f.Data = value;
			headerChanged = true;
			foreach (__PTHeader s in Sinks) s.HeaderChangedEvent(true, f.FieldName, old, text);
		}

		private string Display(HeaderField f)
		{
			object v = f.Data;
			// Null and DBNull show as empty text.
			if (v == null || v is DBNull) return "";
			if (v is DateTime)
			{
				DateTime d = (DateTime)v;
				if (f.FieldName.Equals(currentTimeField, StringComparison.OrdinalIgnoreCase)) return d.ToString(timeFormat, CultureInfo.InvariantCulture);
				// The time field shows only timeFormat, a value at midnight only dateFormat, and
				// any other value both, such as the date followed by " 14:07".
				return d.TimeOfDay == TimeSpan.Zero ? d.ToString(dateFormat, CultureInfo.InvariantCulture) : d.ToString(dateFormat + " " + timeFormat, CultureInfo.InvariantCulture);
			}
			// Matches the text the check box passes to BoxChanged.
			if (v is bool) return (bool)v ? "True" : "False";
			return Convert.ToString(v, CultureInfo.CurrentCulture);
		}

		private static short Shift(Keys k)
		{
			// Shift 1, Control 2, Alt 4; Shift+Alt gives 5.
			return (short)(((k & Keys.Shift) != 0 ? 1 : 0) | ((k & Keys.Control) != 0 ? 2 : 0) | ((k & Keys.Alt) != 0 ? 4 : 0));
		}

		private static short Button(MouseButtons b)
		{
			// Left 1, Right 2, Middle 4, as a mask like Shift's.
			return (short)(((b & MouseButtons.Left) != 0 ? 1 : 0) | ((b & MouseButtons.Right) != 0 ? 2 : 0) | ((b & MouseButtons.Middle) != 0 ? 4 : 0));
		}

		/// <summary>
		/// Mouse events come only from the control's own surface; the boxes raise key and focus
		/// events.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e); short b = Button(e.Button), s = Shift(ModifierKeys); float x = e.X, y = e.Y; foreach (__PTHeader sink in Sinks) sink.MouseDown(ref b, ref s, ref x, ref y); }
		protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); short b = Button(e.Button), s = Shift(ModifierKeys); float x = e.X, y = e.Y; foreach (__PTHeader sink in Sinks) sink.MouseUp(ref b, ref s, ref x, ref y); }
		protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e); short b = Button(e.Button), s = Shift(ModifierKeys); float x = e.X, y = e.Y; foreach (__PTHeader sink in Sinks) sink.MouseMove(ref b, ref s, ref x, ref y); }

		/// <summary>Shows the fields' values (Runs) in their boxes, after the host changed them.</summary>
		public void RefreshBoxes()
		{
			// A field without a box, for example one the host added to Runs, needs a full rebuild;
			// BuildBoxes calls back here once every field has a box.
			if (run != null && run.Fields.Cast<HeaderField>().Any(f => !boxes.ContainsKey(f)))
			{
				BuildBoxes();
				return;
			}
			refreshing = true;
			try
			{
				foreach (KeyValuePair<HeaderField, Control> pair in boxes)
				{
					string text = Display(pair.Key);
					CheckBox check = pair.Value as CheckBox;
					ComboBox combo = pair.Value as ComboBox;
					TextBox box = pair.Value as TextBox;
					if (check != null)
					{
						// A check box is ticked for "True", "-1", "1" or "Yes".
						check.Checked = text == "True" || text == "-1" || text == "1" || text.Equals("Yes", StringComparison.OrdinalIgnoreCase);
						check.Enabled = !readOnly;
					}
					else if (combo != null)
					{
						// A value not in the list is added, so a DropDownList can still select and
						// show it.
						if (text.Length > 0 && !combo.Items.Contains(text)) combo.Items.Add(text);
						// Empty text gives index -1, which clears the selection.
						if (combo.DropDownStyle == ComboBoxStyle.DropDownList) combo.SelectedIndex = combo.Items.IndexOf(text);
						else combo.Text = text;
						combo.Enabled = !readOnly;
					}
					else
					{
						box.Text = text;
						// The key box stays read-only even when ReadOnly is off.
						box.ReadOnly = readOnly || IsKey(pair.Key);
					}
				}
			}
			finally
			{
				refreshing = false;
			}
		}

		/// <summary>Re-reads the drop-down lists and rebuilds the boxes.</summary>
		public void RefreshFieldValues()
		{
			ReadFieldValues();
			// New lists only take effect once the boxes are rebuilt.
			if (run != null) BuildBoxes();
		}

		/// <summary>Fills every field but the key with sample data of its type, for a demonstration.</summary>
		public void DemoFill()
		{
			if (run == null) return;
			int n = 0;
			foreach (HeaderField f in run.Fields)
			{
				// n counts the key too, so numbers follow collection position. The third field
				// gets 3 when it is a whole-number type and 3.5 when it is Single or Double.
				n++;
				if (IsKey(f)) continue;
				KeyValuePair<string[], bool> list;
				// A listed field takes its first item instead of typed sample data.
				if (valueLists.TryGetValue(f.FieldName, out list) && list.Key.Length > 0) { f.Data = list.Key[0]; continue; }
				switch (f.FieldType)
				{
					case enuFieldType.YesNo: f.Data = true; break;
					case enuFieldType.DateTime: f.Data = f.FieldName.Equals(currentTimeField, StringComparison.OrdinalIgnoreCase) ? DateTime.Now : DateTime.Today; break;
					case enuFieldType.ByteNumber:
					case enuFieldType.IntegerNumber:
					case enuFieldType.LongNumber: f.Data = n; break;
					case enuFieldType.SingleNumber:
					case enuFieldType.DoubleNumber: f.Data = n + 0.5; break;
					default:
						string text = "Demo " + f.FieldName.Replace("_", " ");
						// Cut to the column size; for example, size 8 turns "Demo Street" into
						// "Demo Str".
						f.Data = f.Size > 0 && text.Length > f.Size ? text.Substring(0, f.Size) : text;
						break;
				}
			}
			// Set directly because fields Bind has not hooked do not report their changes.
			headerChanged = true;
			RefreshBoxes();
		}

		/// <summary>Lets the user put the boxes in another order; true when the order changed.</summary>
		public bool ChangeSortOrder()
		{
			if (run == null) return false;
			List<string> before = Ordered().Select(f => f.FieldName).ToList();
			using (SortOrderDialog dialog = new SortOrderDialog(before))
			{
				if (dialog.ShowDialog(this) != DialogResult.OK) return false;
				List<string> after = dialog.Order;
				// An order the user left as it was changes nothing and returns false.
				if (after.SequenceEqual(before)) return false;
				// The stored order names every field, not only those named before.
				sortOrder = string.Join(";", after);
			}
			BuildBoxes();
			return true;
		}

		// ---- properties ----------------------------------------------------------------------

		public string DBPath { get { return dbPath; } set { dbPath = value ?? ""; } }

		/// <summary>
		/// The connection is only held; it is neither opened nor closed here.
		/// </summary>
		public void set_ConnData(ref ADODB.Connection p0) { conn = p0; }
		public ADODB.Connection get_ConnData() { return conn; }

		/// <summary>Lets go of ConnData (which the host closes); the header stays shown.</summary>
		public void ReleaseConnection() { conn = null; }

		/// <summary>
		/// Drops ConnData, unhooks the fields and clears the boxes.
		/// </summary>
		public void UserControl_Terminate()
		{
			ReleaseConnection();
			Bind(null);
		}

		public void set_InspectionType(ref enuInspectionType p0) { inspectionType = p0; }
		public enuInspectionType get_InspectionType() { return inspectionType; }

		public clsRun get_Runs() { return run; }
		/// <summary>
		/// The object must be a HeaderRun or the cast throws; null clears the boxes.
		/// </summary>
		public void set_Runs(object p0) { Bind((HeaderRun)p0); }

		public void set_SortOrder(ref string p0)
		{
			sortOrder = p0 ?? "";
			// Without a header the order is only stored, for the next BuildBoxes.
			if (run != null) BuildBoxes();
		}

		/// <summary>
		/// With a header this gives the order actually shown, including fields SortOrder does not
		/// name.
		/// </summary>
		public string get_SortOrder() { return run == null ? sortOrder : string.Join(";", Ordered().Select(f => f.FieldName)); }

		/// <summary>The run's MPEGPath field when it has one, else the value set.</summary>
		public string MPEGPath
		{
			get
			{
				HeaderField f = run == null ? null : run.Field("MPEGPath");
				// Shown as Display formats it, so a null field reads as empty.
				return f == null ? mpegPath : Display(f);
			}
			set
			{
				mpegPath = value ?? "";
				HeaderField f = run == null ? null : run.Field("MPEGPath");
				// The field's Changed marks the header changed; RefreshBoxes shows the new path.
				if (f != null) { f.Data = mpegPath; RefreshBoxes(); }
			}
		}

		public bool HeaderChanged { get { return headerChanged; } }

		public bool ReadOnly { get { return readOnly; } set { readOnly = value; RefreshBoxes(); } }

		public int Columns
		{
			get { return columns; }
			// Values below 1 become 1.
			set { columns = Math.Max(1, value); if (run != null) BuildBoxes(); }
		}

		public void set_FieldValuesDB(ref string p0) { fieldValuesDB = p0 ?? ""; }
		public string get_FieldValuesDB() { return fieldValuesDB; }
		public void set_CurrentDateField(ref string p0) { currentDateField = p0 ?? ""; }
		public string get_CurrentDateField() { return currentDateField; }
		public void set_CurrentTimeField(ref string p0) { currentTimeField = p0 ?? ""; }
		public string get_CurrentTimeField() { return currentTimeField; }
		/// <summary>
		/// Dates already shown take the new format at once.
		/// </summary>
		public void set_DateFormat(ref string p0) { dateFormat = p0; RefreshBoxes(); }
		public string get_DateFormat() { return dateFormat; }
		public void set_TimeFormat(ref string p0) { timeFormat = p0; RefreshBoxes(); }
		public string get_TimeFormat() { return timeFormat; }
		public void set_DiscNumber(ref string p0) { discNumber = p0; }
		public string get_DiscNumber() { return discNumber; }
		public void set_GradingEnabled(ref bool p0) { gradingEnabled = p0; }
		public bool get_GradingEnabled() { return gradingEnabled; }
		public void set_IsImperial(ref bool p0) { isImperial = p0; }
		public bool get_IsImperial() { return isImperial; }
		public void set_MACPInspectionLevel(ref int p0) { macpInspectionLevel = p0; }
		public int get_MACPInspectionLevel() { return macpInspectionLevel; }
		public void set_SkipFocusonValidate(ref bool p0) { skipFocusonValidate = p0; }
		public bool get_SkipFocusonValidate() { return skipFocusonValidate; }
		bool _PTHeader.get_AutoValidate() { return autoValidate; }
		void _PTHeader.set_AutoValidate(ref bool p0) { autoValidate = p0; }
		bool PTHeader___v0.get_AutoValidate() { return autoValidate; }
		void PTHeader___v0.set_AutoValidate(ref bool p0) { autoValidate = p0; }

		public string RunNumber { get { return runNumber; } set { runNumber = value; } }
		public string GISMap { get { return gisMap; } set { gisMap = value; } }
		public string EndFrame { get { return endFrame; } set { endFrame = value; } }
		public bool EmptyBoxes { get { return emptyBoxes; } set { emptyBoxes = value; } }

		stdole.StdFont PTHeader___v0.Font
		{
			// Converts between the OLE font the host uses and the control's .NET font.
			get { return (stdole.StdFont)OleFont.FromFont(base.Font); }
			set { if (value != null) base.Font = OleFont.ToFont(value); }
		}

		public bool FontBold
		{
			get { return base.Font.Bold; }
			// Only the bold bit changes; italic and the other styles stay.
			set { base.Font = new Font(base.Font, value ? base.Font.Style | FontStyle.Bold : base.Font.Style & ~FontStyle.Bold); }
		}

		public float FontSize
		{
			get { return base.Font.SizeInPoints; }
			set { base.Font = new Font(base.Font.FontFamily, value, base.Font.Style); }
		}

		BorderStyleSettings PTHeader___v0.BorderStyle
		{
			get { return borderStyle; }
			// Any setting but bsNone gives a single fixed border.
			set { borderStyle = value; base.BorderStyle = value == BorderStyleSettings.bsNone ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle; }
		}

		public AppearanceSettings Appearance { get; set; }
		/// <summary>
		/// Scroll steps are whole pixels, so the fraction is dropped.
		/// </summary>
		public double LargeChangeHorz { get { return HorizontalScroll.LargeChange; } set { HorizontalScroll.LargeChange = (int)value; } }
		public double LargeChangeVert { get { return VerticalScroll.LargeChange; } set { VerticalScroll.LargeChange = (int)value; } }
		public double SmallChangeHorz { get { return HorizontalScroll.SmallChange; } set { HorizontalScroll.SmallChange = (int)value; } }
		public double SmallChangeVert { get { return VerticalScroll.SmallChange; } set { VerticalScroll.SmallChange = (int)value; } }
	}
}
