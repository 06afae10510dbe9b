// Stand-in for ArcGIS ESRI.ArcGIS.Controls: the event arguments of the map and toolbar controls, and the
// designer's saved state of a control (OcxState).
using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace ESRI.ArcGIS.Controls
{
    public class IMapControlEvents2_OnMapReplacedEvent
    {
        public object newMap;
        public IMapControlEvents2_OnMapReplacedEvent(object newMap) { this.newMap = newMap; }
    }

    public delegate void IMapControlEvents2_Ax_OnMapReplacedEventHandler(object sender, IMapControlEvents2_OnMapReplacedEvent e);

    public class IToolbarControlEvents_OnMouseDownEvent
    {
        public int button, shift, x, y;
        public IToolbarControlEvents_OnMouseDownEvent(int button, int shift, int x, int y)
        {
            this.button = button; this.shift = shift; this.x = x; this.y = y;
        }
    }

    public delegate void IToolbarControlEvents_Ax_OnMouseDownEventHandler(object sender, IToolbarControlEvents_OnMouseDownEvent e);

    /// <summary>A control's saved state, here readable text of "key=value" pairs separated by ';'
    /// (Buddy=the map control's name; Item=a toolbar command's name, once per item), which a form's
    /// resources hold as a string.</summary>
    [TypeConverter(typeof(ControlStateConverter))]
    public class ControlState : AxHost.State
    {
        public ControlState(string text) : base(new MemoryStream(), 1, false, null) { Text = text ?? ""; }

        internal string Text { get; }

        internal string[] Values(string key)
        {
            return Text.Split(';').Select(p => p.Split(new[] { '=' }, 2)).Where(p => p.Length == 2 && p[0].Trim() == key)
                       .Select(p => p[1].Trim()).ToArray();
        }

        internal static string[] Values(AxHost.State state, string key)
        {
            var text = state as ControlState;
            return text == null ? new string[0] : text.Values(key);
        }
    }

    public class ControlStateConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            return value is string ? new ControlState((string)value) : base.ConvertFrom(context, culture, value);
        }
    }
}
