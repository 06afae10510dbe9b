// Example host of the incident and clock controls: a form with an AxPTIncident and an AxPTClock on an
// inspection file made here, as the Prisma program (026) holds them (ctlDetail, ctlInletOutletPosition).
// Run: mono AxPTIncidentExample.exe [--auto [seconds]]  (--auto carries out the jobs and prints them).
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AxPTClockOCX;

namespace AxPTIncidentOCX.Example
{
    /// <summary>
    /// Form that hosts both controls and runs the example's jobs, either from toolbar clicks or
    /// from Auto when started with --auto.
    /// </summary>
    public class MainForm : Form
    {
        /// <summary>
        /// Incident editor, docked to fill the space left by the toolbar and the right panel.
        /// </summary>
        private readonly AxPTIncident ctlDetail = new AxPTIncident();
        /// <summary>
        /// Clock drawing whose data lines are the inlet and outlet pipes of a manhole, filled by
        /// SetInletOutletList.
        /// </summary>
        private readonly AxPTClock ctlInletOutletPosition = new AxPTClock();
        private readonly ToolStrip bar = new ToolStrip();
        /// <summary>
        /// OpenInspection and SetInletOutletList each open their own connection on this file, and
        /// Auto reads counts back from it through InspectionFile.Read.
        /// </summary>
        private readonly string dbPath;
        /// <summary>
        /// One-shot flag: the BeforeSave handler copies it into e.bCancel and then resets it, so
        /// only the next Save is cancelled. Auto sets it to true, so its first Save is cancelled
        /// and its second goes through.
        /// </summary>
        public bool CancelNextSave;

        public MainForm(string dbPath)
        {
            this.dbPath = dbPath;
            Text = "PTIncident example - " + Path.GetFileName(dbPath);
            ClientSize = new Size(760, 520);
            ((System.ComponentModel.ISupportInitialize)ctlDetail).BeginInit();
            ((System.ComponentModel.ISupportInitialize)ctlInletOutletPosition).BeginInit();
            // Enabled is set before the underlying object is attached, so the Enabled override
            // stores it on the host only.
            ctlDetail.Dock = DockStyle.Fill;
            ctlDetail.Enabled = true;
            Panel right = new Panel { Dock = DockStyle.Right, Width = 190 };
            ctlInletOutletPosition.Location = new Point(8, 8);
            ctlInletOutletPosition.Size = new Size(173, 173);
            right.Controls.Add(ctlInletOutletPosition);
            // ctlDetail is added first so that it is docked last: WinForms lays out docked
            // controls from the end of the Controls collection, so the toolbar (Top) and the right
            // panel claim their edges before Fill takes the rest.
            Controls.Add(ctlDetail);
            Controls.Add(right);
            Controls.Add(bar);
            ((System.ComponentModel.ISupportInitialize)ctlDetail).EndInit();
            ((System.ComponentModel.ISupportInitialize)ctlInletOutletPosition).EndInit();
            bar.Items.Add("New incident", null, delegate { ctlDetail.Clear(); });
            bar.Items.Add("Incident configuration...", null, delegate { ctlDetail.Admin(); });
            bar.Items.Add("Configure GPS...", null, delegate { ctlDetail.ConfigureGPS(); });
            // Reloads the lines for manhole 1, the only manhole this example uses.
            bar.Items.Add("Inlets/outlets", null, delegate { SetInletOutletList(1); });
            // Same steps as ClearClock, without the printed count.
            bar.Items.Add("Clear lines", null, delegate { ctlInletOutletPosition.Clear(); ctlInletOutletPosition.DataLineClear(); ctlInletOutletPosition.Refresh(); });
            bar.Items.Add("Release", null, delegate { Release(); });
            // The handler writes to e.bCancel on the shared event object, which is how a cancel
            // reaches the code that raised the event.
            ctlDetail.BeforeSave += (s, e) => { e.bCancel = CancelNextSave; CancelNextSave = false; Console.WriteLine("BeforeSave (cancel " + e.bCancel + ")"); };
            ctlDetail.AfterSave += delegate { Console.WriteLine("AfterSave: DetailID " + ctlDetail.DetailID); };
            // Reads the incident's code and location back from the control when it raises
            // LogIncident.
            ctlDetail.LogIncident += delegate { Console.WriteLine("LogIncident: " + ctlDetail.iCode + " at " + ctlDetail.iLocation); };
            ctlDetail.CancelEvent += delegate { Console.WriteLine("Cancel"); };
            ctlDetail.FieldFocusChanged += (s, e) => Console.WriteLine("FieldFocusChanged: " + e.fieldName);
            ctlInletOutletPosition.Change += delegate { Console.WriteLine("Clock Change"); };
        }

