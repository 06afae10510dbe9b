// Stand-in for ScanExplorer's remote interface TORLATIX.ScanExplorer.cInterface (the scan viewer
// program is not to be had here). It keeps one project's state the way the commands describe it:
// INIT (path;client;code), LOADPROJECT (a project file of KEY=value lines, DISTANCE_START and
// DISTANCE_END in mm), SETPOSITION (metres;clock hour), CREATEGRAPHIC (the graphic record), CLOSE;
// it answers the parameters from that state, writes view snapshots as plain JPG pictures of it, and
// reports each accepted command through MsgFromScanExplorer.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;

namespace TORLATIX.ScanExplorer
{
    public delegate void MsgFromScanExplorerEventHandler(string msg, string parms);

    public class cInterface : IDisposable
    {
        public event MsgFromScanExplorerEventHandler MsgFromScanExplorer;

        string m_path, m_client, m_clientCode;
        string m_project;
        double m_startM, m_endM, m_distM;
        int m_clock = 12;
        readonly List<string> m_graphics = new List<string>();
        int m_nextGraphicID = 1;

        public cInterface()
        {
        }

        public bool MsgFromWinCan(string cmd, string parms)
        {
            string[] p = (parms ?? "").Split(';');
            switch ((cmd ?? "").ToUpperInvariant())
            {
                case "INIT":
                    if (p[0].Length == 0) return false;
                    m_path = p[0];
                    m_client = p.Length > 1 ? p[1] : "";
                    m_clientCode = p.Length > 2 ? p[2] : "";
                    return Raise("INIT", m_path);
                case "LOADPROJECT":
                    if (m_path == null || !File.Exists(parms)) return false;
                    m_startM = m_endM = 0;
                    foreach (string line in File.ReadAllLines(parms))
                    {
                        int eq = line.IndexOf('=');
                        if (eq < 0) continue;
                        string key = line.Substring(0, eq).Trim().ToUpperInvariant();
                        if (key == "DISTANCE_START") m_startM = ToNum(line.Substring(eq + 1)) / 1000;
                        else if (key == "DISTANCE_END") m_endM = ToNum(line.Substring(eq + 1)) / 1000;
                    }
                    m_project = parms;
                    m_distM = m_startM;
                    m_clock = 12;
                    m_graphics.Clear();
                    m_nextGraphicID = 1;
                    return Raise("PROJECTLOADED", parms);
                case "SETPOSITION":
                    if (m_project == null || p.Length < 2) return false;
                    double d = ToNum(p[0]);
                    int h = (int)ToNum(p[1]);
                    if (d < Math.Min(m_startM, m_endM) || d > Math.Max(m_startM, m_endM) || h < 1 || h > 12) return false;
                    m_distM = d;
                    m_clock = h;
                    return Raise("POSITIONCHANGED", Num(m_distM) + ";" + m_clock);
                case "CREATEGRAPHIC":
                    // id;type;R;B;G;width;dash;label;opcode;FLAGS=...;layer;0;0;mode;NUM20=n;n points of 3 fields
                    if (m_project == null || p.Length < 15) return false;
                    int id, n;
                    if (!int.TryParse(p[0], out id) || id != m_nextGraphicID || !p[14].StartsWith("NUM20=")
                        || !int.TryParse(p[14].Substring(6), out n) || p.Length != 15 + 3 * n + (n == 0 ? 1 : 0)) return false;
                    m_graphics.Add(parms);
                    m_nextGraphicID = id + 1;
                    return Raise("GRAPHICCREATED", parms);
                case "CLOSE":
                    m_project = null;
                    m_graphics.Clear();
                    return Raise("PROJECTCLOSED", "");
            }
            return false;
        }

        public string GetScanExParam(string name)
        {
            switch ((name ?? "").ToUpperInvariant())
            {
                case "NEXTGRAPHICID": return m_nextGraphicID.ToString();
                case "VERSION": return typeof(cInterface).Assembly.GetName().Version.ToString();
                case "DISTANCEM":
                case "GAUGE": return m_distM.ToString();
                case "CLOCKH": return m_clock.ToString();
                case "PHOTO1": case "PHOTO2": case "PHOTO_SIDESCAN": case "PHOTO_FRONTVIEW": case "PHOTO_3DVIEW": case "PHOTO_PANOVIEW":
                case "SNAPSHOT": case "PNLEFTVIDEOJPG": case "PNRIGHTVIDEOJPG": case "PNSTEREOVIDEOJPG": case "PNFRONTVIEWVIDEOJPG":
                case "PNPANORAMAVIDEOJPG": case "PNSIDESCANVIDEOJPG":
                    return m_project == null ? "" : Snapshot(name.ToUpperInvariant());
            }
            return "";
        }

        /// <summary>Writes a picture of the current view (project, view, position, graphics) as JPG.</summary>
        string Snapshot(string view)
        {
            string dir = Path.Combine(Path.GetTempPath(), "ScanExplorer");
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, view + "_" + DateTime.Now.Ticks + ".jpg");
            using (Bitmap b = new Bitmap(640, 480))
            using (Graphics g = Graphics.FromImage(b))
            using (Font f = new Font(FontFamily.GenericSansSerif, 12))
            {
                g.Clear(Color.DimGray);
                g.DrawString(Path.GetFileName(m_project) + "\n" + view + "\n" + Num(m_distM) + " m, " + m_clock + " h\n"
                    + m_graphics.Count + " graphics", f, Brushes.White, 10, 10);
                b.Save(file, ImageFormat.Jpeg);
            }
            return file;
        }

        bool Raise(string msg, string parms)
        {
            MsgFromScanExplorerEventHandler h = MsgFromScanExplorer;
            if (h != null) h(msg, parms);
            return true;
        }

        static double ToNum(string s)
        {
            double d;
            if (!double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, out d))
                double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d);
            return d;
        }

        static string Num(double d) { return d.ToString("0.000"); }

        public void Dispose()
        {
            m_project = null;
            m_path = null;
        }
    }
}
