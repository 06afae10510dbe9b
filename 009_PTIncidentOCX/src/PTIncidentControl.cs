// The PTIncident control of PTIncidentOCX (the product's own VB6 control, whose build is not in the repo):
// codes one incident (observation) of an inspection in the Details table of the data file on Connection:
// its condition code (from ConditionCodes), distance, clock positions, dimensions and comment, one box per
// Details column it knows that the file holds. Save writes the incident (BeforeSave can cancel, then
// AfterSave, and LogIncident for a new one); Admin edits the condition codes; ConfigureGPS sets up the GPS
// receiver (MiviTix.GPS). It is registered under PTIncidentClass's CLSID, so AxPTIncident creates it
// (through AxHosting.AxHost) as COM would, and it raises the __PTIncident events through its connection point.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Windows.Forms;
using AxHosting;

namespace PTIncidentOCX
{
    /// <summary>
    /// Keeps the incident as text per Details column in values and shows a box for each column the
    /// data file's Details table has. Box edits flow back into values, and values reach Details
    /// only on Save, converted by ToDb with each column's ADO type. Events go to every sink advised
    /// on the control's single connection point.
    /// </summary>
    [Guid("1F5451F9-C7E2-490F-B315-780ACFE4F443")]
    [ProgId("PTIncidentOCX.PTIncident")]
    [ClassInterface(ClassInterfaceType.None)]
    public class PTIncidentControl : UserControl, _PTIncident, IConnectionPointContainer
    {
        /// <summary>The Details columns the control codes, in the order it shows them.</summary>
        private static readonly string[] Fields = { "ConditionCode", "Footage", "Position_From", "Position_To", "Severity", "ModifierCode", "Dimension1", "Dimension2", "Percentage", "Intrusion", "Joint_Number", "Connection_Address", "Grout_Volume", "Pass_Fail", "VideoFrameNumber", "FrameID", "PanoramoFrame", "Comment" };

        /// <summary>
        /// The control's only connection point, for __PTIncident; FindConnectionPoint hands it out,
        /// and Sinks gives the sinks advised on it.
        /// </summary>
        private readonly ConnectionPoint events;
        /// <summary>
        /// Two columns: labels in column 0 and boxes in column 1; BuildEditors rebuilds the rows.
        /// </summary>
        private readonly TableLayoutPanel table;
        private readonly FlowLayoutPanel buttons;
        /// <summary>
        /// The current text of every field, keyed in any case. Getters, Check and Save read only
        /// this, so it keeps a field's value even when no box shows that field.
        /// </summary>
        private readonly Dictionary<string, string> values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Holds only the boxes currently laid out, one for each entry of Fields that Details has.
        /// </summary>
        private readonly Dictionary<string, Control> editors = new Dictionary<string, Control>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Holds Details column types, filled by set_Connection. While it is empty, BuildEditors
        /// lays out no boxes and the FieldSpacingY setter does not rebuild.
        /// </summary>
        private Dictionary<string, ADODB.DataTypeEnum> columns = new Dictionary<string, ADODB.DataTypeEnum>(StringComparer.OrdinalIgnoreCase);
        private List<ConditionCode> codes = new List<ConditionCode>();
        private ADODB.Connection conn;
        private MiviTix.GPSDevice gps;
        private Font labelFont;
        /// <summary>
        /// loading is true while SetValue writes into a box, so the box's change handlers don't
        /// write that text back into values.
        /// </summary>
        private bool loading, enabled = true, readOnly, saveVisible = true, tabOnEnter, metric, debugMode, flagEnabled, showListOnFlag;
        private bool useFrameID, defaultCameraDirIsUpstream, measuredFromUp, cameraUpstream, continuous;
        /// <summary>
        /// fieldSpacingY is the top and bottom margin, in pixels, of each label and box.
        /// </summary>
        private int detailID, inspectionID, helpContextID, helpContextID2, fieldSpacingY = 3;
        /// <summary>
        /// Stored only; iLocationTo is not one of the Details fields Save writes.
        /// </summary>
        private float locationTo;
        private InspectionType inspectionType = InspectionType.Mainline;
        private CameraDirStyles cameraDirectionStyle;
        private ContinuousMode continuousMode;
        private string cursorPosition = "", helpFile = "", pacpLogicDB = "", videoHash = "";