        /// <summary>Binds the incident control to the file's first run, as the host does when it opens an inspection.</summary>
        public void OpenInspection()
        {
            // Each call opens a new connection on the file; Release closes the one held by the
            // control.
            ctlDetail.Connection = InspectionFile.Open(dbPath);
            ctlDetail.InspectionType = PTIncidentOCX.InspectionType.Mainline;
            ctlDetail.InspectionID = 1;
            ctlDetail.DetailID = 1;
            // The i* values printed are read from the control after DetailID is set to 1.
            Console.WriteLine("Incident 1: " + ctlDetail.iCode + " at " + ctlDetail.iLocation + ", " + ctlDetail.iPositionFrom + " to " + ctlDetail.iPositionTo + " o'clock, '" + ctlDetail.iComment + "'");
            // Manhole 1's pipes are shown alongside the first incident.
            SetInletOutletList(1);
        }

        /// <summary>The pipes of a manhole as clock data lines (what 026's SetInletOutletList does).</summary>
        public void SetInletOutletList(int mhid)
        {
            // Both the clock's drawing and its data lines are emptied, so reloading never stacks
            // lines from an earlier call.
            ctlInletOutletPosition.Clear();
            ctlInletOutletPosition.DataLineClear();
            // This connection is separate from ctlDetail.Connection and is closed at the end of
            // this method.
            ADODB.Connection con = InspectionFile.Open(dbPath);
            // The ? placeholder is filled from the parameters array; ordering by MHRunID fixes
            // which pipe gets which letter.
            ADODB.Command cmd = new ADODB.Command { ActiveConnection = con, CommandText = "SELECT Position, Outgoing FROM MHRuns WHERE MHID = ? ORDER BY MHRunID" };
            // Execute takes the parameter values as a ref object holding an array and returns the
            // affected count through affected.
            object affected, parameters = new object[] { mhid };
            ADODB.Recordset rs = cmd.Execute(out affected, ref parameters);
            // i counts every row read, including rows that are skipped below.
            for (int i = 0; !rs.EOF; i++, rs.MoveNext())
            {
                int position = Convert.ToInt32(rs.Fields["Position"].Value);
                // The letter comes from the row index: row 0 gives "A" and row 2 gives "C".
                // Because skipped rows still use up a letter, rows with positions 4, 0 and 9 give
                // lines "A" and "C".
                string label = ((char)(i + 'A')).ToString();
                bool outlet = Convert.ToBoolean(rs.Fields["Outgoing"].Value);
                // Only positive positions become lines. DataLineAdd takes its arguments by ref,
                // hence the locals.
                if (position > 0) ctlInletOutletPosition.DataLineAdd(ref position, ref label, ref outlet);
            }
            rs.Close();
            con.Close();
            ctlInletOutletPosition.Refresh();
            Console.WriteLine("Clock data lines: " + ctlInletOutletPosition.DataLineCount());
        }

        /// <summary>While a dialog of that class is up, does act on it (the user's part, for --auto).</summary>
        private static void OnDialog(string className, Action<Form> act)
        {
            // A WinForms timer ticks on the UI thread, so every 300 ms it looks for a visible open
            // form whose type's short name equals className.
            Timer timer = new Timer { Interval = 300 };
            timer.Tick += delegate
            {
                Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == className && f.Visible);
                if (dialog == null) return;
                // The timer is stopped and disposed before act runs, so act is called once even if
                // it shows or closes forms itself.
                timer.Stop();
                timer.Dispose();
                act(dialog);
            };
            timer.Start();
        }

        /// <summary>
        /// Searches all nested children; First throws if no control has that name, and the cast
        /// throws if it is not a Button.
        /// </summary>
        private static void Click(Form dialog, string name)
        {
            ((Button)dialog.Controls.Find(name, true).First()).PerformClick();
        }

