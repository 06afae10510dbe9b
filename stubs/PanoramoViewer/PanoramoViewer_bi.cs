// Stand-in for the PanoramoViewer server (the panorama and point-cloud renderer behind
// IPanoramoViewer_bi, CLSID 1417842A-42C8-497B-8987-DC78BDC71478) that TORLATIX.DrasaRia embeds
// and loads through Dalrivex.Com.Activator.DllCreate. A plain renderer: it draws a schematic pipe
// view of the film at the given distance, view direction and zoom in the caller's window, an
// unfolded band, a settings dialog, BMP snapshots, a small command menu; measurements are plain
// values (the view's distance). 3-D measurement activation is always refused.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace PanoramoViewer
{
    [Guid("1417842A-42C8-497B-8987-DC78BDC71478")]
    public class PanoramoViewer_bi
    {
        public const int MinMenuID = 40000;

        readonly Dictionary<int, int> m_parents = new Dictionary<int, int>();
        readonly Dictionary<int, View> m_views = new Dictionary<int, View>();
        View m_unfolded;
        int m_unfoldedParent;
        bool m_startUnfolded;
        int m_clientMenu;
        byte m_menuMask;

        internal string m_film = "";
        internal double m_distM;
        internal int m_pos1, m_phi, m_bi, m_zoomW = 90;
        internal double m_gamma = 1.0;
        string m_lang = "EN", m_sequence = "", m_pointCloud;
        ushort m_pointCloudID;
        int m_measure3DMode, m_measureID;
        double m_lastMeasure, m_last3D;

        public bool CreateUse(int aUserHandle, string strParamList)
        {
            if (m_parents.ContainsKey(aUserHandle)) return false;
            m_parents[aUserHandle] = aUserHandle;
            return true;
        }

        /// <summary>
        /// strParamList: "","film","distM","pos1","phi","bi","zoomW" (quoted, comma-separated).
        /// Returns the handle of the view window.
        /// </summary>
        public int Show(int aUserHandle, bool bShow, string strParamList)
        {
            string[] f = (strParamList ?? "").Split(new[] { "\",\"" }, StringSplitOptions.None);
            if (f.Length == 7)
            {
                m_film = f[1];
                m_distM = ParseNum(f[2]);
                m_pos1 = (int)ParseNum(f[3]);
                m_phi = (int)ParseNum(f[4]);
                m_bi = (int)ParseNum(f[5]);
                m_zoomW = (int)ParseNum(f[6].TrimEnd('"'));
            }
            View v;
            if (!m_views.TryGetValue(aUserHandle, out v))
            {
                int parent;
                if (!m_parents.TryGetValue(aUserHandle, out parent)) parent = aUserHandle;
                v = new View(this, false);
                m_views[aUserHandle] = v;
                Attach(v, parent);
            }
            v.Visible = bShow;
            v.Invalidate();
            if (bShow && m_startUnfolded && m_unfolded == null) OpenUnfoldedView();
            if (m_unfolded != null) m_unfolded.Invalidate();
            return v.Handle.ToInt32();
        }

        public void FreeUse(int aUserHandle)
        {
            View v;
            if (m_views.TryGetValue(aUserHandle, out v)) { v.Dispose(); m_views.Remove(aUserHandle); }
            m_parents.Remove(aUserHandle);
        }

        public bool DigPicture(string EDETextList, string PicFile, string IniFile)
        {
            return Snapshot(false, EDETextList, PicFile);
        }

        /// <summary>DistM;Pos1;ViewDir;BI;ViewZoomW</summary>
        public string GetPosition()
        {
            return m_distM.ToString("0.000", CultureInfo.InvariantCulture) + ";" + m_pos1 + ";" + m_phi + ";" + m_bi + ";" + m_zoomW;
        }

        public void SetParent(int aUser, int aParent)
        {
            m_parents[aUser] = aParent;
            View v;
            if (m_views.TryGetValue(aUser, out v)) Attach(v, aParent);
        }

        public void ParentResized()
        {
            foreach (View v in m_views.Values) if (v.Parent != null) v.Bounds = v.Parent.ClientRectangle;
            if (m_unfolded != null && m_unfolded.Parent != null) m_unfolded.Bounds = m_unfolded.Parent.ClientRectangle;
        }

        public void SendMenuCommand(int anId)
        {
            switch (anId - MinMenuID)
            {
                case 0: m_zoomW = Math.Max(10, m_zoomW - 10); break;
                case 1: m_zoomW = Math.Min(180, m_zoomW + 10); break;
                case 2: m_phi = (m_phi + 345) % 360; break;
                case 3: m_phi = (m_phi + 15) % 360; break;
                case 4: Settings(); break;
                case 5: OpenUnfoldedView(); break;
                default: return;
            }
            Redraw();
        }

        public int GetServerMinMenuID() { return MinMenuID; }

        public void RestoreDefaultMenu() { m_clientMenu = 0; m_menuMask = 0; }

        /// <summary>
        /// Records where the host wants the viewer's commands; bDisplayMask selects which of
        /// the commands of SendMenuCommand (bit n = MinMenuID + n: zoom in, zoom out, look left, look right, settings, unfolded view) it shows. There are no native menus to write into here.
        /// </summary>
        public void AddPanoramoViewerMenu(int hClientMenu, int nPosition, byte bDisplayMask)
        {
            m_clientMenu = hClientMenu;
            m_menuMask = bDisplayMask;
        }

        public void Measure() { m_lastMeasure = m_distM; }

        public void SetLang(string strLang) { m_lang = strLang; }

        public bool StartWithUnfoldedView(bool bOpen) { m_startUnfolded = bOpen; return true; }

        public bool SetWindowPos(int nWindow, int nTop, int nLeft, int nWidth, int nHeight)
        {
            View v = nWindow == 1 ? m_unfolded : (m_views.Count > 0 ? new List<View>(m_views.Values)[0] : null);
            if (v == null) return false;
            v.Bounds = new Rectangle(nLeft, nTop, nWidth, nHeight);
            return true;
        }

        public void SetUnfoldedViewParent(int hParent) { m_unfoldedParent = hParent; if (m_unfolded != null) Attach(m_unfolded, hParent); }

        public void OpenUnfoldedView()
        {
            if (m_unfolded == null) m_unfolded = new View(this, true);
            Attach(m_unfolded, m_unfoldedParent);
            m_unfolded.Visible = true;
        }

        public bool SetGammaCorr(double dCorrection)
        {
            if (dCorrection <= 0) return false;
            m_gamma = dCorrection;
            Redraw();
            return true;
        }

        public void Settings()
        {
            using (Form dlg = new Form())
            {
                NumericUpDown zoom = new NumericUpDown { Minimum = 10, Maximum = 180, Value = m_zoomW, Left = 120, Top = 10 };
                NumericUpDown gamma = new NumericUpDown { Minimum = 0.1M, Maximum = 5, DecimalPlaces = 2, Increment = 0.1M, Value = (decimal)m_gamma, Left = 120, Top = 40 };
                Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 20, Top = 80 };
                Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 120, Top = 80 };
                dlg.Text = "PanoramoViewer settings";
                dlg.ClientSize = new Size(240, 120);
                dlg.Controls.AddRange(new Control[] { new Label { Text = "Zoom width (deg)", Left = 10, Top = 12 }, zoom,
                    new Label { Text = "Gamma", Left = 10, Top = 42 }, gamma, ok, cancel });
                dlg.AcceptButton = ok;
                dlg.CancelButton = cancel;
                if (dlg.ShowDialog() != DialogResult.OK) return;
                m_zoomW = (int)zoom.Value;
                m_gamma = (double)gamma.Value;
            }
            Redraw();
        }

        /// <summary>Mean luminance (0..1) of the rendered view.</summary>
        public double GetBrightness()
        {
            using (Bitmap b = Render(false, 160, 120, null))
            {
                double sum = 0;
                for (int y = 0; y < b.Height; y++)
                    for (int x = 0; x < b.Width; x++) sum += b.GetPixel(x, y).GetBrightness();
                return sum / (b.Width * b.Height);
            }
        }

        /// <summary>nUnit 1 gives feet, otherwise metres; nExitCode 0 is success.</summary>
        public void MeasureEx(int nType, int nUnit, ref double dValue, ref int nExitCode, int nSIMeasType)
        {
            Measure();
            dValue = nUnit == 1 ? m_lastMeasure / 0.3048 : m_lastMeasure;
            nExitCode = 0;
        }

        public void OpenPointCloud(string sPath, ref ushort nPID)
        {
            if (!File.Exists(sPath)) { nPID = 0; return; }
            m_pointCloud = sPath;
            nPID = ++m_pointCloudID;
        }

        public void OpenSequence(string sSequence) { m_sequence = sSequence; }

        public void GetMeasureExLastValue(ref double dValue) { dValue = m_lastMeasure; }

        public bool HasPointCloud() { return m_pointCloud != null; }

        public void GetUnfoldedViewZoom(ref ushort hWnd) { hWnd = (ushort)(9000 / Math.Max(1, m_zoomW)); }

        public void GetFilmParams(ref string sFilmParams)
        {
            sFilmParams = m_film + ";" + GetPosition() + ";" + m_sequence;
        }

        public void ResetUnfoldedViewWin32Parent() { m_unfoldedParent = 0; if (m_unfolded != null) Attach(m_unfolded, 0); }

        public bool DigUnfoldedViewPicture(string EDETextList, string PicFile, string IniFile)
        {
            return Snapshot(true, EDETextList, PicFile);
        }

        /// <summary>0 ends, 1 shows, 3 edits the 3-D measurement; -1 without a point cloud.</summary>
        public int Measure3D(int nCommand)
        {
            if (m_pointCloud == null) return -1;
            m_measure3DMode = nCommand;
            if (nCommand != 0) { m_last3D = m_distM; m_measureID++; }
            Redraw();
            return 0;
        }

        public void GetMeasure3DLastValue(ref int nValue, ref double dValue) { nValue = m_measure3DMode; dValue = m_last3D; }

        /// <summary>Activation needs the maker's key service, which this stand-in lacks: always refused.</summary>
        public bool Activate3DMeasurement(string sKey) { return false; }

        public void GetMeasure3DResult(ref int nId, ref int nValue, ref double dValue, ref bool bResult)
        {
            nId = m_measureID; nValue = m_measure3DMode; dValue = m_last3D; bResult = m_measureID > 0;
        }

        static double ParseNum(string s)
        {
            double d;
            double.TryParse(s.Trim('"').Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out d);
            return d;
        }

        static void Attach(View v, int hParent)
        {
            Control parent = hParent == 0 ? null : Control.FromHandle(new IntPtr(hParent));
            if (parent == null)
            {
                Form f = new Form { Text = v.Unfolded ? "Unfolded view" : "PanoramoViewer", ClientSize = new Size(400, 300) };
                f.Show();
                parent = f;
            }
            v.Parent = parent;
            v.Bounds = parent.ClientRectangle;
            v.BringToFront();
        }

        void Redraw()
        {
            foreach (View v in m_views.Values) v.Invalidate();
            if (m_unfolded != null) m_unfolded.Invalidate();
        }

        bool Snapshot(bool unfolded, string text, string file)
        {
            View v = unfolded ? m_unfolded : (m_views.Count > 0 ? new List<View>(m_views.Values)[0] : null);
            int w = v != null && v.Width > 0 ? v.Width : 640, h = v != null && v.Height > 0 ? v.Height : 480;
            try
            {
                using (Bitmap b = Render(unfolded, w, h, text)) b.Save(file, ImageFormat.Bmp);
                return true;
            }
            catch (Exception) { return false; }
        }

        /// <summary>
        /// Draws the pipe seen from inside (rings, the view direction phi as a clock hand, the
        /// zoom as the ring spacing) or, unfolded, the wall as a band from 6 o'clock round to
        /// 6 o'clock; gamma lightens or darkens the wall.
        /// </summary>
        internal Bitmap Render(bool unfolded, int w, int h, string text)
        {
            Bitmap b = new Bitmap(w, h, PixelFormat.Format24bppRgb);
            int wall = (int)Math.Round(255 * Math.Pow(0.45, 1.0 / m_gamma));
            using (Graphics g = Graphics.FromImage(b))
            using (Font font = new Font(FontFamily.GenericSansSerif, 9))
            {
                g.Clear(Color.FromArgb(wall / 3, wall / 3, wall / 4));
                if (unfolded)
                {
                    for (int i = 0; i <= 12; i++)
                    {
                        int y = i * h / 12;
                        g.DrawLine(Pens.Gray, 0, y, w, y);
                        g.DrawString(((i + 6) % 12 == 0 ? 12 : (i + 6) % 12) + "h", font, Brushes.White, 2, y);
                    }
                    int step = Math.Max(4, w * 10 / Math.Max(10, m_zoomW));
                    for (int x = (int)(m_distM * 1000) % step; x < w; x += step) g.DrawLine(Pens.DimGray, x, 0, x, h);
                }
                else
                {
                    int cx = w / 2, cy = h / 2, rmax = Math.Min(w, h) / 2;
                    using (Brush br = new SolidBrush(Color.FromArgb(wall, wall, (int)(wall * 0.8))))
                        g.FillEllipse(br, cx - rmax, cy - rmax, 2 * rmax, 2 * rmax);
                    int rings = Math.Max(2, 180 / Math.Max(10, m_zoomW) * 3);
                    for (int i = 1; i <= rings; i++)
                    {
                        int r = rmax * i / (rings + 1);
                        g.DrawEllipse(Pens.Black, cx - r, cy - r, 2 * r, 2 * r);
                    }
                    double a = (m_phi - 90) * Math.PI / 180;
                    using (Pen p = new Pen(Color.Red, 3))
                        g.DrawLine(p, cx, cy, cx + (int)(rmax * Math.Cos(a)), cy + (int)(rmax * Math.Sin(a)));
                    if (m_measure3DMode != 0) g.DrawString("3D " + m_last3D.ToString("0.000") + " m", font, Brushes.Yellow, 4, h - 36);
                }
                g.DrawString(Path.GetFileName(m_film) + "  " + m_distM.ToString("0.000") + " m  phi " + m_phi + "  BI " + m_bi + "  zoom " + m_zoomW,
                    font, Brushes.White, 4, 4);
                if (!string.IsNullOrEmpty(text)) g.DrawString(text.Replace(";", "  "), font, Brushes.Yellow, 4, h - 18);
            }
            return b;
        }

        internal sealed class View : Control
        {
            readonly PanoramoViewer_bi m_owner;
            internal readonly bool Unfolded;

            public View(PanoramoViewer_bi owner, bool unfolded)
            {
                m_owner = owner;
                Unfolded = unfolded;
                SetStyle(ControlStyles.ResizeRedraw, true);
            }

            protected override void OnPaint(PaintEventArgs e)
            {
                if (Width <= 0 || Height <= 0) return;
                using (Bitmap b = m_owner.Render(Unfolded, Width, Height, null)) e.Graphics.DrawImage(b, 0, 0);
            }
        }
    }
}
