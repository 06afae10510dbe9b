/*
 * Drives the post process through its form, with the test classes from Scans.cs doing the setup
 * and the answering. Each test builds a temporary scan folder with Scans and constructs
 * clsPostProcess from a semicolon-separated argument string. It joins that object to the form with
 * Start, then runs a private handler through Priv while MessageBoxes records and answers every box
 * shown. The checks cover the box texts, the CSV log, the strip and front view files written, and
 * the initDone and exit flags. The pixel checks compare the written strips with the wall that
 * Scans keeps in memory.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TORLATIX.ScanExplorer.PostProcess;
using Xunit;

namespace PostProcess.Tests
{
    public class PostProcessTests
    {
        /// <summary>
        /// Puts the scan folder first, followed by eight default fields, so the argument has nine
        /// fields. The tests expect the second field to be doubled into config.overlap (15 gives
        /// 30), so the default 20 means 40 columns.
        /// </summary>
        private static string Args(Scans s, string rest = "20;1;90;1000;6;1.5;0;ENGLISH") { return s.Dir + ";" + rest; }

        /// <summary>Main's join: the form and the post process built from the arguments.</summary>
        private static frmPostProcess Start(clsPostProcess pp)
        {
            frmPostProcess form = new frmPostProcess();
            form.Initalize(pp);
            return form;
        }

        /// <summary>
        /// Opens the log with FileShare.ReadWrite so it can be read while clsPostProcess still
        /// holds it open for writing; several tests close config.logfile only afterwards.
        /// </summary>
        private static string Log(Scans s)
        {
            using (var r = new StreamReader(new FileStream(Path.Combine(s.Dir, "PostProcessLogfile.csv"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                return r.ReadToEnd();
        }

        /// <summary>
        /// Sorting makes the comparison with the expected name arrays independent of the order in
        /// which the file system lists files.
        /// </summary>
        private static string[] Names(string dir, string pattern)
        {
            return Directory.GetFiles(dir, pattern).Select(Path.GetFileName).OrderBy(n => n).ToArray();
        }

        [Theory]
        [InlineData("")]
        [InlineData("/tmp;15;2")]
        public void BadOrMissingParametersShowWrongParameters(string arg)
        {
            // The empty case passes no argument at all, not one empty argument; the other case has
            // too few fields.
            clsPostProcess pp = new clsPostProcess(arg.Length == 0 ? new string[0] : new[] { arg });
            frmPostProcess form = Start(pp);
            using (MessageBoxes boxes = new MessageBoxes(DialogResult.OK))
            {
                // The message box shows the stored arguments string quoted, so the expected text
                // is built from pp.arguments rather than from the input.
                Priv.Call(form, "frmMain_Load", form, EventArgs.Empty);
                Assert.Equal(new[] { "Wrong Parameters: '" + pp.arguments + "'" }, boxes.Texts);
            }
            Assert.False(pp.initDone);
            Assert.True(pp.exit);
            form.Dispose();
        }

        [Fact]
        public void MissingFolderShowsTheLogErrorOnceAndRefusesTheParameters()
        {
            clsPostProcess pp = null;
            MessageBoxes boxes = null;
            // The constructor runs on its own STA thread and creates MessageBoxes on that same
            // thread, because the box's modal loop is what lets that thread's timer fire and
            // answer it. Making the thread a background thread and bounding the Join keeps a hung
            // box from blocking the test run.
            System.Threading.Thread t = new System.Threading.Thread(delegate ()
            {
                using (boxes = new MessageBoxes(DialogResult.OK))
                    pp = new clsPostProcess(new[] { "/tmp/PPMissing" + Guid.NewGuid().ToString("N") + ";20;1;90;1000;6;1.5;0;ENGLISH" });
            });
            t.IsBackground = true;
            t.SetApartmentState(System.Threading.ApartmentState.STA);
            t.Start();
            Assert.True(t.Join(10000));
            // Assert.Single asserts that the log error is shown exactly once.
            Assert.StartsWith("The log file can't be created.", Assert.Single(boxes.Texts));
            Assert.False(pp.initDone);
            Assert.True(pp.exit);
        }

        [Fact]
        public void StartStitchesScansIntoStripsWithLogQualityAndFrontViews()
        {
            // Six bands 360 columns apart make a 2200-column wall (360 × 5 + 400).
            using (Scans s = new Scans(6, 360, 0))
            {
                // The three front view names cover no angle field, a 000 angle and a trailing
                // suffix.
                s.AddFrontView("FV_000100_01_02_03.jpg");
                s.AddFrontView("FV_000500_01_02_03_000.jpg");
                s.AddFrontView("FV_000900_01_02_03_000_x.jpg");
                clsPostProcess pp = new clsPostProcess(new[] { Args(s) });
                frmPostProcess form = Start(pp);
                MessageBoxes boxes = Priv.Click(form, "btnStart_Click", DialogResult.OK);
                {
                    string log = Log(s);
                    // Takes the last "Quality [%];" line of the log and reads its second field,
                    // which is then checked against the message box text.
                    int quality = int.Parse(log.Split('\n').Last(l => l.StartsWith("Quality [%];")).Split(';')[1]);
                    Assert.InRange(quality, 50, 100);
                    Assert.Equal(new[] { "Post Process Matching Quality = " + quality + "%" }, boxes.Texts);
                }
                // In each expected name the last number is the difference of the two before it
                // (1000 − 0 = 1000, 2160 − 1000 = 1160).
                Assert.Equal(new[] { "newSS0000_000000_001000_1000.jpg", "newSS0001_001000_002160_1160.jpg" }, Names(s.Dir, "newSS*"));
                Assert.Empty(Names(s.Dir, "tempSS*"));
                // Without axial rotation every front view gets angle 0: the 000 field becomes 0, a
                // missing angle is appended, and the _x suffix is kept after it.
                Assert.Equal(new[] { "tmpFV_000100_01_02_03_0.jpg", "tmpFV_000500_01_02_03_0.jpg", "tmpFV_000900_01_02_03_0_x.jpg" }, Names(s.FrontView, "tmpFV*"));
                Assert.True(pp.exit);

                // The first strip is the wall from the artificial overlap (20 columns) on, seamless
                // across the joins at every 360 columns.
                clsBMP strip = new clsBMP(Path.Combine(s.Dir, "newSS0000_000000_001000_1000.jpg"));
                // Offsets 14 to 26, so index 6 is offset 20; the best match must sit exactly
                // there, and 4 columns off must be at least 1.8 times worse.
                double[] diffs = Enumerable.Range(14, 13).Select(o => MeanDiff(strip, s, o)).ToArray();
                Assert.Equal(diffs.Min(), diffs[20 - 14]);
                Assert.True(diffs[24 - 14] > 1.8 * diffs[20 - 14]);
            }
        }

        [Fact]
        public void BandsAfterTheSecondKeepTheirBrightnessCorrection()
        {
            // The lamp adds up to 60 per channel in the middle of each band, fading to 0 at its
            // edges.
            using (Scans s = new Scans(6, 360, 0, lamp: 60))
            {
                clsPostProcess pp = new clsPostProcess(new[] { Args(s) });
                frmPostProcess form = Start(pp);
                Priv.Click(form, "btnStart_Click", DialogResult.OK);
                // The strip starts at wall column 20, so band i's lit middle lies at strip column 360 * i + 180.
                clsBMP strip = new clsBMP(Path.Combine(s.Dir, "newSS0000_000000_001000_1000.jpg"));
                // Columns 900 and 540 are the middles of bands 2 and 1, so the test expects less
                // lamp brightness left over in band 2.
                Assert.True(Excess(strip, s, 900) < Excess(strip, s, 540));
            }
        }

        /// <summary>Mean brightness of the textured rows of a strip above the wall, over 20 columns from column x0.</summary>
        private static double Excess(clsBMP strip, Scans s, int x0)
        {
            // Rows 120 to H − 120 skip the dark water rows, which reach row 100 and start again at
            // row 700. The wall index is shifted 20 columns because strip column 0 is wall column
            // 20. The sum is divided by the number of channels read, giving a per-channel excess.
            System.Drawing.Bitmap b = strip.ToBitmap();
            double sum = 0; int n = 0;
            for (int y = 120; y < Scans.H - 120; y += 2)
                for (int x = x0; x < x0 + 20; x++)
                {
                    System.Drawing.Color c = b.GetPixel(x, y);
                    int p = 3 * (y * s.Length + x + 20);
                    sum += c.R + c.G + c.B - s.Wall[p] - s.Wall[p + 1] - s.Wall[p + 2];
                    n += 3;
                }
            return sum / n;
        }

        /// <summary>Mean absolute difference of the textured rows of a strip to the wall from column offset on.</summary>
        private static double MeanDiff(clsBMP strip, Scans s, int offset)
        {
            System.Drawing.Bitmap b = strip.ToBitmap();
            double sum = 0; int n = 0;
            // Samples every third row and column; the loop stops at whichever ends first, the wall
            // past the offset or the strip.
            for (int y = 120; y < Scans.H - 120; y += 3)
                for (int x = 0; x + offset < s.Length && x < b.Width; x += 3)
                {
                    System.Drawing.Color c = b.GetPixel(x, y);
                    int p = 3 * (y * s.Length + x + offset);
                    sum += Math.Abs(c.R - s.Wall[p]) + Math.Abs(c.G - s.Wall[p + 1]) + Math.Abs(c.B - s.Wall[p + 2]);
                    n += 3;
                }
            return sum / n;
        }

        [Theory]
        [InlineData(DialogResult.Yes)]
        [InlineData(DialogResult.No)]
        public void CancelAsksThenDeletesTemporaryStripsAndLogsAbort(DialogResult answer)
        {
            // A fake temporary strip is written so that the test can see whether closing deletes
            // it.
            using (Scans s = new Scans(2, 360, 0))
            {
                clsPostProcess pp = new clsPostProcess(new[] { Args(s) });
                frmPostProcess form = Start(pp);
                File.WriteAllText(Path.Combine(s.Dir, "tempSS0000_000000_001000_1000.jpg"), "x");
                CancelEventArgs e = new CancelEventArgs();
                using (MessageBoxes boxes = new MessageBoxes(answer))
                {
                    Priv.Call(form, "frmMain_Closing", form, e);
                    Assert.Equal(new[] { "Do you really want to quit? The new Sidescans will be deleted!" }, boxes.Texts);
                }
                // Yes lets the close go on: exit is set, the strip is deleted and the log ends
                // with the abort line. No cancels the close and leaves the strip in place.
                bool yes = answer == DialogResult.Yes;
                Assert.Equal(!yes, e.Cancel);
                Assert.Equal(yes, pp.exit);
                Assert.Equal(!yes, File.Exists(Path.Combine(s.Dir, "tempSS0000_000000_001000_1000.jpg")));
                Assert.Equal(yes, Log(s).EndsWith("PostProcess aborted!!"));
                // Closes the log so the folder can be deleted when Scans is disposed.
                pp.config.logfile.Close();
            }
        }

        [Fact]
        public void FewerThanTwoScansShowNotEnoughSA()
        {
            using (Scans s = new Scans(1, 360, 0))
            {
                clsPostProcess pp = new clsPostProcess(new[] { Args(s) });
                frmPostProcess form = Start(pp);
                MessageBoxes boxes = Priv.Click(form, "btnStart_Click", DialogResult.OK);
                {
                    Assert.Equal(new[] { "There are less than two SA-files. Could not do PostProcess" }, boxes.Texts);
                }
                Assert.True(pp.exit);
                // With one scan no strip of any kind may be written.
                Assert.Empty(Names(s.Dir, "*SS*"));
                pp.config.logfile.Close();
            }
        }

        [Fact]
        public void ParametersFiveEightAndNineFields()
        {
            using (Scans s = new Scans(1, 360, 0))
            {
                // Five fields; the comma decimal in 2,5 is accepted, and start angle, water width
                // and language take the values 6, 1.5 and SUISSE_GE.
                clsPostProcess five = new clsPostProcess(new[] { s.Dir + ";15;2,5;80;1200" });
                Assert.True(five.initDone);
                Assert.Equal(30, five.config.overlap);
                Assert.Equal(2.5f, five.config.pixelPerMM);
                Assert.Equal(6, five.config.startangle);
                Assert.Equal(1.5f, five.config.waterwidth);
                Assert.Equal("SUISSE_GE", five.config.language);
                five.config.logfile.Close();

                // The eighth field 1 turns sharpening on; language still falls back to SUISSE_GE.
                clsPostProcess eight = new clsPostProcess(new[] { s.Dir + ";15;2;80;1200;3;2;1" });
                Assert.True(eight.initDone);
                Assert.Equal(3, eight.config.startangle);
                Assert.Equal(2f, eight.config.waterwidth);
                Assert.True(eight.config.sharpen);
                Assert.Equal("SUISSE_GE", eight.config.language);
                eight.config.logfile.Close();

                // a start at 12 o'clock is hour 0; the argument may come in several tokens
                clsPostProcess nine = new clsPostProcess(new[] { s.Dir + ";15;2;80;1200;0;2;0;", "ENGLISH" });
                Assert.True(nine.initDone);
                Assert.Equal(0, nine.config.startangle);
                Assert.Equal("ENGLISH", nine.config.language);
                nine.config.logfile.Close();

                // An overlap of 0 is refused, yet a log file is still opened and has to be closed.
                clsPostProcess zero = new clsPostProcess(new[] { s.Dir + ";0;2;80;1200" });
                Assert.False(zero.initDone);
                Assert.True(zero.exit);
                zero.config.logfile.Close();
            }
        }

        [Fact]
        public void AxialRotationTurnsScansBackAndNamesFrontViewsWithTheAngle()
        {
            // With H = 800 rows for the full circle, 4 rows are 4 × 360 / 800 = 1.8 degrees.
            using (Scans s = new Scans(6, 360, 4)) // each band turned 4 rows (1.8 degrees) further
            {
                s.AddFrontView("FV_000100_01_02_03.jpg");
                s.AddFrontView("FV_000500_01_02_03_000.jpg");
                s.AddFrontView("FV_000900_01_02_03_000_x.jpg");
                clsPostProcess pp = new clsPostProcess(new[] { Args(s) });
                frmPostProcess form = Start(pp);
                // Rotation correction is switched on in config after construction, before the
                // click.
                pp.config.correctAxialRot = true;
                Priv.Click(form, "btnStart_Click", DialogResult.OK);
                // FV at 100 mm takes band 1 (at 360 mm, 4 rows: 180 hundredths of a degree), 500 band 2, 900 band 3
                Assert.Equal(new[] { "tmpFV_000100_01_02_03_180.jpg", "tmpFV_000500_01_02_03_360.jpg", "tmpFV_000900_01_02_03_540_x.jpg" }, Names(s.FrontView, "tmpFV*"));
                string log = Log(s);
                Assert.InRange(int.Parse(log.Split('\n').Last(l => l.StartsWith("Quality [%];")).Split(';')[1]), 50, 100);
            }
        }

        [Fact]
        public void MatchingFindsTheTrueOverlap()
        {
            // Bands 350 apart and 400 wide overlap by 50 columns, while the default argument 20
            // gives 40.
            using (Scans s = new Scans(5, 350, 0)) // bands overlap by 50 pixels; the start says 40
            {
                clsPostProcess pp = new clsPostProcess(new[] { Args(s) });
                frmPostProcess form = Start(pp);
                Priv.Click(form, "btnStart_Click", DialogResult.OK);
                // Five bands give four SA_ rows in the log; the seventh field of each must report
                // the measured 50.
                string[] rows = Log(s).Split('\n').Where(l => l.StartsWith("SA_")).ToArray();
                Assert.Equal(4, rows.Length);
                Assert.All(rows, r => Assert.Equal("50", r.Split(';')[6]));
            }
        }
    }
}
