// Stand-in for the ArcGIS Engine toolbar control (ESRI.ArcGIS.Controls.AxToolbarControl): a row of
// command buttons working on a buddy map control; buddy and items come from the saved state.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.SystemUI;

namespace ESRI.ArcGIS.Controls
{
    /// <summary>
    /// The stub holds its items only as read from the saved state in EndInit; the ArcGIS toolbar
    /// control also adds items at run time through AddItem.
    /// </summary>
    [Guid("8e4c2a6f-3d1b-4f7e-a9c5-2b0d6e8f1a93")]
    public interface IToolbarItem
    {
        ICommand Command { get; }
    }

    [Guid("1f9d3b7e-5a2c-4e8f-b6d0-9c4a2e7f3b15")]
    public interface ICommandPool
    {
        int Count { get; }
        [IndexerName("Command")] ICommand this[int index] { get; }
    }

    internal sealed class ToolbarItem : IToolbarItem
    {
        internal ToolbarItem(ICommand command) { Command = command; }
        public ICommand Command { get; }
    }

    internal sealed class CommandPool : ICommandPool
    {
        private readonly List<ICommand> commands;
        internal CommandPool(List<ICommand> commands) { this.commands = commands; }
        public int Count { get { return commands.Count; } }
        public ICommand this[int index] { get { return commands[index]; } }
    }

    public class AxToolbarControl : Control, ISupportInitialize
    {
        private const int Pad = 6;
        private readonly List<ICommand> items = new List<ICommand>();
        private AxMapControl buddy;

        public AxToolbarControl()
        {
            DoubleBuffered = true;
            MouseDown += ButtonDown;
        }

        /// <summary>Raised for every mouse button pressed on the toolbar, before a left click runs the item.</summary>
        public new event IToolbarControlEvents_Ax_OnMouseDownEventHandler OnMouseDown;

        public AxHost.State OcxState { get; set; }
        public int Count { get { return items.Count; } }
        public ICommandPool CommandPool { get { return new CommandPool(items); } }
        public IToolbarItem GetItem(int index) { return new ToolbarItem(items[index]); }

        public void BeginInit() { }

        /// <summary>Creates the items of the saved state and finds the buddy map control on the form.</summary>
        public void EndInit()
        {
            items.Clear();
            items.AddRange(ControlState.Values(OcxState, "Item").Select(MapCommand.Create).Where(c => c != null));
            buddy = FindBuddy(this, OcxState);
            foreach (ICommand command in items) command.OnCreate(buddy);
            Invalidate();
        }

        internal static AxMapControl FindBuddy(Control control, AxHost.State state)
        {
            string name = ControlState.Values(state, "Buddy").FirstOrDefault();
            Control top = control;
            while (top.Parent != null) top = top.Parent;
            return name == null ? null : top.Controls.Find(name, true).OfType<AxMapControl>().FirstOrDefault();
        }

        /// <summary>The index of the item at a point of the toolbar; -1 where there is none.</summary>
        public int HitTest(int x, int y)
        {
            var bounds = Bounds();
            for (int i = 0; i < bounds.Count; i++)
                if (bounds[i].Contains(x, y)) return i;
            return -1;
        }

        private List<Rectangle> Bounds()
        {
            var bounds = new List<Rectangle>();
            int left = 2;
            foreach (ICommand command in items)
            {
                int width = TextRenderer.MeasureText(command.Caption, Font).Width + 2 * Pad;
                bounds.Add(new Rectangle(left, 2, width, Height - 4));
                left += width + 2;
            }
            return bounds;
        }

        private void ButtonDown(object sender, MouseEventArgs e)
        {
            var handler = OnMouseDown;
            if (handler != null) handler(this, new IToolbarControlEvents_OnMouseDownEvent(AxMapControl.Button(e.Button), AxMapControl.Shift(), e.X, e.Y));
            int index = HitTest(e.X, e.Y);
            if (e.Button == MouseButtons.Left && index >= 0)
            {
                items[index].OnClick();
                Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var bounds = Bounds();
            for (int i = 0; i < bounds.Count; i++)
            {
                bool current = buddy != null && ReferenceEquals(buddy.CurrentTool, items[i]);
                ControlPaint.DrawBorder3D(e.Graphics, bounds[i], current ? Border3DStyle.Sunken : Border3DStyle.Raised);
                TextRenderer.DrawText(e.Graphics, items[i].Caption, Font, bounds[i], ForeColor);
            }
        }
    }
}
