// Example host of the header control: a form with an AxPTHeader bound to an inspection file made
// here, as the Prisma program (026) holds it, and an AxVSViewPort that scrolls a picture.
// Run: mono AxPTHeaderExample.exe [--auto [seconds]]  (--auto carries out the jobs and prints them).
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace AxPTHeaderOCX.Example
{
    public class MainForm : Form
    {
        /// <summary>
        /// The controls are created together with the form; the constructor sites them between
        /// BeginInit and EndInit.
        /// </summary>
        private readonly AxPTHeader ctlHeaderInfo = new AxPTHeader();
        private readonly AxVSViewPort8Lib.AxVSViewPort viewPort = new AxVSViewPort8Lib.AxVSViewPort();
        private readonly ToolStrip bar = new ToolStrip();
        private readonly string dbPath;

        public MainForm(string dbPath)
        {
            this.dbPath = dbPath;
            Text = "PTHeader example - " + Path.GetFileName(dbPath);
            ClientSize = new Size(900, 560);
            ((System.ComponentModel.ISupportInitialize)ctlHeaderInfo).BeginInit();
            ((System.ComponentModel.ISupportInitialize)viewPort).BeginInit();
            ctlHeaderInfo.Dock = DockStyle.Fill;
            viewPort.Dock = DockStyle.Right;
            viewPort.Width = 260;
            // Docking runs from the last control added to the first. The ToolStrip therefore takes
            // the top edge first, then the viewport takes 260 px on the right, and the header
            // fills what is left.
            Controls.Add(ctlHeaderInfo);
            Controls.Add(viewPort);
            Controls.Add(bar);
            ((System.ComponentModel.ISupportInitialize)ctlHeaderInfo).EndInit();
            ((System.ComponentModel.ISupportInitialize)viewPort).EndInit();
            // Prints whether the dialog was accepted, followed by the SortOrder that results from
            // it.
            bar.Items.Add("Sort order...", null, delegate { Console.WriteLine("ChangeSortOrder: " + ctlHeaderInfo.ChangeSortOrder() + " -> " + ctlHeaderInfo.SortOrder); });
            bar.Items.Add("Demo fill", null, delegate { ctlHeaderInfo.DemoFill(); });
            // SaveData gets -1 for both ids; on return, id holds the RunID of the record that was
            // saved.
            bar.Items.Add("Save", null, delegate { int id = -1, mh = -1; Console.WriteLine("SaveData: " + ctlHeaderInfo.SaveData(ref id, false, ref mh) + " RunID " + id); });
            // The connection is closed before ReleaseConnection, in the same order the tests use.
            bar.Items.Add("Release", null, delegate { ctlHeaderInfo.ConnData.Close(); ctlHeaderInfo.ReleaseConnection(); });
            ctlHeaderInfo.HeaderChangedEvent += (s, e) => Console.WriteLine("HeaderChangedEvent: " + e.strFieldName + " '" + e.strOldData + "' -> '" + e.strNewData + "'");
            ctlHeaderInfo.FieldFocusChanged += (s, e) => Console.WriteLine("FieldFocusChanged: " + e.fieldName);
            viewPort.Scroll += delegate { Console.WriteLine("Scroll: VirtualTop " + viewPort.VirtualTop); };
        }

        /// <summary>Binds the header to run 1 of the file, as the host does when it opens an inspection.</summary>
        public void OpenInspection()
        {
            // DBPath, ConnData and InspectionType are all set before GetData, in the same order as
            // the tests' Open helper.
            ctlHeaderInfo.DBPath = dbPath;
            ctlHeaderInfo.ConnData = InspectionFile.Open(dbPath);
            ctlHeaderInfo.InspectionType = PTHeaderOCX.enuInspectionType.Mainline;
            // Run 1 is the single Runs row that InspectionFile.Create inserts.
            int runID = 1;
            Console.WriteLine("GetData: " + ctlHeaderInfo.GetData(ref runID) + " RunID " + ctlHeaderInfo.Runs.RunID);
            // The 600×900 picture holds 15 labels, one every 60 px (y = 0, 60 … 840). The virtual
            // size is set to the picture's size so that the scroll range covers all of it.
            Bitmap picture = new Bitmap(600, 900);
            using (Graphics g = Graphics.FromImage(picture))
            {
                g.Clear(Color.White);
                for (int y = 0; y < 900; y += 60) g.DrawString("Line " + (y / 60 + 1), Font, Brushes.Navy, 10, y + 10);
            }
            viewPort.Picture = picture;
            viewPort.VirtualWidth = picture.Width;
            viewPort.VirtualHeight = picture.Height;
        }

        public void Auto()
        {
            Console.WriteLine("Header fields:");
            var fields = ctlHeaderInfo.Runs.Fields;
            // Runs.Fields is indexed from 1 up to Count inclusive.
            for (int i = 1; i <= fields.Count; i++)
            {
                var f = (PTHeaderOCX.clsField)fields[i];
                Console.WriteLine("  " + f.FieldName + " = " + f.Data);
            }
            Console.WriteLine("MPEGPath: " + ctlHeaderInfo.MPEGPath);
            string order = "Street;Material;Surveyor_Name";
            // The setter can rewrite the order, putting the named fields first and appending the
            // rest. The printed value therefore shows what the control kept.
            ctlHeaderInfo.SortOrder = order;
            Console.WriteLine("SortOrder: " + ctlHeaderInfo.SortOrder);
            // Changing the box's Text raises HeaderChangedEvent and copies the new text into
            // Runs.Fields("Street").Data.
            Control street = ctlHeaderInfo.Controls.Find("Street", true)[0];
            street.Focus();
            street.Text = "Elm Street";
            Console.WriteLine("Runs.Fields(\"Street\").Data: " + ((PTHeaderOCX.clsField)ctlHeaderInfo.Runs.Fields["Street"]).Data);
            int id = -1, mh = -1;
            // Passing -1 saves the run that is already loaded, so the update goes to RunID 1
            // rather than adding a new row.
            Console.WriteLine("SaveData: " + ctlHeaderInfo.SaveData(ref id, false, ref mh) + " RunID " + id);
            // This reads the value back through a separate connection to the file.
            Console.WriteLine("Street in file: " + InspectionFile.Read(dbPath, "SELECT Street FROM Runs WHERE RunID = ?", id));
            ctlHeaderInfo.DemoFill();
            Console.WriteLine("DemoFill: Street = " + ((PTHeaderOCX.clsField)ctlHeaderInfo.Runs.Fields["Street"]).Data + ", HeaderChanged " + ctlHeaderInfo.HeaderChanged);
            // Setting VirtualTop raises Scroll, so the handler from the constructor prints as
            // well.
            viewPort.VirtualTop = 300;
            Console.WriteLine("VirtualTop after scroll: " + viewPort.VirtualTop);
        }

        public void Release()
        {
            // The connection is closed only when it is still open, because the Release button may
            // already have closed it and nulled ConnData.
            if (ctlHeaderInfo.ConnData != null && ctlHeaderInfo.ConnData.State == (int)ADODB.ObjectStateEnum.adStateOpen) ctlHeaderInfo.ConnData.Close();
            ctlHeaderInfo.ReleaseConnection();
            Console.WriteLine("ReleaseConnection: ConnData is " + (ctlHeaderInfo.ConnData == null ? "Nothing" : "set"));
        }

        /// <summary>
        /// The form and its ActiveX-style controls run on a single-threaded apartment thread.
        /// </summary>
        [STAThread]
        public static void Main(string[] args)
        {
            // A fixed temp path is used; Create deletes whatever an earlier run left there.
            string path = InspectionFile.Create(Path.Combine(Path.GetTempPath(), "PTHeaderExample.mdb"));
            Application.EnableVisualStyles();
            MainForm form = new MainForm(path);
            // All the work runs in Shown, that is, once the form is on screen.
            form.Shown += delegate
            {
                form.OpenInspection();
                // Without --auto, the form stays open for the toolbar buttons.
                if (args.Length == 0 || args[0] != "--auto") return;
                form.Auto();
                // The second argument gives the delay in seconds, 5 by default; for example,
                // "--auto 2" gives 2000 ms. int.Parse throws on a value that is not a number.
                Timer timer = new Timer { Interval = 1000 * (args.Length > 1 ? int.Parse(args[1]) : 5) };
                // Stopping the timer first means Tick fires only once.
                timer.Tick += delegate { timer.Stop(); form.Release(); form.Close(); };
                timer.Start();
            };
            Application.Run(form);
        }
    }
}
