/*
 * Tests for the AxPTIncident wrapper against a newly made inspection data file, with the control
 * hosted in a shown form. The event handlers record their names in seen, in the order they fire,
 * and BeforeSave copies the cancel field into e.bCancel so a test can stop a save. Open must run
 * before anything that reads or writes incidents. OnDialog is set up before any call that shows a
 * modal dialog, and its timer then does the user's part while that call waits.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AxPTIncidentOCX.Example;
using Xunit;

namespace AxPTIncidentOCX.Tests
{
    public class IncidentTests : IDisposable
    {
        /// <summary>
        /// The "N" GUID format gives 32 hex digits, so every test instance gets its own file.
        /// </summary>
        private readonly string path = InspectionFile.Create(Path.Combine(Path.GetTempPath(), "PTIncidentTest" + Guid.NewGuid().ToString("N") + ".mdb"));
        private readonly Form form = new Form();
        private readonly AxPTIncident ctlDetail = new AxPTIncident();
        private readonly List<string> seen = new List<string>();
        private bool cancel;

        public IncidentTests()
        {
            // As the Prisma main window's designer code sites the control.
            ((ISupportInitialize)ctlDetail).BeginInit();
            ctlDetail.Dock = DockStyle.Fill;
            ctlDetail.Enabled = true;
            form.Controls.Add(ctlDetail);
            ((ISupportInitialize)ctlDetail).EndInit();
            form.Show();
            ctlDetail.BeforeSave += (s, e) => { seen.Add("BeforeSave"); e.bCancel = cancel; };
            ctlDetail.AfterSave += delegate { seen.Add("AfterSave"); };
            ctlDetail.LogIncident += delegate { seen.Add("LogIncident"); };
        }

        public void Dispose()
        {
            // The connection is closed if it is still open before the file is deleted. The first
            // test has already closed and released it, so the connection is checked for null
            // first.
            if (ctlDetail.Connection != null && ctlDetail.Connection.State == (int)ADODB.ObjectStateEnum.adStateOpen) ctlDetail.Connection.Close();
            form.Dispose();
            File.Delete(path);
        }

        /// <summary>
        /// The connection is set before the inspection type and ID that select rows within it.
        /// </summary>
        private void Open()
        {
            ctlDetail.Connection = InspectionFile.Open(path);
            ctlDetail.InspectionType = PTIncidentOCX.InspectionType.Mainline;
            ctlDetail.InspectionID = 1;
        }

        /// <summary>
        /// Reads one value and converts it to int, both for COUNT(*) and for integer columns.
        /// </summary>
        private int Count(string sql, params object[] values) { return Convert.ToInt32(InspectionFile.Read(path, sql, values)); }

        /// <summary>While a dialog of that class is up, does act on it (the user's part).</summary>
        private static void OnDialog(string className, Action<Form> act)
        {
            // A WinForms Timer ticks on the UI thread, so it keeps running while the modal
            // dialog's message loop blocks the caller. It checks every 200 ms for a visible form
            // whose type name matches, and stops before calling act, so act runs once. If no such
            // dialog appears, it keeps ticking.
            Timer timer = new Timer { Interval = 200 };
            timer.Tick += delegate
            {
                Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == className && f.Visible);
                if (dialog == null) return;
                timer.Stop();
                act(dialog);
            };
            timer.Start();
        }

        /// <summary>
        /// Searches all descendants by name. First throws InvalidOperationException if the name is
        /// missing, so a renamed control fails the test at this point.
        /// </summary>
        private static T Find<T>(Control parent, string name) where T : Control { return (T)parent.Controls.Find(name, true).First(); }

        [Fact]
        public void CodesAndSavesAnIncidentThenReleasesTheConnection()
        {
            Open();
            // Setting DetailID to 1 loads the incident already in the file into the code, location
            // and comment fields.
            ctlDetail.DetailID = 1;
            Assert.Equal("RFB", ctlDetail.iCode);
            Assert.Equal(12.5f, ctlDetail.iLocation);
            Assert.Equal("At the joint", Find<TextBox>(ctlDetail, "Comment").Text);

            ctlDetail.Clear();
            ctlDetail.iCode = "CL";
            ctlDetail.iLocation = 42.5f;
            Find<TextBox>(ctlDetail, "Position_From").Text = "3";
            // After Clear and DetailID 0, Save inserts a row and sets DetailID to the new key, 2,
            // then fires all three events in the order asserted below.
            ctlDetail.Save();

            Assert.Equal(new[] { "BeforeSave", "AfterSave", "LogIncident" }, seen);
            Assert.Equal(2, ctlDetail.DetailID);
            Assert.Equal("CL", InspectionFile.Read(path, "SELECT ConditionCode FROM Details WHERE DetailID = ?", 2));
            Assert.Equal(3, Count("SELECT Position_From FROM Details WHERE DetailID = ?", 2));
            Assert.Equal(1, Count("SELECT RunID FROM Details WHERE DetailID = ?", 2));

            // 026's close: the host closes the connection it reads back, then releases it.
            Assert.Equal((int)ADODB.ObjectStateEnum.adStateOpen, ctlDetail.Connection.State);
            ctlDetail.Connection.Close();
            ctlDetail.ReleaseConnection();
            Assert.Null(ctlDetail.Connection);
        }

        [Fact]
        public void BeforeSaveCancelStopsTheSaveAndOnlyANewIncidentIsLogged()
        {
            Open();
            ctlDetail.iCode = "CL";
            cancel = true;
            ctlDetail.Save();
            // When BeforeSave cancels, no further event fires, DetailID stays 0, and the file
            // still holds only its one incident.
            Assert.Equal(new[] { "BeforeSave" }, seen);
            Assert.Equal(0, ctlDetail.DetailID);
            Assert.Equal(1, Count("SELECT COUNT(*) FROM Details"));

            // Changing a saved incident updates its row: saved, but not logged again.
            cancel = false;
            seen.Clear();
            // Saving a loaded incident updates its row: AfterSave fires, LogIncident does not, and
            // the row count stays at 1.
            ctlDetail.DetailID = 1;
            ctlDetail.iComment = "Roots through the joint";
            ctlDetail.Save();
            Assert.Equal(new[] { "BeforeSave", "AfterSave" }, seen);
            Assert.Equal(1, Count("SELECT COUNT(*) FROM Details"));
            Assert.Equal("Roots through the joint", InspectionFile.Read(path, "SELECT Comment FROM Details WHERE DetailID = ?", 1));
        }

        [Fact]
        public void ValidateTakesOnlyCodesOfTheFileNumbersAndClockPositions()
        {
            // Validate rejects a code that is not in the file or is empty, a clock position
            // outside 1 to 12, and a non-numeric dimension.
            Open();
            ctlDetail.iCode = "CL";
            ctlDetail.iPositionFrom = "12";
            Assert.True(ctlDetail.Validate());
            ctlDetail.iCode = "XYZ";
            Assert.False(ctlDetail.Validate());
            ctlDetail.iCode = "";
            Assert.False(ctlDetail.Validate());
            ctlDetail.iCode = "CL";
            ctlDetail.iPositionFrom = "13";
            Assert.False(ctlDetail.Validate());
            ctlDetail.iPositionFrom = "3";
            ctlDetail.iDimension = "wide";
            Assert.False(ctlDetail.Validate());
        }

        [Fact]
        public void AdminAddsAConditionCodeThatTheControlThenOffers()
        {
            // Without a data file the host's menu gets an error to show.
            Assert.Throws<InvalidOperationException>(() => ctlDetail.Admin());
            Open();
            // Set up before Admin, which blocks while the dialog is open. Adding OBR and deleting
            // RFB in the grid's DataTable and then pressing OK writes both changes to
            // ConditionCodes.
            OnDialog("IncidentAdmin", dialog =>
            {
                DataTable codes = (DataTable)Find<DataGridView>(dialog, "grdCodes").DataSource;
                codes.Rows.Add("OBR", "Obstacle Rocks", "Structural", false);
                codes.Rows.Cast<DataRow>().Single(r => (string)r["ConditionCode"] == "RFB").Delete();
                Find<Button>(dialog, "cmdOK").PerformClick();
            });
            ctlDetail.Admin();
            Assert.Equal("Obstacle Rocks", InspectionFile.Read(path, "SELECT Description FROM ConditionCodes WHERE ConditionCode = ?", "OBR"));
            Assert.Equal(0, Count("SELECT COUNT(*) FROM ConditionCodes WHERE ConditionCode = ?", "RFB"));
            ctlDetail.iCode = "OBR";
            Assert.True(ctlDetail.Validate());
            ctlDetail.iCode = "RFB";
            Assert.False(ctlDetail.Validate());
        }

        [Fact]
        public void ConfigureGPSSetsUpTheControlsReceiver()
        {
            MiviTix.GPSDevice gps = ((PTIncidentOCX.PTIncidentControl)ctlDetail.GetOcx()).GPS;
            MiviTix.GPSDevice.Angular_Units before = gps.AngularUnits;
            // The unit chosen is always the one not in use now, so the change is visible
            // afterwards. The finally block puts back the original.
            MiviTix.GPSDevice.Angular_Units chosen = before == MiviTix.GPSDevice.Angular_Units.auDMS ? MiviTix.GPSDevice.Angular_Units.auDecimalDegrees : MiviTix.GPSDevice.Angular_Units.auDMS;
            string title = null;
            OnDialog("GPSConfigure", dialog =>
            {
                title = dialog.Text;
                Find<RadioButton>(dialog, chosen == MiviTix.GPSDevice.Angular_Units.auDMS ? "optAngularUnitsDMS" : "optAngularUnitsDD").Checked = true;
                Find<Button>(dialog, "cmdOK").PerformClick();
            });
            try
            {
                ctlDetail.ConfigureGPS();
                Assert.NotNull(title);
                Assert.Equal(chosen, gps.AngularUnits);
            }
            finally
            {
                gps.AngularUnits = before;
            }
        }
    }
}
