// PTIncident's incident configuration dialog (Admin): the data file's condition codes in a grid, to
// add, change and delete; OK writes the changes to ConditionCodes.
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace PTIncidentOCX
{
    /// <summary>
    /// Loads every ConditionCodes row into an in-memory table that the grid edits. Nothing reaches
    /// the database until OK, when Apply replays the table's pending changes in one transaction, so
    /// Cancel or closing the window leaves the file as it was.
    /// </summary>
    internal class IncidentAdmin : Form
    {
        /// <summary>
        /// The caller's connection: the dialog reads and writes through it but never closes it.
        /// </summary>
        private readonly ADODB.Connection conn;
        /// <summary>
        /// Holds one column per ConditionCodes field. Boolean fields get a bool column and all
        /// others a string column, so a number field takes any typing until Apply converts it.
        /// </summary>
        private readonly DataTable table = new DataTable("ConditionCodes");
        /// <summary>
        /// Maps each field name (any case) to its ADO type, so Values can turn the grid's text back
        /// into what that column takes.
        /// </summary>
        private readonly Dictionary<string, ADODB.DataTypeEnum> types = new Dictionary<string, ADODB.DataTypeEnum>(StringComparer.OrdinalIgnoreCase);
        private readonly DataGridView grid;

        public IncidentAdmin(ADODB.Connection conn)
        {
            this.conn = conn;
            Text = "Incident Configuration";
            ClientSize = new Size(640, 420);
            StartPosition = FormStartPosition.CenterParent;
            ADODB.Recordset rs = PTIncidentControl.Select(conn, "SELECT * FROM ConditionCodes ORDER BY ConditionCode");
            foreach (ADODB.Field f in rs.Fields)
            {
                types[f.Name] = f.Type;
                // Only adBoolean gets a typed column, which the grid shows as a check box; dates
                // and numbers are edited as plain text.
                table.Columns.Add(f.Name, f.Type == ADODB.DataTypeEnum.adBoolean ? typeof(bool) : typeof(string));
            }
            while (!rs.EOF)
            {
                // A non-null boolean goes in as bool; every other value goes in as its Display
                // text, which is empty for Null.
                table.Rows.Add(rs.Fields.Cast<ADODB.Field>().Select(f => f.Type == ADODB.DataTypeEnum.adBoolean && !(f.Value is DBNull) ? (object)Convert.ToBoolean(f.Value) : PTIncidentControl.Display(f.Value)).ToArray());
                rs.MoveNext();
            }
            rs.Close();
            // Marks the loaded rows Unchanged, so GetChanges in Apply returns only the user's
            // edits; without this every loaded row would be inserted again on OK.
            table.AcceptChanges();
            grid = new DataGridView { Name = "grdCodes", Dock = DockStyle.Fill, DataSource = table };
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 34, FlowDirection = FlowDirection.RightToLeft };
            Button cancel = new Button { Name = "cmdCancel", Text = "Cancel", DialogResult = DialogResult.Cancel };
            Button ok = new Button { Name = "cmdOK", Text = "OK" };
            // The dialog closes only when Apply succeeds; after a failure it stays open with the
            // edits still in the grid.
            ok.Click += delegate { if (Apply()) { DialogResult = DialogResult.OK; Close(); } };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            Controls.Add(grid);
            Controls.Add(buttons);
            // Enter presses OK and Escape presses Cancel; Cancel's DialogResult closes the modal
            // dialog without writing anything.
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>The codes as the grid holds them (the dialog's data).</summary>
        public DataTable Codes { get { return table; } }

        /// <summary>
        /// Gives a row's values in the order of names, matching the statement's placeholders. Bool
        /// cells pass through as they are; text goes through ToDb with the column's ADO type, so
        /// empty text becomes DBNull and text that won't convert throws into Apply's rollback.
        /// </summary>
        private object[] Values(DataRow row, IEnumerable<string> names)
        {
            return names.Select(n => row[n] is bool ? row[n] : PTIncidentControl.ToDb(row[n] as string, types[n])).ToArray();
        }

        /// <summary>Writes the grid's deletions, changes and additions to ConditionCodes, all or none.</summary>
        private bool Apply()
        {
            // Commits the cell still being edited into the table; without this the last value
            // typed would be missing from GetChanges.
            grid.EndEdit();
            DataTable changes = table.GetChanges();
            // GetChanges gives null when nothing changed; OK then closes without opening a
            // transaction.
            if (changes == null) return true;
            // Lists every column in table order; both the SET or column list and Values use this
            // one order.
            string[] names = table.Columns.Cast<DataColumn>().Select(c => c.ColumnName).ToArray();
            conn.BeginTrans();
            try
            {
                foreach (DataRow row in changes.Rows)
                {
                    // A deleted row can only be read through its Original version, so it is keyed
                    // by its original code. A row left without a code throws and undoes the whole
                    // batch. An update matches on the original code, so renaming a code rewrites
                    // the old row: with columns ConditionCode and Description it runs "UPDATE
                    // ConditionCodes SET [ConditionCode] = ?, [Description] = ? WHERE
                    // ConditionCode = ?" with three parameters. An added row gets one ? per
                    // column.
                    if (row.RowState == DataRowState.Deleted)
                        PTIncidentControl.Run(conn, "DELETE FROM ConditionCodes WHERE ConditionCode = ?", row["ConditionCode", DataRowVersion.Original]);
                    else if (string.IsNullOrWhiteSpace(row["ConditionCode"] as string))
                        throw new FormatException("Each condition code needs a code.");
                    else if (row.RowState == DataRowState.Modified)
                        PTIncidentControl.Run(conn, "UPDATE ConditionCodes SET " + string.Join(", ", names.Select(n => "[" + n + "] = ?")) + " WHERE ConditionCode = ?",
                            Values(row, names).Concat(new[] { row["ConditionCode", DataRowVersion.Original] }).ToArray());
                    else if (row.RowState == DataRowState.Added)
                        PTIncidentControl.Run(conn, "INSERT INTO ConditionCodes (" + string.Join(", ", names.Select(n => "[" + n + "]")) + ") VALUES (" + string.Join(", ", names.Select(n => "?")) + ")", Values(row, names));
                }
                conn.CommitTrans();
                // After the commit the table matches the file, so a later Apply would not send
                // these rows again.
                table.AcceptChanges();
                return true;
            }
            catch (Exception ex)
            {
                // Any failure, whether a conversion or a database error, undoes every statement
                // already run. The table keeps its pending changes, so the user can correct them
                // and press OK again.
                conn.RollbackTrans();
                MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
        }
    }
}