        public PTIncidentControl()
        {
            events = new ConnectionPoint(this, typeof(__PTIncident));
            // An own font and colour, so that the host (which reads them from here) is never asked back.
            base.Font = new Font(Control.DefaultFont, FontStyle.Regular);
            base.BackColor = SystemColors.Control;
            table = new TableLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, ColumnCount = 2, Padding = new Padding(4) };
            buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 34, FlowDirection = FlowDirection.RightToLeft };
            Button cancel = new Button { Name = "cmdCancel", Text = "Cancel" };
            Button save = new Button { Name = "cmdSave", Text = "Save" };
            // Both buttons call the same public methods that the host calls.
            cancel.Click += delegate { Cancel(); };
            save.Click += delegate { Save(); };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(save);
            Controls.Add(table);
            Controls.Add(buttons);
        }

        /// <summary>
        /// Resolved by ConnectionPoint.Find against events; __PTIncident_EventProvider calls this
        /// with __PTIncident's GUID.
        /// </summary>
        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP) { ppCP = ConnectionPoint.Find(riid, events); }
        /// <summary>
        /// Only lookup by IID is served; enumerating throws NotImplementedException.
        /// </summary>
        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }

        /// <summary>
        /// The sinks advised on events, as __PTIncident; each event is raised by looping over them
        /// in order.
        /// </summary>
        private List<__PTIncident> Sinks { get { return events.Sinks<__PTIncident>(); } }

        /// <summary>
        /// Connection is usable only when it is set and its State equals adStateOpen; State is
        /// compared as an int.
        /// </summary>
        private bool Connected { get { return conn != null && conn.State == (int)ADODB.ObjectStateEnum.adStateOpen; } }

        /// <summary>
        /// Builds a new Command for each call and passes values as the parameter array, bound in
        /// order to the ? placeholders. RecordsAffected comes back through count, read as 0 when it
        /// is null.
        /// </summary>
        private static ADODB.Recordset Execute(ADODB.Connection connection, string sql, out int affected, params object[] values)
        {
            ADODB.Command cmd = new ADODB.Command();
            cmd.ActiveConnection = connection;
            cmd.CommandText = sql;
            object count;
            object parameters = values;
            ADODB.Recordset rs = cmd.Execute(out count, ref parameters);
            affected = count == null ? 0 : Convert.ToInt32(count);
            return rs;
        }

        /// <summary>
        /// For reads; the caller moves through the recordset and closes it.
        /// </summary>
        internal static ADODB.Recordset Select(ADODB.Connection connection, string sql, params object[] values)
        {
            int affected;
            return Execute(connection, sql, out affected, values);
        }

        /// <summary>
        /// For writes; the affected count is how Save detects a missing row and how DeleteIncident
        /// knows a row went.
        /// </summary>
        internal static int Run(ADODB.Connection connection, string sql, params object[] values)
        {
            int affected;
            Execute(connection, sql, out affected, values);
            return affected;
        }

        /// <summary>A column's value as text (empty for Null).</summary>
        internal static string Display(object v)
        {
            if (v == null || v is DBNull) return "";
            if (v is bool) return (bool)v ? "True" : "False";
            // Uses the current culture, so 2.5 shows as "2,5" where the comma is the decimal
            // separator.
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        /// <summary>Text as a column of that type takes it (DBNull when empty); throws when it does not convert.</summary>
        internal static object ToDb(string text, ADODB.DataTypeEnum type)
        {
            // Empty or blank text becomes DBNull, so clearing a box stores Null.
            if (text == null || text.Trim().Length == 0) return DBNull.Value;
            CultureInfo culture = CultureInfo.CurrentCulture;
            switch (type)
            {
                case ADODB.DataTypeEnum.adBoolean:
                    string t = text.Trim().ToUpperInvariant();
                    // "TRUE", "YES", "-1" and "1" give true, and "FALSE", "NO" and "0" give false,
                    // in any case and with spaces trimmed. Other text goes through
                    // Convert.ToBoolean, which throws FormatException for text such as "maybe".
                    return t == "TRUE" || t == "YES" || t == "-1" || t == "1" || (t == "FALSE" || t == "NO" || t == "0" ? false : Convert.ToBoolean(text, culture));
                case ADODB.DataTypeEnum.adTinyInt:
                case ADODB.DataTypeEnum.adUnsignedTinyInt:
                case ADODB.DataTypeEnum.adSmallInt:
                case ADODB.DataTypeEnum.adInteger:
                case ADODB.DataTypeEnum.adBigInt:
                    // Every integer type converts to Int32, so "3.5" throws FormatException and a
                    // value beyond Int32 throws OverflowException, even for adBigInt.
                    return Convert.ToInt32(text, culture);
                case ADODB.DataTypeEnum.adSingle:
                case ADODB.DataTypeEnum.adDouble:
                case ADODB.DataTypeEnum.adCurrency:
                case ADODB.DataTypeEnum.adNumeric:
                case ADODB.DataTypeEnum.adDecimal:
                    // Uses current-culture parsing, so the same text can give different numbers
                    // under different regional settings.
                    return Convert.ToDouble(text, culture);
                case ADODB.DataTypeEnum.adDate:
                    return Convert.ToDateTime(text, culture);
                default:
                    // Text and any other type pass through untrimmed; trimming above only decides
                    // emptiness.
                    return text;
            }
        }

        // ---- the data file --------------------------------------------------------------------------

        public ADODB.Connection get_Connection() { return conn; }

        /// <summary>Takes the data file: reads its condition codes and the columns of Details, and shows a box for each.</summary>
        public void set_Connection(ref ADODB.Connection p0)
        {
            // Stored even when it is not open, so the getter returns it.
            conn = p0;
            // With a closed connection nothing is read, and the earlier codes and boxes stay.
            if (!Connected) return;
            // Codes are read before BuildEditors so the new combo box gets the list.
            ReadCodes();
            columns = new Dictionary<string, ADODB.DataTypeEnum>(StringComparer.OrdinalIgnoreCase);
            // Only the field list of this query is read, to learn which Details columns exist and
            // their types.
            ADODB.Recordset rs = Select(conn, "SELECT * FROM Details WHERE DetailID = ?", 0);
            foreach (ADODB.Field f in rs.Fields) columns[f.Name] = f.Type;
            rs.Close();
            BuildEditors();
            // Shows the DetailID set before the connection, or an empty incident.
            LoadIncident();
        }

        /// <summary>Lets go of Connection (which the host closes); the incident stays shown.</summary>
        public void ReleaseConnection() { conn = null; }

        /// <summary>
        /// Reads category colours, then every code sorted by code, and swaps the list into the
        /// combo box if one exists.
        /// </summary>
        private void ReadCodes()
        {
            Dictionary<string, uint> colors = new Dictionary<string, uint>(StringComparer.OrdinalIgnoreCase);
            try
            {
                ADODB.Recordset cats = Select(conn, "SELECT * FROM ConditionCategories");
                while (!cats.EOF)
                {
                    object color = cats.Fields["Color"].Value;
                    // Colours are keyed by category text. The stored Int32 is reinterpreted as
                    // unsigned, so -1 becomes 0xFFFFFFFF, and Null becomes 0.
                    colors[Display(cats.Fields["ConditionCategory"].Value)] = color is DBNull ? 0u : unchecked((uint)Convert.ToInt32(color));
                    cats.MoveNext();
                }
                cats.Close();
            }
            catch (COMException)
            {
                // A data file without categories lists its codes without colours.
            }
            // An error from here on is not caught; codes and the combo keep their old list.
            List<ConditionCode> list = new List<ConditionCode>();
            ADODB.Recordset rs = Select(conn, "SELECT * FROM ConditionCodes ORDER BY ConditionCode");
            while (!rs.EOF)
            {
                string category = Display(rs.Fields["ConditionCategory"].Value);
                uint color;
                // An unknown category, or no categories at all, leaves color at 0.
                colors.TryGetValue(category, out color);
                // The id is the code's position in sorted order, so the third code gets 3.
                list.Add(new ConditionCode(list.Count + 1, Display(rs.Fields["ConditionCode"].Value), Display(rs.Fields["Description"].Value), category, color));
                rs.MoveNext();
            }
            rs.Close();
            codes = list;
            // There is no combo box before the first BuildEditors; that method fills its own from
            // codes.
            ComboBox box = Editor("ConditionCode") as ComboBox;
            if (box != null)
            {
                // The code is read before the items are replaced and put back by SetValue, which
                // selects the matching object in the new list.
                string code = Value("ConditionCode");
                box.Items.Clear();
                box.Items.AddRange(codes.ToArray());
                SetValue("ConditionCode", code);
            }
        }

        /// <summary>The codes the control offers, from the data file's ConditionCodes.</summary>
        public IList<ConditionCode> Codes { get { return codes.AsReadOnly(); } }

        private string KeyColumn
        {
            // Manhole uses MHID, Lateral uses ConnectionID, and any other type uses RunID.
            get { return inspectionType == InspectionType.Manhole ? "MHID" : inspectionType == InspectionType.Lateral ? "ConnectionID" : "RunID"; }
        }

        /// <summary>Shows incident DetailID (a new, empty one when there is none).</summary>
        private void LoadIncident()
        {
            // Every field is emptied first, so a missing row or no connection leaves the boxes
            // blank.
            foreach (string name in Fields) SetValue(name, "");
            // A DetailID of 0 or less means a new incident, which stays empty.
            if (!Connected || detailID <= 0) return;
            ADODB.Recordset rs = Select(conn, "SELECT * FROM Details WHERE DetailID = ?", detailID);
            // An unknown DetailID resets to 0 so the next Save inserts. Otherwise only columns
            // listed in Fields are copied; any other Details columns are ignored.
            if (rs.EOF) detailID = 0;
            else foreach (ADODB.Field f in rs.Fields) if (Fields.Contains(f.Name, StringComparer.OrdinalIgnoreCase)) SetValue(f.Name, Display(f.Value));
            rs.Close();
        }

        /// <summary>
        /// Writes the incident to Details: checks it (Validate), asks the host (BeforeSave, which can
        /// cancel), updates its row or adds one to the inspection (InspectionType, InspectionID), then
        /// tells the host (AfterSave, and LogIncident when the incident is new).
        /// </summary>
        public void Save()
        {
            // Unlike a failed check, a missing connection throws to the caller.
            if (!Connected) throw new InvalidOperationException("No inspection data file is connected.");
            string problem;
            // A failed check shows its message and returns before any event or write.
            if (!Check(out problem))
            {
                MessageBox.Show(this, problem, "Incident", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            bool cancel = false;
            // Every sink gets the same flag, so a later sink sees, and can undo, what an earlier
            // one set; only the final value counts.
            foreach (__PTIncident s in Sinks) s.BeforeSave(ref cancel);
            if (cancel) return;
            // Fields that Details has, in Fields order, with their converted values kept parallel
            // in data.
            List<string> names = Fields.Where(columns.ContainsKey).ToList();
            List<object> data = names.Select(n => ToDb(Value(n), columns[n])).ToList();
            // The key column is written only when Details has it, and it gets InspectionID on
            // updates too, so a saved row always belongs to the current inspection.
            if (columns.ContainsKey(KeyColumn))
            {
                names.Add(KeyColumn);
                data.Add(inspectionID);
            }
            bool added = detailID <= 0;
            if (!added)
            {
                // DetailID is appended for the WHERE clause and removed afterwards, so an INSERT
                // gets the same list. With names ConditionCode, Footage and RunID, the UPDATE
                // takes four parameters and the INSERT takes three.
                data.Add(detailID);
                // An UPDATE that hits no row, for example because the row was deleted elsewhere,
                // falls through to an INSERT.
                added = Run(conn, "UPDATE Details SET " + string.Join(", ", names.Select(n => "[" + n + "] = ?")) + " WHERE DetailID = ?", data.ToArray()) == 0;
                data.RemoveAt(data.Count - 1);
            }
            if (added)
            {
                Run(conn, "INSERT INTO Details (" + string.Join(", ", names.Select(n => "[" + n + "]")) + ") VALUES (" + string.Join(", ", names.Select(n => "?")) + ")", data.ToArray());
                // Reads the last identity value the connection generated, so the control now shows
                // the new row.
                ADODB.Recordset rs = Select(conn, "SELECT @@IDENTITY");
                detailID = Convert.ToInt32(rs.Fields[0].Value);
                rs.Close();
            }
            // AfterSave goes out on every save; LogIncident follows it only for an inserted row.
            foreach (__PTIncident s in Sinks) s.AfterSave();
            if (added) foreach (__PTIncident s in Sinks) s.LogIncident();
        }

        /// <summary>Drops the edits: the saved incident is shown again (an empty one when new).</summary>
        public void Cancel()
        {
            // Reloads the saved incident; without a connection this empties every field. The
            // Cancel event then goes to each sink.
            LoadIncident();
            foreach (__PTIncident s in Sinks) s.Cancel();
        }

        /// <summary>Starts a new, empty incident.</summary>
        public void Clear()
        {
            // Unlike Cancel, this raises no event.
            detailID = 0;
            LoadIncident();
        }

        /// <summary>Deletes incident lngDetailID from Details; true when it was there.</summary>
        public bool DeleteIncident(ref int lngDetailID)
        {
            // Returns false without a connection. The shown incident is cleared only when it is
            // the one removed.
            if (!Connected) return false;
            bool deleted = Run(conn, "DELETE FROM Details WHERE DetailID = ?", lngDetailID) > 0;
            if (deleted && lngDetailID == detailID) Clear();
            return deleted;
        }

        /// <summary>Reads the condition codes and the incident from the data file again.</summary>
        void _PTIncident.Refresh()
        {
            // Codes are re-read only when connected, while LoadIncident runs regardless and
            // empties the fields when disconnected.
            if (Connected) ReadCodes();
            LoadIncident();
        }

        bool _PTIncident.Validate()
        {
            string problem;
            // The same checks as Save, giving only the result, with no message shown.
            return Check(out problem);
        }

        /// <summary>The incident's rules: a condition code of the list, numbers where the column holds numbers, clock positions 1 to 12.</summary>
        private bool Check(out string problem)
        {
            string code = Value("ConditionCode");
            problem = null;
            // The code must be set and must match a listed code, ignoring case.
            if (code.Length == 0) problem = "Choose a condition code.";
            else if (!codes.Any(c => c.get_ConditionCode().Equals(code, StringComparison.OrdinalIgnoreCase))) problem = "'" + code + "' is not a condition code of this data file.";
            foreach (string name in new[] { "Position_From", "Position_To" })
            {
                int hour;
                string text = Value(name);
                // Empty positions pass, while "0", "13" and "3.5" fail. problem keeps only the
                // first failure found.
                if (problem == null && text.Length > 0 && (!int.TryParse(text, out hour) || hour < 1 || hour > 12)) problem = name.Replace("_", " ") + " is a clock position from 1 to 12.";
            }
            foreach (string name in Fields.Where(columns.ContainsKey))
            {
                if (problem != null) break;
                // Tries each shown field against its column type, the condition code included. The
                // first failure is named with spaces, for example "Grout Volume".
                try { ToDb(Value(name), columns[name]); }
                catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException) { problem = "The value of " + name.Replace("_", " ") + " is not valid."; }
            }
            return problem == null;
        }

        // ---- dialogs -------------------------------------------------------------------------------

        /// <summary>The incident configuration: edits the data file's condition codes.</summary>
        public void Admin()
        {
            // Throws to the caller without a connection, like Save.
            if (!Connected) throw new InvalidOperationException("No inspection data file is connected.");
            using (IncidentAdmin dialog = new IncidentAdmin(conn))
            {
                // Only OK re-reads the codes. The using block disposes the dialog either way.
                if (dialog.ShowDialog(this) == DialogResult.OK) ReadCodes();
            }
        }

        /// <summary>The GPS receiver the control uses (its settings are kept by MiviTix.GPS).</summary>
        public MiviTix.GPSDevice GPS
        {
            // Created on first use and then reused.
            get { return gps ?? (gps = new MiviTix.GPSDevice()); }
        }

        /// <summary>Sets up the GPS receiver: port, connection test, units and decimals.</summary>
        public void ConfigureGPS()
        {
            using (MiviTix.GPSConfigure dialog = new MiviTix.GPSConfigure())
            {
                // The dialog works on this receiver while it is shown; the reference is cleared
                // afterwards so the dialog no longer holds it.
                dialog.gobjPTGPS = GPS;
                dialog.ShowDialog(this);
                dialog.gobjPTGPS = null;
            }
        }

        public void ShowDefectList()
        {
            // Does nothing when Details has no ConditionCode column, because then there is no
            // combo box.
            ComboBox box = Editor("ConditionCode") as ComboBox;
            if (box != null) { box.Focus(); box.DroppedDown = true; }
        }

        public void UserControl_Terminate()
        {
            ReleaseConnection();
            // The connection is only dropped, not closed; the GPS port is closed only when open.
            if (gps != null && gps.IsOpen) gps.COMPortClose();
        }

        // ---- the boxes -----------------------------------------------------------------------------

        private Control Editor(string name)
        {
            Control c;
            // Null when no box shows that field.
            return editors.TryGetValue(name, out c) ? c : null;
        }

        private string Value(string name)
        {
            string v;
            // Unknown fields read as "".
            return values.TryGetValue(name, out v) ? v : "";
        }

        private void SetValue(string name, string text)
        {
            // values is written first, so a field without a box still keeps its text; null is
            // stored as "".
            values[name] = text ?? "";
            Control box = Editor(name);
            if (box == null) return;
            // Set so that the change handlers ignore this write; the finally block resets it even
            // if a write throws.
            loading = true;
            try
            {
                ComboBox combo = box as ComboBox;
                // A code in the list selects its object; an unknown code, such as one typed by
                // hand, is shown as plain text.
                ConditionCode item = combo == null ? null : codes.FirstOrDefault(c => c.get_ConditionCode().Equals(values[name], StringComparison.OrdinalIgnoreCase));
                if (item != null) combo.SelectedItem = item;
                else box.Text = values[name];
            }
            finally
            {
                loading = false;
            }
        }

        private void BuildEditors()
        {
            table.SuspendLayout();
            // A copy is iterated because disposing a child removes it from table.Controls.
            foreach (Control c in table.Controls.Cast<Control>().ToList()) c.Dispose();
            table.Controls.Clear();
            editors.Clear();
            int row = 0;
            foreach (string name in Fields.Where(columns.ContainsKey))
            {
                // Underscores show as spaces, so "Position_From" is labelled "Position From".
                Label label = new Label { Text = name == "ConditionCode" ? "Condition Code" : name.Replace("_", " "), AutoSize = true, Anchor = AnchorStyles.Left, Margin = new Padding(3, fieldSpacingY, 3, fieldSpacingY) };
                if (labelFont != null) label.Font = labelFont;
                Control box;
                if (name == "ConditionCode")
                {
                    // DropDown style lets the user type a code that is not in the list; Check
                    // rejects it on save.
                    ComboBox combo = new ComboBox { Width = 260, DropDownStyle = ComboBoxStyle.DropDown };
                    combo.Items.AddRange(codes.ToArray());
                    // A selection stores the chosen code. Typed text with no selection stores the
                    // part before " - ", so "A1 - Root" stores "A1".
                    combo.SelectedIndexChanged += delegate { if (!loading && combo.SelectedItem != null) values[name] = ((ConditionCode)combo.SelectedItem).get_ConditionCode(); };
                    combo.TextChanged += delegate { if (!loading && combo.SelectedItem == null) values[name] = combo.Text.Split(new[] { " - " }, StringSplitOptions.None)[0].Trim(); };
                    box = combo;
                }
                else
                {
                    // The initial ReadOnly; ApplyReadOnly sets it again after the layout.
                    TextBox text = new TextBox { Width = name == "Comment" ? 260 : 100, ReadOnly = readOnly };
                    if (name == "Comment") { text.Multiline = true; text.Height = 48; }
                    text.TextChanged += delegate { if (!loading) values[name] = text.Text; };
                    box = text;
                }
                box.Name = name;
                box.Margin = new Padding(3, fieldSpacingY, 3, fieldSpacingY);
                box.Enter += delegate
                {
                    // Copied into a local because the event passes it by reference; whatever a
                    // sink writes back is ignored.
                    string field = name;
                    foreach (__PTIncident s in Sinks) s.FieldFocusChanged(ref field);
                };
                // With TabOnEnter, Enter moves to the next box, except in the multiline Comment,
                // where it adds a line. Suppressing the key stops the Enter from also reaching the
                // box.
                box.KeyDown += (s, e) => { if (tabOnEnter && e.KeyCode == Keys.Enter && !(box is TextBox && ((TextBox)box).Multiline)) { SelectNextControl(box, true, true, true, true); e.SuppressKeyPress = true; } };
                editors[name] = box;
                table.Controls.Add(label, 0, row);
                table.Controls.Add(box, 1, row);
                row++;
            }
            // One row a box, then a filler row that takes the rest of the height.
            table.RowCount = row + 1;
            table.RowStyles.Clear();
            for (int i = 0; i < row; i++) table.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            table.RowStyles.Add(new RowStyle(SizeType.Percent, 100));
            table.ResumeLayout();
            // Puts every stored value into the new boxes; fields without a box just keep their
            // text.
            foreach (string name in Fields) SetValue(name, Value(name));
            ApplyReadOnly();
        }

        private void ApplyReadOnly()
        {
            foreach (Control box in editors.Values)
            {
                // Text boxes become read-only but stay selectable, while the combo box is
                // disabled.
                if (box is TextBox) ((TextBox)box).ReadOnly = readOnly;
                else box.Enabled = !readOnly;
            }
            // Found by the Name given in the constructor. Cancel stays enabled.
            buttons.Controls["cmdSave"].Enabled = !readOnly;
        }

        private static short Shift(Keys k)
        {
            // Shift is 1, Ctrl 2 and Alt 4, so Ctrl+Shift gives 3.
            return (short)(((k & Keys.Shift) != 0 ? 1 : 0) | ((k & Keys.Control) != 0 ? 2 : 0) | ((k & Keys.Alt) != 0 ? 4 : 0));
        }

        private static short Button(MouseButtons b)
        {
            // Left is 1, Right 2 and Middle 4.
            return (short)(((b & MouseButtons.Left) != 0 ? 1 : 0) | ((b & MouseButtons.Right) != 0 ? 2 : 0) | ((b & MouseButtons.Middle) != 0 ? 4 : 0));
        }

        /// <summary>
        /// Raised only for clicks on the control's own surface, not on its boxes. Coordinates are
        /// in pixels, passed as floats.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e); short b = Button(e.Button), s = Shift(ModifierKeys); float x = e.X, y = e.Y; foreach (__PTIncident sink in Sinks) sink.MouseDown(ref b, ref s, ref x, ref y); }
        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); short b = Button(e.Button), s = Shift(ModifierKeys); float x = e.X, y = e.Y; foreach (__PTIncident sink in Sinks) sink.MouseUp(ref b, ref s, ref x, ref y); }

        // ---- properties ----------------------------------------------------------------------------

        public int get_DetailID() { return detailID; }
        /// <summary>Shows incident p0 of the data file (0 for a new one).</summary>
        public void set_DetailID(ref int p0) { detailID = p0; LoadIncident(); }
        public InspectionType get_InspectionType() { return inspectionType; }
        /// <summary>
        /// Read only by Save for the key column; setting it does not reload.
        /// </summary>
        public void set_InspectionType(ref InspectionType p0) { inspectionType = p0; }
        public int get_InspectionID() { return inspectionID; }
        public void set_InspectionID(ref int p0) { inspectionID = p0; }

        public string get_iCode() { return Value("ConditionCode"); }
        public void set_iCode(ref string p0) { SetValue("ConditionCode", p0); }
        /// <summary>
        /// Empty or unparsable text reads as 0, parsed in the current culture.
        /// </summary>
        public float get_iLocation() { float v; return float.TryParse(Value("Footage"), NumberStyles.Float, CultureInfo.CurrentCulture, out v) ? v : 0; }
        /// <summary>
        /// Written in the current culture so that the getter parses it back.
        /// </summary>
        public void set_iLocation(ref float p0) { SetValue("Footage", p0.ToString(CultureInfo.CurrentCulture)); }
        /// <summary>
        /// Stored only; not written to Details.
        /// </summary>
        public float get_iLocationTo() { return locationTo; }
        public void set_iLocationTo(ref float p0) { locationTo = p0; }
        public string get_iPositionFrom() { return Value("Position_From"); }
        public void set_iPositionFrom(ref string p0) { SetValue("Position_From", p0); }
        public string get_iPositionTo() { return Value("Position_To"); }
        public void set_iPositionTo(ref string p0) { SetValue("Position_To", p0); }
        public string get_iSeverity() { return Value("Severity"); }
        public void set_iSeverity(ref string p0) { SetValue("Severity", p0); }
        public string get_iModifier() { return Value("ModifierCode"); }
        public void set_iModifier(ref string p0) { SetValue("ModifierCode", p0); }
        public string get_iServiceAddress() { return Value("Connection_Address"); }
        public void set_iServiceAddress(ref string p0) { SetValue("Connection_Address", p0); }
        public string get_iJoint() { return Value("Joint_Number"); }
        public void set_iJoint(ref string p0) { SetValue("Joint_Number", p0); }
        public string get_iDimension() { return Value("Dimension1"); }
        public void set_iDimension(ref string p0) { SetValue("Dimension1", p0); }
        public string get_iDimension2() { return Value("Dimension2"); }
        public void set_iDimension2(ref string p0) { SetValue("Dimension2", p0); }
        public string get_iIntrusion() { return Value("Intrusion"); }
        public void set_iIntrusion(ref string p0) { SetValue("Intrusion", p0); }
        public string get_iPercentage() { return Value("Percentage"); }
        public void set_iPercentage(ref string p0) { SetValue("Percentage", p0); }
        public string get_iGroutVolume() { return Value("Grout_Volume"); }
        public void set_iGroutVolume(ref string p0) { SetValue("Grout_Volume", p0); }
        public string get_iComment() { return Value("Comment"); }
        public void set_iComment(ref string p0) { SetValue("Comment", p0); }
        public string get_iPanoramoFrame() { return Value("PanoramoFrame"); }
        public void set_iPanoramoFrame(ref string p0) { SetValue("PanoramoFrame", p0); }
        public int get_iFrame() { int v; return int.TryParse(Value("VideoFrameNumber"), out v) ? v : 0; }
        /// <summary>
        /// Written with invariant digits; the getter gives 0 for text that is not an integer.
        /// </summary>
        public void set_iFrame(ref int p0) { SetValue("VideoFrameNumber", p0.ToString(CultureInfo.InvariantCulture)); }
        public string get_iFrameID() { return Value("FrameID"); }
        public void set_iFrameID(ref string p0) { SetValue("FrameID", p0); }
        /// <summary>
        /// Pass_Fail holds "P" or "F", in any case.
        /// </summary>
        public bool get_iTestPass() { return Value("Pass_Fail").Equals("P", StringComparison.OrdinalIgnoreCase); }
        /// <summary>
        /// Setting false clears Pass_Fail only when it is "P", so set_iTestPass(false) leaves an
        /// "F" alone; set_iTestFail does the same for "F".
        /// </summary>
        public void set_iTestPass(ref bool p0) { if (p0) SetValue("Pass_Fail", "P"); else if (get_iTestPass()) SetValue("Pass_Fail", ""); }
        public bool get_iTestFail() { return Value("Pass_Fail").Equals("F", StringComparison.OrdinalIgnoreCase); }
        public void set_iTestFail(ref bool p0) { if (p0) SetValue("Pass_Fail", "F"); else if (get_iTestFail()) SetValue("Pass_Fail", ""); }
        /// <summary>
        /// These three are stored only and not written to Details.
        /// </summary>
        public bool get_iContinuous() { return continuous; }
        public void set_iContinuous(ref bool p0) { continuous = p0; }
        public bool get_iMeasuredFromUp() { return measuredFromUp; }
        public void set_iMeasuredFromUp(ref bool p0) { measuredFromUp = p0; }
        public bool get_iCameraUpstream() { return cameraUpstream; }
        public void set_iCameraUpstream(ref bool p0) { cameraUpstream = p0; }

        bool _PTIncident.get_Enabled() { return enabled; }
        /// <summary>
        /// Kept separately and applied to the UserControl, which disables every box and button
        /// inside it.
        /// </summary>
        void _PTIncident.set_Enabled(ref bool p0) { enabled = p0; base.Enabled = p0; }
        public bool get_ReadOnly() { return readOnly; }
        /// <summary>
        /// Applied to the boxes already laid out and used for any built later.
        /// </summary>
        public void set_ReadOnly(ref bool p0) { readOnly = p0; ApplyReadOnly(); }
        public bool get_SaveVisible() { return saveVisible; }
        /// <summary>
        /// Hides the whole button row, Cancel included.
        /// </summary>
        public void set_SaveVisible(ref bool p0) { saveVisible = p0; buttons.Visible = p0; }
        public bool get_TabOnEnter() { return tabOnEnter; }
        public void set_TabOnEnter(ref bool p0) { tabOnEnter = p0; }
        public int get_FieldSpacingY() { return fieldSpacingY; }
        /// <summary>
        /// Rebuilds only after the columns are known; before that, the first BuildEditors uses the
        /// new spacing.
        /// </summary>
        public void set_FieldSpacingY(ref int p0) { fieldSpacingY = p0; if (columns.Count > 0) BuildEditors(); }

        /// <summary>
        /// Converted from the label font, or from the control's font when none is set.
        /// </summary>
        public stdole.StdFont get_LabelFont() { return (stdole.StdFont)OleFont.FromFont(labelFont ?? base.Font); }
        public void set_LabelFont(ref stdole.StdFont p0)
        {
            labelFont = OleFont.ToFont(p0);
            // Labels fall back to the control's font when the conversion gives null; BuildEditors
            // applies labelFont to new labels.
            foreach (Label label in table.Controls.OfType<Label>()) label.Font = labelFont ?? base.Font;
        }

        /// <summary>
        /// This property and those down to VideoHash are stored and returned as given; nothing else
        /// in the control reads them.
        /// </summary>
        public bool get_Metric() { return metric; }
        public void set_Metric(ref bool p0) { metric = p0; }
        public bool get_DebugMode() { return debugMode; }
        public void set_DebugMode(ref bool p0) { debugMode = p0; }
        public bool get_FlagEnabled() { return flagEnabled; }
        public void set_FlagEnabled(ref bool p0) { flagEnabled = p0; }
        public bool get_ShowListOnFlag() { return showListOnFlag; }
        public void set_ShowListOnFlag(ref bool p0) { showListOnFlag = p0; }
        public bool get_UseFrameID() { return useFrameID; }
        public void set_UseFrameID(ref bool p0) { useFrameID = p0; }
        public bool get_DefaultCameraDirIsUpstream() { return defaultCameraDirIsUpstream; }
        public void set_DefaultCameraDirIsUpstream(ref bool p0) { defaultCameraDirIsUpstream = p0; }
        public CameraDirStyles get_CameraDirectionStyle() { return cameraDirectionStyle; }
        public void set_CameraDirectionStyle(ref CameraDirStyles p0) { cameraDirectionStyle = p0; }
        public ContinuousMode get_CurrentContinuousMode() { return continuousMode; }
        public void set_CurrentContinuousMode(ref ContinuousMode p0) { continuousMode = p0; }
        public string get_CursorPosition() { return cursorPosition; }
        public void set_CursorPosition(ref string p0) { cursorPosition = p0; }
        public string get_HelpFile() { return helpFile; }
        public void set_HelpFile(ref string p0) { helpFile = p0; }
        public int get_HelpContextID() { return helpContextID; }
        public void set_HelpContextID(ref int p0) { helpContextID = p0; }
        public int get_HelpContextID2() { return helpContextID2; }
        public void set_HelpContextID2(ref int p0) { helpContextID2 = p0; }
        public string get_PACPLogicDB() { return pacpLogicDB; }
        public void set_PACPLogicDB(ref string p0) { pacpLogicDB = p0; }
        public string get_VideoHash() { return videoHash; }
        public void set_VideoHash(ref string p0) { videoHash = p0; }

        // Members of the control's interface that no host calls.
        public void CodeOrder() { }
        public void ClickPassFail(ref bool bolPass) { }
        public void ClickMeasuredFromUp(ref bool bolChecked) { }
        public void ClickContinuous() { }
        public void CloseContinuous(ref float sngFootage, ref int lngFrame) { }
        public void NormalizeContinuous() { }
        public void CancelEnableStatus(ref bool Status) { }
    }
}
