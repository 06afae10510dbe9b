// The PTClock control of PTClockOCX (the product's own VB6 control, whose build is not in the repo): a
// clock face on which the pipes of a manhole (its inlets and outlets) are drawn as data lines at their
// clock positions, and on which the user picks a position. It is registered under PTClockClass's CLSID,
// so AxPTClock creates it (through AxHosting.AxHost) as COM would, and it raises the __PTClock events
// through its connection point.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Windows.Forms;
using AxHosting;

namespace PTClockOCX
{
    /// <summary>One data line: a pipe at a clock position (1 to 12), its label, and whether it leaves the manhole.</summary>
    public class DataLine : clsDataLine
    {
        private int position;
        private string label;
        private bool outlet;

        public DataLine(int position, string label, bool outlet)
        {
            set_Position(ref position);
            this.label = label ?? "";
            this.outlet = outlet;
        }

        /// <summary>Clock positions are the hours 1 to 12; 12 is the top of the pipe.</summary>
        public void set_Position(ref int p0)
        {
            if (p0 < 1 || p0 > 12) throw new ArgumentOutOfRangeException("Position", p0, "A clock position is an hour from 1 to 12.");
            position = p0;
        }

        public int get_Position() { return position; }
        public void set_Label(ref string p0) { label = p0 ?? ""; }
        public string get_Label() { return label; }
        public bool get_Outlet() { return outlet; }
        public void set_Outlet(ref bool p0) { outlet = p0; }
    }

    [Guid("845E32BF-BE13-41C2-9EEE-7C1A789C5034")]
    [ProgId("PTClockOCX.PTClock")]
    [ClassInterface(ClassInterfaceType.None)]
    public class PTClockControl : UserControl, _PTClock, IConnectionPointContainer
    {
        private readonly ConnectionPoint events;
        private readonly List<DataLine> lines = new List<DataLine>();
        private bool dataLines = true;
        private int selected;

