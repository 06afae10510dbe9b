/*
 * Builds the synthetic inputs in a fresh temporary folder. One wide wall image of random coloured
 * squares over a base colour has dark rows wrapping round row 0. It is cut into overlapping bands,
 * each optionally rolled by some rows and brightened in its middle, and saved as SA_ JPEGs named
 * by their start column. MessageBoxes answers modal boxes by polling the open forms on a timer,
 * and Priv runs private form handlers by reflection, Click on a separate STA thread that shows the
 * form first.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace PostProcess.Tests
{
    /// <summary>Makes scan folders: bands of one textured pipe wall with a dark water band at row 0.</summary>
    internal sealed class Scans : IDisposable
    {
        /// <summary>
        /// W is the width of one band and H the rows of the full circumference; rolled rows wrap
        /// modulo H.
        /// </summary>
        public const int W = 400, H = 800;
        public readonly string Root, Dir, FrontView;
        /// <summary>
        /// Kept in memory for the pixel checks; because the files are JPEG, the tests compare means
        /// rather than exact values.
        /// </summary>
        public byte[] Wall; // RGB, Length x H
        public int Length;

        /// <param name="lamp">how much brighter a lamp makes the middle of every band than its edges</param>
        public Scans(int count, int step, int rollPerBand, int seed = 7, int lamp = 0)
        {
            Root = Path.Combine(Path.GetTempPath(), "pptest_" + Guid.NewGuid().ToString("N"));
            Dir = Path.Combine(Root, "SCANS");
            FrontView = Path.Combine(Root, "FRONTVIEW");
            Directory.CreateDirectory(Dir);
            Directory.CreateDirectory(FrontView);
            // For example, 6 bands at step 360 give 360 × 5 + 400 = 2200 columns.
            Length = step * (count - 1) + W;
            Random rnd = new Random(seed);
            Wall = new byte[3 * Length * H];
            for (int p = 0; p < Wall.Length; p += 3) { Wall[p] = 150; Wall[p + 1] = 120; Wall[p + 2] = 90; }
            // Draws Length × H / 40 squares of side 2 to 9; a start at −5 lets squares be clipped
            // by the top and left edges.
            for (int i = 0; i < Length * H / 40; i++)
            {
                int s = rnd.Next(2, 10), cx = rnd.Next(-5, Length), cy = rnd.Next(-5, H);
                byte r = (byte)rnd.Next(40, 256), g = (byte)rnd.Next(40, 220), b = (byte)rnd.Next(30, 200);
                for (int y = Math.Max(0, cy); y < Math.Min(H, cy + s); y++)
                    for (int x = Math.Max(0, cx); x < Math.Min(Length, cx + s); x++)
                    {
                        int p = 3 * (y * Length + x); Wall[p] = r; Wall[p + 1] = g; Wall[p + 2] = b;
                    }
            }
            // Rows 0 to 100 and 700 to 799 form one dark band across row 0, because rows wrap.
            for (int y = 0; y < H; y++)
                if (y <= 100 || y >= H - 100) // symmetric round row 0
                    for (int x = 0; x < Length; x++) { int p = 3 * (y * Length + x); Wall[p] = 20; Wall[p + 1] = 30; Wall[p + 2] = 45; }
            for (int i = 0; i < count; i++)
            {
                byte[] band = new byte[3 * W * H];
                // Band i copies wall columns i × step to i × step + W − 1, moving row y to row (y
                // + roll) % H, so later bands are turned further.
                int roll = rollPerBand * i;
                for (int y = 0; y < H; y++)
                    Buffer.BlockCopy(Wall, 3 * (y * Length + i * step), band, 3 * ((y + roll) % H) * W, 3 * W);
                for (int p = 0; p < band.Length; p++)
                    band[p] = (byte)Math.Min(255, band[p] + (int)(lamp * Math.Sin(Math.PI * (p / 3 % W) / W)));
                // Named by start column, for example SA_000360.jpg for band 1 at step 360.
                Save(band, W, H, Path.Combine(Dir, string.Format("SA_{0:D6}.jpg", i * step)));
            }
        }

        /// <summary>
        /// A black 32 × 24 image; only its name matters to the tests.
        /// </summary>
        public void AddFrontView(string name) { Save(new byte[3 * 32 * 24], 32, 24, Path.Combine(FrontView, name)); }

        /// <summary>
        /// Writes the RGB buffer row by row in the BGR byte order of Format24bppRgb, copying a
        /// whole stride each time so the padding bytes are written as zeros.
        /// </summary>
        public static void Save(byte[] rgb, int w, int h, string path)
        {
            using (Bitmap bmp = new Bitmap(w, h, PixelFormat.Format24bppRgb))
            {
                BitmapData bd = bmp.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
                byte[] row = new byte[bd.Stride];
                for (int y = 0; y < h; y++)
                {
                    for (int x = 0; x < w; x++) { int s = 3 * (y * w + x); row[3 * x] = rgb[s + 2]; row[3 * x + 1] = rgb[s + 1]; row[3 * x + 2] = rgb[s]; }
                    Marshal.Copy(row, 0, new IntPtr(bd.Scan0.ToInt64() + (long)y * bd.Stride), bd.Stride);
                }
                bmp.UnlockBits(bd);
                bmp.Save(path, ImageFormat.Jpeg);
            }
        }

        /// <summary>
        /// A failed deletion is ignored so that disposal never throws.
        /// </summary>
        public void Dispose() { try { Directory.Delete(Root, true); } catch { } }
    }

    /// <summary>Answers the message boxes that the form shows, and keeps their texts.</summary>
    internal sealed class MessageBoxes : IDisposable
    {
        public readonly List<string> Texts = new List<string>();
        /// <summary>
        /// A Windows Forms timer ticks on the thread that created it, including inside a
        /// MessageBox's modal loop, so this object has to be created on the thread that shows the
        /// boxes.
        /// </summary>
        private readonly Timer m_timer = new Timer();

        public MessageBoxes(DialogResult answer)
        {
            m_timer.Interval = 50;
            m_timer.Tick += delegate
            {
                // Works on a copy of the list, because answering a box closes it and changes
                // Application.OpenForms during the loop.
                foreach (Form f in new List<Form>(EnumForms()))
                    if (f.GetType().Name == "MessageBoxForm" && f.Visible)
                    {
                        Texts.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                        // Setting DialogResult closes the modal form and makes the box return this
                        // answer.
                        f.DialogResult = answer;
                    }
            };
            m_timer.Start();
        }

        private static IEnumerable<Form> EnumForms() { foreach (Form f in Application.OpenForms) yield return f; }

        public void Dispose() { m_timer.Stop(); m_timer.Dispose(); }
    }

    internal static class Priv
    {
        /// <summary>
        /// Shows the form and runs a click handler on a thread of its own (OpenFolder names its thread,
        /// once per thread), answering its message boxes; returns them.
        /// </summary>
        public static MessageBoxes Click(object form, string handler, DialogResult answer)
        {
            // Runs on a new STA thread, so each call gets a fresh thread; an exception is caught
            // there and rethrown on the test's thread.
            MessageBoxes boxes = null;
            Exception error = null;
            System.Threading.Thread t = new System.Threading.Thread(delegate ()
            {
                try
                {
                    using (boxes = new MessageBoxes(answer))
                    {
                        ((Form)form).Show(); // as Application.Run does: the window's thread gets the posted updates
                        Call(form, handler, form, EventArgs.Empty);
                    }
                }
                catch (Exception e) { error = e; }
            });
            t.SetApartmentState(System.Threading.ApartmentState.STA);
            t.Start();
            // Waits without a timeout; the boxes are already disposed but their Texts stay
            // readable.
            t.Join();
            if (error != null) throw error;
            return boxes;
        }

        public static object Call(object o, string method, params object[] args)
        {
            // Finds only non-public instance methods.
            return o.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(o, args);
        }
    }
}
