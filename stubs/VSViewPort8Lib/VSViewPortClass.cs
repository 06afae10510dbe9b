// Stands in for the VSViewPort8 ActiveX control itself (CLSID E4C4BE54-…): a plain scrolling panel
// over a virtual area (pixels) that shows its Picture scrolled with it, raising the control's events
// through its connection point. AxHosting.AxHost creates it for AxVSViewPort.
using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Windows.Forms;
using AxHosting;

namespace VSViewPort8Lib
{
    [Guid("E4C4BE54-269F-4BD2-8A17-7990C520F89B")]
    [ProgId("VSViewPort8.VSViewPort")]
    public class VSViewPortClass : Panel, IVSViewPort, IConnectionPointContainer
    {
        private readonly ConnectionPoint events;
        private bool enabled = true;
        private BorderStyleSettings borderStyle = BorderStyleSettings.bsFixedSingle;
        private MousePointerSettings mousePointer;
        private stdole.IPictureDisp mouseIcon, picture;
        private bool autoScroll = true;
        private double virtualWidth, virtualHeight;
        private string accessibleValue = "";
        private object accessibleRole;

        public VSViewPortClass()
        {
            events = new ConnectionPoint(this, typeof(_IVSViewPortEvents));
            // Own colour and font, so the host (which reads them from here) never asks back.
            base.BackColor = SystemColors.Window;
            base.Font = new Font(Control.DefaultFont, FontStyle.Regular);
            base.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            DoubleBuffered = true;
            base.AutoScroll = true;
            HorizontalScroll.SmallChange = VerticalScroll.SmallChange = 16;
        }

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP) { ppCP = ConnectionPoint.Find(riid, events); }
        /// <summary>
        /// Enumerating connection points throws NotImplementedException here, whereas a COM
        /// connection point container is expected to return an enumerator; only FindConnectionPoint
        /// works.
        /// </summary>
        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }

        private static short Button(MouseButtons b)
        {
            return (short)(((b & MouseButtons.Left) != 0 ? 1 : 0) | ((b & MouseButtons.Right) != 0 ? 2 : 0) | ((b & MouseButtons.Middle) != 0 ? 4 : 0));
        }

        private static short Shift()
        {
            Keys k = Control.ModifierKeys;
            return (short)(((k & Keys.Shift) != 0 ? 1 : 0) | ((k & Keys.Control) != 0 ? 2 : 0) | ((k & Keys.Alt) != 0 ? 4 : 0));
        }

        protected override void OnClick(EventArgs e) { base.OnClick(e); foreach (var s in events.Sinks<_IVSViewPortEvents>()) s.Click(); }
        protected override void OnDoubleClick(EventArgs e) { base.OnDoubleClick(e); foreach (var s in events.Sinks<_IVSViewPortEvents>()) s.DblClick(); }
        protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e); foreach (var s in events.Sinks<_IVSViewPortEvents>()) s.MouseDown(Button(e.Button), Shift(), e.X, e.Y); }
        protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e); foreach (var s in events.Sinks<_IVSViewPortEvents>()) s.MouseMove(Button(e.Button), Shift(), e.X, e.Y); }
        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); foreach (var s in events.Sinks<_IVSViewPortEvents>()) s.MouseUp(Button(e.Button), Shift(), e.X, e.Y); }
        protected override void OnScroll(ScrollEventArgs se) { base.OnScroll(se); Invalidate(); RaiseScroll(); }

        private void RaiseScroll()
        {
            foreach (var s in events.Sinks<_IVSViewPortEvents>()) s.Scroll();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Image image = OlePicture.ToImage(picture);
            if (image != null) e.Graphics.DrawImage(image, AutoScrollPosition.X, AutoScrollPosition.Y, image.Width, image.Height);
        }

        /// <summary>Sets the virtual area and scrolls to the given position, raising Scroll when it moves.</summary>
        private void Extent(double width, double height, double left, double top)
        {
            virtualWidth = Math.Max(0, width);
            virtualHeight = Math.Max(0, height);
            Point before = AutoScrollPosition;
            AutoScrollMinSize = autoScroll ? new Size((int)virtualWidth, (int)virtualHeight) : Size.Empty;
            AutoScrollPosition = new Point((int)Math.Max(0, left), (int)Math.Max(0, top));
            Invalidate();
            if (AutoScrollPosition != before) RaiseScroll();
        }

        public int hWnd { get { return Handle.ToInt32(); } }
        bool IVSViewPort.Enabled { get { return enabled; } set { enabled = value; base.Enabled = value; } }
        BorderStyleSettings IVSViewPort.BorderStyle
        {
            get { return borderStyle; }
            set { borderStyle = value; base.BorderStyle = value == BorderStyleSettings.bsNone ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle; }
        }
        public AppearanceSettings Appearance { get; set; }
        uint IVSViewPort.BackColor { get { return unchecked((uint)ColorTranslator.ToOle(base.BackColor)); } set { base.BackColor = ColorTranslator.FromOle(unchecked((int)value)); } }
        public MousePointerSettings MousePointer
        {
            get { return mousePointer; }
            set
            {
                mousePointer = value;
                // Only the cross, I-beam, hourglass, size-all and no-drop settings change the
                // cursor here; the resize pointers, the up arrow and mpCustom all fall back to the
                // default cursor, and MouseIcon is never shown, unlike the VB MousePointer
                // convention, where mpCustom displays the MouseIcon picture.
                switch (value)
                {
                    case MousePointerSettings.mpCross: Cursor = Cursors.Cross; break;
                    case MousePointerSettings.mpIBeam: Cursor = Cursors.IBeam; break;
                    case MousePointerSettings.mpHourglass: Cursor = Cursors.WaitCursor; break;
                    case MousePointerSettings.mpSizeAll: Cursor = Cursors.SizeAll; break;
                    case MousePointerSettings.mpNoDrop: Cursor = Cursors.No; break;
                    default: Cursor = Cursors.Default; break;
                }
            }
        }
        public stdole.IPictureDisp MouseIcon { get { return mouseIcon; } set { mouseIcon = value; } }
        public stdole.IPictureDisp Picture { get { return picture; } set { picture = value; Invalidate(); } }
        bool IVSViewPort.AutoScroll { get { return autoScroll; } set { autoScroll = value; Extent(virtualWidth, virtualHeight, VirtualLeft, VirtualTop); } }
        public double VirtualWidth { get { return virtualWidth; } set { Extent(value, virtualHeight, VirtualLeft, VirtualTop); } }
        public double VirtualHeight { get { return virtualHeight; } set { Extent(virtualWidth, value, VirtualLeft, VirtualTop); } }
        public double VirtualLeft { get { return -AutoScrollPosition.X; } set { Extent(virtualWidth, virtualHeight, value, VirtualTop); } }
        public double VirtualTop { get { return -AutoScrollPosition.Y; } set { Extent(virtualWidth, virtualHeight, VirtualLeft, value); } }
        public double LargeChangeHorz { get { return HorizontalScroll.LargeChange; } set { HorizontalScroll.LargeChange = (int)value; } }
        public double LargeChangeVert { get { return VerticalScroll.LargeChange; } set { VerticalScroll.LargeChange = (int)value; } }
        public double SmallChangeHorz { get { return HorizontalScroll.SmallChange; } set { HorizontalScroll.SmallChange = (int)value; } }
        public double SmallChangeVert { get { return VerticalScroll.SmallChange; } set { VerticalScroll.SmallChange = (int)value; } }
        public bool Track { get; set; } = true;
        public short Version { get { return 800; } set { } }
        public bool MouseScroll { get; set; } = true;
        public bool ProportionalBars { get; set; } = true;
        public bool FocusTrack { get; set; }
        public double FocusMarginLeft { get; set; }
        public double FocusMarginTop { get; set; }
        string IVSViewPort.AccessibleName { get { return AccessibleName; } set { AccessibleName = value; } }
        string IVSViewPort.AccessibleDescription { get { return AccessibleDescription; } set { AccessibleDescription = value; } }
        string IVSViewPort.AccessibleValue { get { return accessibleValue; } set { accessibleValue = value; } }
        object IVSViewPort.AccessibleRole { get { return accessibleRole; } set { accessibleRole = value; } }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            if (MouseScroll) { base.OnMouseWheel(e); RaiseScroll(); }
        }

        public void About()
        {
            MessageBox.Show(this, "Scrolling viewport (stand-in)", "About VSViewPort");
        }

        void IVSViewPort.Refresh() { Refresh(); }

        /// <summary>Sets the virtual area; an omitted size is taken from the controls placed on the viewport.</summary>
        public void SetVirtualExtent([Optional] object VirtualWidth, [Optional] object VirtualHeight)
        {
            Point offset = AutoScrollPosition;
            int right = Controls.Cast<Control>().Select(c => c.Right - offset.X).DefaultIfEmpty(0).Max();
            int bottom = Controls.Cast<Control>().Select(c => c.Bottom - offset.Y).DefaultIfEmpty(0).Max();
            double w = VirtualWidth == null || VirtualWidth is Missing ? right : Convert.ToDouble(VirtualWidth);
            double h = VirtualHeight == null || VirtualHeight is Missing ? bottom : Convert.ToDouble(VirtualHeight);
            Extent(w, h, this.VirtualLeft, this.VirtualTop);
        }
    }
}
