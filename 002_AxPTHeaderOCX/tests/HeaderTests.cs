/*
 * Runs AxPTHeader on a visible form against an inspection file made fresh for each test. xUnit
 * creates a new instance of the class for every test and calls Dispose afterwards, so each test
 * starts from the rows that Create inserts. Each test opens the file, reads or edits the boxes,
 * and checks the control and the file contents. Modal dialogs are handled by a Forms Timer, which
 * keeps ticking inside the dialog's message loop, finds the dialog by its caption, and closes it
 * so the blocking call can return.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AxPTHeaderOCX.Example;
using PTHeaderOCX;
using Xunit;

namespace AxPTHeaderOCX.Tests
{
    public class HeaderTests : IDisposable
    {
        /// <summary>
        /// A unique name per instance keeps tests from sharing or locking each other's file.
        /// </summary>
        private readonly string path = InspectionFile.Create(Path.Combine(Path.GetTempPath(), "PTHeaderTest" + Guid.NewGuid().ToString("N") + ".mdb"));
        private readonly Form form = new Form();
        private readonly AxPTHeader header = new AxPTHeader();

        public HeaderTests()
        {
            // As the Prisma main window's designer code sites the control.
            ((ISupportInitialize)header).BeginInit();
            header.Dock = DockStyle.Fill;
            form.Controls.Add(header);
            ((ISupportInitialize)header).EndInit();
            // The form is shown so that the boxes are visible and Focus in
            // FocusOnABoxRaisesFieldFocusChanged can take effect.
            form.Show();
        }

        public void Dispose()
        {
            // The connection is closed only if it is still open, because the first test closes it
            // itself and ReleaseConnection nulls ConnData.
            if (header.ConnData != null && header.ConnData.State == (int)ADODB.ObjectStateEnum.adStateOpen) header.ConnData.Close();
            form.Dispose();
            File.Delete(path);
        }

        private bool Open(enuInspectionType type, ref int id)
        {
            header.DBPath = path;
            header.ConnData = InspectionFile.Open(path);
            header.InspectionType = type;
            // GetData takes the run id by reference; its result tells whether the header loaded.
            return header.GetData(ref id);
        }

        /// <summary>
        /// Single fails the test if no control, or more than one, carries the name.
        /// </summary>
        private Control Box(string fieldName) { return header.Controls.Find(fieldName, true).Single(); }
        private clsField Field(string fieldName) { return (clsField)header.Runs.Fields[fieldName]; }

        [Fact]
        public void ShowsEditsDemoFillsAndReleasesTheHeaderOfARun()
        {
            int id = 1;
            Assert.True(Open(enuInspectionType.Mainline, ref id));
            Assert.Equal(1, header.Runs.RunID);
            // ToDictionary throws on a repeated field name, so this also checks that the names are
            // unique.
            var seen = header.Runs.Fields.Cast<clsField>().ToDictionary(f => f.FieldName, f => f.Data);
            Assert.Equal("Main Street", seen["Street"]);
            Assert.Equal("Main Street", Box("Street").Text);
            Assert.Equal(@"Video\Run1.mpg", header.MPEGPath);
            // Import.vb's loop: Runs.Fields indexed from 1.
            Assert.Equal("RunID", ((clsField)header.Runs.Fields[1]).FieldName);

            string changed = null;
            header.HeaderChangedEvent += (s, e) => changed = e.strFieldName + ":" + e.strOldData + ">" + e.strNewData;
            // The edit raises HeaderChangedEvent synchronously, passing the old and the new text.
            Box("Street").Text = "Elm Street";
            Assert.Equal("Street:Main Street>Elm Street", changed);
            Assert.Equal("Elm Street", Field("Street").Data);
            Assert.True(header.HeaderChanged);

            // The F2 fill: the host sets Data, then RefreshBoxes shows it.
            Field("Surveyor_Name").Data = "A. Smith";
            // Setting Data alone leaves the box showing the old value until RefreshBoxes runs.
            Assert.Equal("J. Miller", Box("Surveyor_Name").Text);
            header.RefreshBoxes();
            Assert.Equal("A. Smith", Box("Surveyor_Name").Text);

            header.DemoFill();
            Assert.Equal("Demo Street", Box("Street").Text);
            // DemoFill leaves the RunID box at the loaded run's id.
            Assert.Equal("1", Box("RunID").Text);

            header.ConnData.Close();
            header.ReleaseConnection();
            Assert.Null(header.ConnData);
        }

        [Fact]
        public void FocusOnABoxRaisesFieldFocusChanged()
        {
            int id = 1;
            Open(enuInspectionType.Mainline, ref id);
            string focused = null;
            header.FieldFocusChanged += (s, e) => focused = e.fieldName;
            Box("Material").Focus();
            Assert.Equal("Material", focused);
        }

        [Fact]
        public void AManholeInspectionShowsItsManholesRow()
        {
            int id = 1;
            Assert.True(Open(enuInspectionType.TypeManhole, ref id));
            Assert.Equal(1, header.Runs.RunID);
            Assert.Equal("MH-17", Field("Manhole_Number").Data);
        }

        [Fact]
        public void SavingANewHeaderAddsItsRecordWithTypedValues()
        {
            // Id 0 opens an empty header for a new record, and id stays 0.
            int id = 0;
            Assert.True(Open(enuInspectionType.Mainline, ref id));
            Assert.Equal(0, id);
            Assert.Equal("", Box("Street").Text);
            Box("Street").Text = "Pine Road";
            Box("Total_Length").Text = "48.5";
            int runID = -1, mhid = -1;
            Assert.True(header.SaveData(ref runID, false, ref mhid));
            // The new record gets RunID 2 because Create's single run holds 1.
            Assert.Equal(2, runID);
            Assert.Equal(2, header.Runs.RunID);
            // A successful save clears HeaderChanged.
            Assert.False(header.HeaderChanged);
            Assert.Equal("Pine Road", InspectionFile.Read(path, "SELECT Street FROM Runs WHERE RunID = ?", 2));
            Assert.Equal(48.5, Convert.ToDouble(InspectionFile.Read(path, "SELECT Total_Length FROM Runs WHERE RunID = ?", 2)));
        }

        [Fact]
        public void SavingALoadedHeaderUpdatesItsRecord()
        {
            int id = 1;
            Open(enuInspectionType.Mainline, ref id);
            Box("Sheet_Number").Text = "9";
            int runID = -1, mhid = -1;
            Assert.True(header.SaveData(ref runID, false, ref mhid));
            Assert.Equal(1, runID);
            Assert.Equal(9, Convert.ToInt32(InspectionFile.Read(path, "SELECT Sheet_Number FROM Runs WHERE RunID = ?", 1)));
            Assert.Equal(1, Convert.ToInt32(InspectionFile.Read(path, "SELECT COUNT(*) FROM Runs")));
        }

        [Fact]
        public void AnInletOutletIsSavedUnderItsManhole()
        {
            int id = 0;
            Open(enuInspectionType.InletOutlet, ref id);
            Box("Pipe_Number").Text = "2";
            // mhid 1 links the new MHRuns row to the manhole that Create inserted.
            int runID = -1, mhid = 1;
            Assert.True(header.SaveData(ref runID, false, ref mhid));
            Assert.Equal(1, Convert.ToInt32(InspectionFile.Read(path, "SELECT MHID FROM MHRuns WHERE MHRunID = ?", runID)));
        }

        [Fact]
        public void AValueThatDoesNotSuitItsColumnFailsValidation()
        {
            int id = 1;
            Open(enuInspectionType.Mainline, ref id);
            // Validate takes its flag by reference, so it needs a variable; NoMessage is a field
            // that holds false.
            Assert.True(header.Validate(ref NoMessage));
            // "three" is not a number, and Sheet_Number is a LONG column.
            Box("Sheet_Number").Text = "three";
            Assert.False(header.Validate(ref NoMessage));
        }

        private bool NoMessage = false;

        [Fact]
        public void SaveRefusesALetterInANumberFieldWithItsMessage()
        {
            int id = 1;
            Open(enuInspectionType.Mainline, ref id);
            Box("Sheet_Number").Text = "x7";
            string message = null;
            // SaveData blocks in its modal message box. Each tick looks for a form captioned
            // "Header", reads its text and closes it, which lets SaveData return false.
            Timer timer = new Timer { Interval = 200 };
            timer.Tick += delegate
            {
                Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Text == "Header");
                if (box == null) return;
                timer.Stop();
                // Mono's message box draws its text itself, from this field.
                message = (string)box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(box);
                box.Close();
            };
            timer.Start();
            int runID = -1, mhid = -1;
            Assert.False(header.SaveData(ref runID, false, ref mhid));
            timer.Dispose();
            Assert.Contains("The value of Sheet Number is not valid.", message);
            // A refused save leaves the stored Sheet_Number at Create's value of 3.
            Assert.Equal(3, Convert.ToInt32(InspectionFile.Read(path, "SELECT Sheet_Number FROM Runs WHERE RunID = ?", 1)));
        }

        [Fact]
        public void AFieldWithAValueListGetsAListBox()
        {
            int id = 1;
            Open(enuInspectionType.Mainline, ref id);
            ComboBox material = Assert.IsType<ComboBox>(Box("Material"));
            // The list holds the three long names from the FieldValues row, without the parts
            // between the bars.
            Assert.Equal(new[] { "Vitrified Clay Pipe", "Polyvinyl Chloride", "Reinforced Concrete Pipe" }, material.Items.Cast<string>());
            Assert.Equal("Polyvinyl Chloride", material.Text);
        }

        [Fact]
        public void SortOrderPutsTheNamedFieldsFirst()
        {
            int id = 1;
            Open(enuInspectionType.Mainline, ref id);
            // The lowercase "material" still matches and comes back as "Material". The fields not
            // named follow in their earlier order.
            header.SortOrder = "Street;material";
            Assert.StartsWith("Street;Material;RunID;Surveyor_Name", header.SortOrder);
            Control street = Box("Street"), runID = Box("RunID");
            // The check accepts either layout: the Street box is placed above or to the left of
            // the RunID box.
            Assert.True(street.Top < runID.Top || street.Left < runID.Left);
        }

        [Fact]
        public void ChangeSortOrderTakesTheOrderChosenInItsDialog()
        {
            int id = 1;
            Open(enuInspectionType.Mainline, ref id);
            // Cancelling the dialog makes ChangeSortOrder return false.
            Assert.False(Choose(null));
            Assert.True(Choose("Street"));
            // The default order follows the Runs columns: RunID, Surveyor_Name, Date, Time,
            // Street. Moving Street up one place swaps it with Time.
            Assert.StartsWith("RunID;Surveyor_Name;Date;Street;Time", header.SortOrder);
        }

        /// <summary>Runs ChangeSortOrder; its dialog moves the field up and takes OK, or is cancelled (null).</summary>
        private bool Choose(string moveUp)
        {
            // The same timer approach as the message-box test, this time looking for the dialog's
            // caption.
            Timer timer = new Timer { Interval = 200 };
            timer.Tick += delegate
            {
                Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Text == "Header Sort Order");
                if (dialog == null) return;
                timer.Stop();
                if (moveUp == null) { ((Button)dialog.Controls["cmdCancel"]).PerformClick(); return; }
                ListBox list = (ListBox)dialog.Controls["lstFields"];
                // Selecting by value relies on the list items being the plain field names.
                list.SelectedItem = moveUp;
                ((Button)dialog.Controls["cmdUp"]).PerformClick();
                ((Button)dialog.Controls["cmdOK"]).PerformClick();
            };
            timer.Start();
            bool result = header.ChangeSortOrder();
            timer.Dispose();
            return result;
        }

        [Fact]
        public void TheViewPortScrollsAndRaisesScroll()
        {
            // A separate viewport is added to the same shown form; it is not connected to the
            // header.
            AxVSViewPort8Lib.AxVSViewPort viewPort = new AxVSViewPort8Lib.AxVSViewPort();
            ((ISupportInitialize)viewPort).BeginInit();
            viewPort.Size = new Size(200, 150);
            form.Controls.Add(viewPort);
            ((ISupportInitialize)viewPort).EndInit();
            int scrolls = 0;
            viewPort.Scroll += delegate { scrolls++; };
            viewPort.VirtualWidth = 800;
            viewPort.VirtualHeight = 1200;
            // Setting VirtualTop once raises Scroll exactly once, and the value reads back
            // unchanged.
            viewPort.VirtualTop = 400;
            Assert.Equal(400, viewPort.VirtualTop);
            Assert.Equal(1, scrolls);
            Assert.Equal(1200, viewPort.VirtualHeight);
        }
    }
}