        public PTClockControl()
        {
            events = new ConnectionPoint(this, typeof(__PTClock));
            // An own font and colour, so that the host (which reads them from here) is never asked back.
            base.Font = new Font(Control.DefaultFont, FontStyle.Regular);
            base.BackColor = SystemColors.Window;
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
        }

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP) { ppCP = ConnectionPoint.Find(riid, events); }
        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }

        private List<__PTClock> Sinks { get { return events.Sinks<__PTClock>(); } }

        // ---- the data lines ----------------------------------------------------------------------

        /// <summary>Whether the data lines are drawn.</summary>
        public bool get_DataLines() { return dataLines; }
        public void set_DataLines(ref bool p0) { dataLines = p0; Invalidate(); }

        public int DataLineCount() { return lines.Count; }

        public void DataLineClear() { lines.Clear(); Invalidate(); }

        /// <summary>Adds a line at clock position lngPosition (1 to 12); drawn from the next Refresh.</summary>
        public void DataLineAdd(ref int lngPosition, ref string strLabel, ref bool bolOutlet)
        {
            lines.Add(new DataLine(lngPosition, strLabel, bolOutlet));
        }

        /// <summary>Removes the line whose label is sKey, or (a number) the sKey-th line, counted from 1.</summary>
        public void DataLineRemove(ref object sKey)
        {
            int index = -1;
            string label = sKey as string;
            if (label != null) index = lines.FindIndex(l => string.Equals(l.get_Label(), label, StringComparison.OrdinalIgnoreCase));
            else if (sKey != null) index = Convert.ToInt32(sKey) - 1;
            if (index < 0 || index >= lines.Count) throw new ArgumentException("No data line " + sKey + ".", "sKey");
            lines.RemoveAt(index);
            Invalidate();
        }

        /// <summary>The lines, in the order they were added.</summary>
        public IList<DataLine> Lines { get { return lines.AsReadOnly(); } }

        // ---- the picked position -----------------------------------------------------------------

        /// <summary>The clock position the user picked (1 to 12), 0 for none.</summary>
        public int Position { get { return selected; } }

        /// <summary>Clears the picked position.</summary>
        public void Clear()
        {
            if (selected == 0) return;
            selected = 0;
            Invalidate();
            foreach (__PTClock s in Sinks) s.Change();
        }

        // ---- geometry and drawing ----------------------------------------------------------------

        private RectangleF Face()
        {
            float size = Math.Max(1, Math.Min(ClientSize.Width, ClientSize.Height) - 8);
            return new RectangleF((ClientSize.Width - size) / 2f, (ClientSize.Height - size) / 2f, size, size);
        }

        /// <summary>The point at clock position hour (fractions allowed) on a circle: 12 at the top, 3 at the right.</summary>
        public static PointF ClockPoint(double hour, PointF centre, float radius)
        {
            double angle = hour * Math.PI / 6;
            return new PointF(centre.X + (float)(radius * Math.Sin(angle)), centre.Y - (float)(radius * Math.Cos(angle)));
        }

        /// <summary>The clock position (1 to 12) nearest to a point, or 0 when it is off the face.</summary>
        public static int HourAt(PointF point, PointF centre, float radius)
        {
            double dx = point.X - centre.X, dy = centre.Y - point.Y;
            if (Math.Sqrt(dx * dx + dy * dy) > radius) return 0;
            double angle = Math.Atan2(dx, dy);
            if (angle < 0) angle += 2 * Math.PI;
            int hour = (int)Math.Round(angle * 6 / Math.PI) % 12;
            return hour == 0 ? 12 : hour;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            RectangleF face = Face();
            PointF centre = new PointF(face.X + face.Width / 2, face.Y + face.Height / 2);
            float r = face.Width / 2;
            g.FillEllipse(Brushes.White, face);
            g.DrawEllipse(Pens.Black, face);
            using (StringFormat centred = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
            {
                for (int h = 1; h <= 12; h++)
                {
                    g.DrawLine(Pens.Gray, ClockPoint(h, centre, r * 0.9f), ClockPoint(h, centre, r));
                    PointF p = ClockPoint(h, centre, r * 0.78f);
                    g.DrawString(h.ToString(), Font, h == selected ? Brushes.Red : Brushes.Black, p, centred);
                }
                if (dataLines)
                {
                    foreach (DataLine line in lines)
                    {
                        // Outlets (blue) point out of the manhole, inlets (green) into it.
                        using (Pen pen = new Pen(line.get_Outlet() ? Color.Blue : Color.Green, 2))
                        {
                            PointF rim = ClockPoint(line.get_Position(), centre, r * 0.65f);
                            pen.CustomEndCap = new AdjustableArrowCap(4, 4);
                            if (line.get_Outlet()) g.DrawLine(pen, centre, rim); else g.DrawLine(pen, rim, centre);
                            g.DrawString(line.get_Label(), Font, pen.Brush, ClockPoint(line.get_Position() + 0.4, centre, r * 0.55f), centred);
                        }
                    }
                }
            }
            if (selected > 0)
                using (Pen pen = new Pen(Color.Red, 3)) g.DrawLine(pen, centre, ClockPoint(selected, centre, r));
        }

        // ---- events ------------------------------------------------------------------------------

        private static short Shift(Keys k)
        {
            return (short)(((k & Keys.Shift) != 0 ? 1 : 0) | ((k & Keys.Control) != 0 ? 2 : 0) | ((k & Keys.Alt) != 0 ? 4 : 0));
        }

        private static short Button(MouseButtons b)
        {
            return (short)(((b & MouseButtons.Left) != 0 ? 1 : 0) | ((b & MouseButtons.Right) != 0 ? 2 : 0) | ((b & MouseButtons.Middle) != 0 ? 4 : 0));
        }

        /// <summary>A left click on the face picks the nearest clock position.</summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            short b = Button(e.Button), s = Shift(ModifierKeys); float x = e.X, y = e.Y;
            foreach (__PTClock sink in Sinks) sink.MouseDown(ref b, ref s, ref x, ref y);
            if (e.Button != MouseButtons.Left) return;
            RectangleF face = Face();
            int hour = HourAt(e.Location, new PointF(face.X + face.Width / 2, face.Y + face.Height / 2), face.Width / 2);
            if (hour == 0 || hour == selected) return;
            selected = hour;
            Invalidate();
            foreach (__PTClock sink in Sinks) sink.Change();
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            foreach (__PTClock sink in Sinks) sink.SelectAll();
        }

        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); short b = Button(e.Button), s = Shift(ModifierKeys); float x = e.X, y = e.Y; foreach (__PTClock sink in Sinks) sink.MouseUp(ref b, ref s, ref x, ref y); }
        protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e); short b = Button(e.Button), s = Shift(ModifierKeys); float x = e.X, y = e.Y; foreach (__PTClock sink in Sinks) sink.MouseMove(ref b, ref s, ref x, ref y); }
        protected override void OnKeyDown(KeyEventArgs e) { base.OnKeyDown(e); short k = (short)e.KeyCode, s = Shift(e.Modifiers); foreach (__PTClock sink in Sinks) sink.KeyDown(ref k, ref s); }
        protected override void OnKeyUp(KeyEventArgs e) { base.OnKeyUp(e); short k = (short)e.KeyCode, s = Shift(e.Modifiers); foreach (__PTClock sink in Sinks) sink.KeyUp(ref k, ref s); }
    }
}
