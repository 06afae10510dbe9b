// Stands in for the OLE font object (OleCreateFontIndirect, stdole.StdFont) that ActiveX controls
// and their hosts exchange: wraps a System.Drawing.Font.
using System;
using System.Drawing;

namespace AxHosting
{
    /// <summary>
    /// Each setter builds a new Font and raises FontChanged with the property's name, except
    /// Charset, which raises nothing. Weight reads only 400 or 700, and a set keeps only whether it
    /// is at least 600, whereas StdFont stores the given weight.
    /// </summary>
    public class OleFont : stdole.StdFont
    {
        private Font font;

        public OleFont(Font font) { this.font = font; }

        public event stdole.FontEvents_FontChangedEventHandler FontChanged;

        public Font Font { get { return font; } }

        public static object FromFont(Font font) { return font == null ? null : new OleFont(font); }

        public static Font ToFont(object oleFont)
        {
            if (oleFont == null) return null;
            OleFont own = oleFont as OleFont;
            if (own != null) return own.font;
            stdole.Font f = (stdole.Font)oleFont;
            FontStyle style = (f.Bold ? FontStyle.Bold : 0) | (f.Italic ? FontStyle.Italic : 0) | (f.Underline ? FontStyle.Underline : 0) | (f.Strikethrough ? FontStyle.Strikeout : 0);
            return new Font(f.Name, (float)f.Size, style);
        }

        private void Change(string property, string name, float size, FontStyle style)
        {
            font = new Font(name, size, style);
            if (FontChanged != null) FontChanged(property);
        }

        private void Style(string property, FontStyle flag, bool on)
        {
            Change(property, font.Name, font.SizeInPoints, on ? font.Style | flag : font.Style & ~flag);
        }

        public string Name { get { return font.Name; } set { Change("Name", value, font.SizeInPoints, font.Style); } }
        public decimal Size { get { return (decimal)font.SizeInPoints; } set { Change("Size", font.Name, (float)value, font.Style); } }
        public bool Bold { get { return font.Bold; } set { Style("Bold", FontStyle.Bold, value); } }
        public bool Italic { get { return font.Italic; } set { Style("Italic", FontStyle.Italic, value); } }
        public bool Underline { get { return font.Underline; } set { Style("Underline", FontStyle.Underline, value); } }
        public bool Strikethrough { get { return font.Strikeout; } set { Style("Strikethrough", FontStyle.Strikeout, value); } }
        public short Weight { get { return (short)(font.Bold ? 700 : 400); } set { Style("Weight", FontStyle.Bold, value >= 600); } }
        public short Charset { get { return font.GdiCharSet; } set { font = new Font(font.Name, font.SizeInPoints, font.Style, GraphicsUnit.Point, (byte)value); } }
    }
}