        /// <summary>
        /// Carries out the jobs in order: a cancelled save and then a real save of a new incident,
        /// then a code added through the configuration dialog, then the GPS dialog opened and
        /// closed.
        /// </summary>
        public void Auto()
        {
            // A new incident coded in the boxes, first saved with BeforeSave cancelling, then saved.
            ctlDetail.Clear();
            // Code, location and start position are set through the wrapper's properties.
            ctlDetail.iCode = "CL";
            ctlDetail.iLocation = 42.5f;
            ctlDetail.iPositionFrom = "3";
            // The comment is typed into the control's own "Comment" box, focused first as a user
            // would do it, rather than set through iComment.
            Control comment = ctlDetail.Controls.Find("Comment", true).First();
            comment.Focus();
            comment.Text = "Crack from the joint";
            CancelNextSave = true;
            ctlDetail.Save();
            // Printed after the cancelled save so that the count and DetailID can be compared with
            // the ones after the real save.
            Console.WriteLine("After cancelled save: DetailID " + ctlDetail.DetailID + ", incidents in file " + InspectionFile.Read(dbPath, "SELECT COUNT(*) FROM Details"));
            ctlDetail.Save();
            Console.WriteLine("Saved: incidents in file " + InspectionFile.Read(dbPath, "SELECT COUNT(*) FROM Details") + ", comment in file '" +
                              InspectionFile.Read(dbPath, "SELECT Comment FROM Details WHERE DetailID = ?", ctlDetail.DetailID) + "'");

            // Incident configuration: a code added in the dialog's grid.
            OnDialog("IncidentAdmin", dialog =>
            {
                // The grid's DataSource is taken as a DataTable, and the new row's four values go
                // into its columns in order.
                DataTable codes = (DataTable)((DataGridView)dialog.Controls.Find("grdCodes", true).First()).DataSource;
                codes.Rows.Add("OBR", "Obstacle Rocks", "Structural", false);
                Click(dialog, "cmdOK");
            });
            // OnDialog is armed before Admin is called, so its timer is already polling when the
            // dialog appears.
            ctlDetail.Admin();
            // The counts are read from the file after Admin returns, to show whether the new row
            // was written.
            Console.WriteLine("Admin: codes in file " + InspectionFile.Read(dbPath, "SELECT COUNT(*) FROM ConditionCodes") + ", 'OBR' is " + InspectionFile.Read(dbPath, "SELECT Description FROM ConditionCodes WHERE ConditionCode = ?", "OBR"));

            // GPS configuration: the dialog of MiviTix.GPS on the control's receiver.
            OnDialog("GPSConfigure", dialog => { Console.WriteLine("ConfigureGPS: '" + dialog.Text + "' shown"); Click(dialog, "cmdOK"); });
            // The timer set up just above clicks cmdOK on the GPS dialog.
            ctlDetail.ConfigureGPS();
        }

        public void ClearClock()
        {
            // The same three steps as the "Clear lines" button, followed by a printout of the
            // count, which should then be zero.
            ctlInletOutletPosition.Clear();
            ctlInletOutletPosition.DataLineClear();
            ctlInletOutletPosition.Refresh();
            Console.WriteLine("Clock data lines after clear: " + ctlInletOutletPosition.DataLineCount());
        }

        public void Release()
        {
            // The connection is closed only when it is open; State is an int compared with the
            // adStateOpen value.
            if (ctlDetail.Connection != null && ctlDetail.Connection.State == (int)ADODB.ObjectStateEnum.adStateOpen) ctlDetail.Connection.Close();
            // Called after the close. The printout shows whether Connection reads back as null
            // afterwards.
            ctlDetail.ReleaseConnection();
            Console.WriteLine("ReleaseConnection: Connection is " + (ctlDetail.Connection == null ? "Nothing" : "set"));
        }

        [STAThread]
        public static void Main(string[] args)
        {
            // InspectionFile.Create builds the inspection file in the temp folder, and its
            // returned path is the one the form uses.
            string path = InspectionFile.Create(Path.Combine(Path.GetTempPath(), "PTIncidentExample.mdb"));
            Application.EnableVisualStyles();
            MainForm form = new MainForm(path);
            // Work waits for Shown, since the wrapper's members throw while its underlying object
            // is not attached.
            form.Shown += delegate
            {
                form.OpenInspection();
                // --auto is recognised only as the first argument.
                if (args.Length == 0 || args[0] != "--auto") return;
                form.Auto();
                // An optional second argument gives the seconds before closing: "--auto 3" gives
                // 3000 ms, and the default is 5000 ms. int.Parse throws on a value that is not a
                // number.
                Timer timer = new Timer { Interval = 1000 * (args.Length > 1 ? int.Parse(args[1]) : 5) };
                // The timer is stopped before the clean-up so the form closes once; the clock is
                // cleared and the connection released before Close.
                timer.Tick += delegate { timer.Stop(); form.ClearClock(); form.Release(); form.Close(); };
                timer.Start();
            };
            Application.Run(form);
        }
    }
}
