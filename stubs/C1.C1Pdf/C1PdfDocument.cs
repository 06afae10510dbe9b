// Stand-in for ComponentOne's C1.C1Pdf.C1PdfDocument: the members the NASSCO utility (017), Prisma
// (026) and the LorriLia report library (027) call, drawing with System.Drawing's types in points on
// Letter pages and handing the work on to PDFsharp 6.2.4, so the saved files are real PDFs.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using PdfSharp.Drawing;
using PdfSharp.Pdf;

namespace C1.C1Pdf
{
    /// <summary>
    /// Draws onto a PDFsharp document of Letter pages measured in points. The constructor adds the
    /// first page, and NewPage appends a page and makes it current. Each page gets its own
    /// XGraphics on first drawing, kept until Save or Dispose closes them all. Text is measured on
    /// a separate measuring context and split at line breaks, then by words, and by characters for
    /// a word wider than the line. System.Drawing fonts, pens, brushes and images are turned into
    /// their PDFsharp equivalents, with colours made opaque.
    /// </summary>
    public enum FontTypeEnum { Standard = 0, TrueType = 1, Embedded = 2 }

    public enum ImageQualityEnum { Low = 0, Medium = 1, Default = 2, High = 3 }

    public enum ImageSizeModeEnum { Clip = 0, Stretch = 1, Scale = 2 }

    /// <summary>The pages of a document.</summary>
    public class PdfPageCollection
    {
        private readonly PdfDocument _doc;
        internal PdfPageCollection(PdfDocument doc) { _doc = doc; }
        public int Count => _doc.PageCount;
    }

    public class C1PdfDocument : IDisposable
    {
        private const double PageWidth = 612, PageHeight = 792; // Letter, in points

        private PdfDocument _doc;
        private readonly Dictionary<int, XGraphics> _graphics = new Dictionary<int, XGraphics>();
        private int _current;
        private XGraphics _measure;

        public C1PdfDocument()
        {
            // Unless another PDFsharp font resolver was set first, every font lookup goes through
            // the DejaVu resolver. Text is then set in DejaVu faces whatever family is named,
            // where C1PdfDocument uses the named fonts, so widths and line breaks differ from it.
            DebianFontResolver.Install();
            _doc = new PdfDocument();
            AddPage();
        }

        /// <summary>
        /// These two are stored but never read by any drawing or saving code here, whereas
        /// C1PdfDocument uses them for font embedding and image quality.
        /// </summary>
        public FontTypeEnum FontType { get; set; } = FontTypeEnum.TrueType;
        public ImageQualityEnum ImageQuality { get; set; } = ImageQualityEnum.Default;

        /// <summary>The page area in points.</summary>
        public RectangleF PageRectangle => new RectangleF(0, 0, (float)PageWidth, (float)PageHeight);

        /// <summary>
        /// Unlike C1PdfDocument's page list, this collection offers only the page count and gives
        /// no access to the pages themselves.
        /// </summary>
        public PdfPageCollection Pages => new PdfPageCollection(_doc);

        /// <summary>The index of the page that drawing goes to.</summary>
        public int CurrentPage
        {
            get { return _current; }
            set
            {
                if (value < 0 || value >= _doc.PageCount) throw new ArgumentOutOfRangeException(nameof(value));
                _current = value;
            }
        }

        /// <summary>Adds a page at the end and makes it current.</summary>
        public void NewPage()
        {
            AddPage();
        }

        private void AddPage()
        {
            PdfPage p = _doc.AddPage();
            p.Width = XUnit.FromPoint(PageWidth);
            p.Height = XUnit.FromPoint(PageHeight);
            _current = _doc.PageCount - 1;
        }

        private XGraphics G
        {
            get
            {
                if (!_graphics.TryGetValue(_current, out XGraphics g))
                {
                    g = XGraphics.FromPdfPage(_doc.Pages[_current], XGraphicsPdfPageOptions.Append);
                    _graphics[_current] = g;
                }
                return g;
            }
        }

        private XGraphics Measurer => _measure ?? (_measure = XGraphics.CreateMeasureContext(new XSize(PageWidth, PageHeight), XGraphicsUnit.Point, XPageDirection.Downwards));

        // ---- conversions ----

        private static XFont ToXFont(Font font)
        {
            if (font == null) font = SystemFonts.DefaultFont;
            var style = XFontStyleEx.Regular;
            if (font.Bold) style |= XFontStyleEx.Bold;
            if (font.Italic) style |= XFontStyleEx.Italic;
            if (font.Underline) style |= XFontStyleEx.Underline;
            if (font.Strikeout) style |= XFontStyleEx.Strikeout;
            double size = font.SizeInPoints;
            if (font.Unit == GraphicsUnit.Pixel) size = font.Size * 72.0 / 96.0;
            return new XFont(font.FontFamily.Name, size > 0 ? size : 10, style);
        }

        // The PDF document draws colours opaque: callers hand in colours whose alpha is 0
        // (Color.Empty, FromArgb(0, r, g, b)) and expect them to print.
        private static XColor ToXColor(Color c) => XColor.FromArgb(255, c.R, c.G, c.B);

        private static XBrush ToXBrush(Brush brush)
        {
            if (brush is SolidBrush sb) return new XSolidBrush(ToXColor(sb.Color));
            if (brush is LinearGradientBrush lg && lg.LinearColors.Length > 0) return new XSolidBrush(ToXColor(lg.LinearColors[0]));
            if (brush is HatchBrush hb) return new XSolidBrush(ToXColor(hb.ForegroundColor));
            return XBrushes.Black;
        }

        private static XPen ToXPen(Pen pen)
        {
            if (pen == null) return XPens.Black;
            var xp = new XPen(pen.Brush is SolidBrush sb ? ToXColor(sb.Color) : ToXColor(pen.Color), pen.Width);
            switch (pen.DashStyle)
            {
                case DashStyle.Dash: xp.DashStyle = XDashStyle.Dash; break;
                case DashStyle.Dot: xp.DashStyle = XDashStyle.Dot; break;
                case DashStyle.DashDot: xp.DashStyle = XDashStyle.DashDot; break;
                case DashStyle.DashDotDot: xp.DashStyle = XDashStyle.DashDotDot; break;
            }
            return xp;
        }

        private static XRect ToXRect(RectangleF r) => new XRect(r.X, r.Y, r.Width, r.Height);

        private static XPoint[] ToXPoints(PointF[] pts)
        {
            var res = new XPoint[pts.Length];
            for (int i = 0; i < pts.Length; i++) res[i] = new XPoint(pts[i].X, pts[i].Y);
            return res;
        }

        // ---- text ----

        /// <summary>Breaks text into lines no wider than width (no limit when width &lt;= 0).</summary>
        private List<string> WrapLines(string text, XFont font, double width)
        {
            var lines = new List<string>();
            foreach (string para in (text ?? "").Replace("\r\n", "\n").Replace('\r', '\n').Split('\n'))
            {
                if (width <= 0 || Measurer.MeasureString(para, font).Width <= width)
                {
                    lines.Add(para);
                    continue;
                }
                string line = "";
                foreach (Match m in Regex.Matches(para, @"\S+\s*"))
                {
                    string word = m.Value;
                    string candidate = line + word;
                    if (line.Length > 0 && Measurer.MeasureString(candidate.TrimEnd(), font).Width > width)
                    {
                        lines.Add(line.TrimEnd());
                        line = "";
                        candidate = word;
                    }
                    // A single word wider than the line is broken by characters.
                    while (Measurer.MeasureString(candidate.TrimEnd(), font).Width > width && candidate.TrimEnd().Length > 1)
                    {
                        int n = candidate.Length - 1;
                        while (n > 1 && Measurer.MeasureString(candidate.Substring(0, n), font).Width > width) n--;
                        lines.Add(candidate.Substring(0, n));
                        candidate = candidate.Substring(n);
                    }
                    line = candidate;
                }
                lines.Add(line.TrimEnd());
            }
            return lines;
        }

        private static double LineHeight(XFont font) => font.GetHeight();

        public SizeF MeasureString(string text, Font font) => MeasureString(text, font, -1f, null);

        public SizeF MeasureString(string text, Font font, float width) => MeasureString(text, font, width, null);

        /// <summary>The size the text takes when wrapped to width (-1: unwrapped).</summary>
        public SizeF MeasureString(string text, Font font, float width, StringFormat sf)
        {
            XFont xf = ToXFont(font);
            bool wrap = width > 0 && (sf == null || (sf.FormatFlags & StringFormatFlags.NoWrap) == 0);
            List<string> lines = WrapLines(text, xf, wrap ? width : -1);
            double w = 0;
            foreach (string l in lines) w = Math.Max(w, Measurer.MeasureString(l, xf).Width);
            if (wrap) w = Math.Min(w, width);
            return new SizeF((float)Math.Ceiling(w), (float)(lines.Count * LineHeight(xf)));
        }

        /// <summary>Draws text with its top-left corner at the point.</summary>
        public void DrawString(string text, Font font, Brush brush, PointF point)
        {
            XFont xf = ToXFont(font);
            XBrush xb = ToXBrush(brush);
            double y = point.Y;
            foreach (string line in WrapLines(text, xf, -1))
            {
                G.DrawString(line, xf, xb, new XPoint(point.X, y), XStringFormats.TopLeft);
                y += LineHeight(xf);
            }
        }

        public int DrawString(string text, Font font, Brush brush, RectangleF rc) => DrawString(text, font, brush, rc, null);

        /// <summary>
        /// Draws text wrapped inside the rectangle, aligned by the format; lines that start below the
        /// rectangle are left out. Returns the index of the first character not drawn.
        /// </summary>
        public int DrawString(string text, Font font, Brush brush, RectangleF rc, StringFormat sf)
        {
            text = text ?? "";
            XFont xf = ToXFont(font);
            XBrush xb = ToXBrush(brush);
            bool wrap = sf == null || (sf.FormatFlags & StringFormatFlags.NoWrap) == 0;
            List<string> lines = WrapLines(text, xf, wrap ? rc.Width : -1);
            double lh = LineHeight(xf);
            int fit = lines.Count;
            if (rc.Height > 0) fit = Math.Max(1, Math.Min(lines.Count, (int)Math.Floor((rc.Height + 0.01) / lh)));
            double total = fit * lh;
            double y = rc.Y;
            StringAlignment va = sf?.LineAlignment ?? StringAlignment.Near;
            if (va == StringAlignment.Center) y = rc.Y + (rc.Height - total) / 2;
            else if (va == StringAlignment.Far) y = rc.Bottom - total;
            StringAlignment ha = sf?.Alignment ?? StringAlignment.Near;
            int pos = 0;
            for (int i = 0; i < fit; i++)
            {
                string line = lines[i];
                double w = Measurer.MeasureString(line, xf).Width;
                double x = rc.X;
                if (ha == StringAlignment.Center) x = rc.X + (rc.Width - w) / 2;
                else if (ha == StringAlignment.Far) x = rc.Right - w;
                G.DrawString(line, xf, xb, new XPoint(x, y), XStringFormats.TopLeft);
                y += lh;
                int at = line.Length > 0 ? text.IndexOf(line, pos, StringComparison.Ordinal) : -1;
                if (at >= 0) pos = at + line.Length;
            }
            return fit == lines.Count ? text.Length : pos;
        }

        /// <summary>Draws RTF text (its plain text) inside the rectangle; plain text is drawn as is.</summary>
        public void DrawStringRtf(string text, Font font, Brush brush, RectangleF rc)
        {
            // Unlike C1PdfDocument, which renders the RTF formatting, this draws only the
            // extracted text, in the one font and brush given. A null font becomes Arial 10 and a
            // null brush becomes black.
            DrawString(RtfToText(text), font ?? new Font("Arial", 10f), brush ?? Brushes.Black, rc, null);
        }

        private static string RtfToText(string rtf)
        {
            if (rtf == null || !rtf.TrimStart().StartsWith(@"{\rtf")) return rtf ?? "";
            var sb = new StringBuilder();
            int depth = 0, skipDepth = -1;
            for (int i = 0; i < rtf.Length; i++)
            {
                char c = rtf[i];
                if (c == '{') { depth++; continue; }
                if (c == '}') { if (depth == skipDepth) skipDepth = -1; depth--; continue; }
                if (c == '\\')
                {
                    var m = Regex.Match(rtf.Substring(i), @"^\\([a-z]+)(-?\d+)? ?|^\\'([0-9a-f]{2})|^\\(.)", RegexOptions.IgnoreCase);
                    if (m.Groups[1].Success)
                    {
                        string word = m.Groups[1].Value;
                        if (word == "par" || word == "line") { if (skipDepth < 0) sb.Append('\n'); }
                        else if (word == "tab") { if (skipDepth < 0) sb.Append('\t'); }
                        else if ((word == "fonttbl" || word == "colortbl" || word == "stylesheet" || word == "info" || word == "pict") && skipDepth < 0) skipDepth = depth;
                    }
                    else if (m.Groups[3].Success) { if (skipDepth < 0) sb.Append((char)Convert.ToInt32(m.Groups[3].Value, 16)); }
                    else if (m.Groups[4].Success)
                    {
                        if (m.Groups[4].Value == "*" && skipDepth < 0) skipDepth = depth;
                        else if (skipDepth < 0 && "\\{}".Contains(m.Groups[4].Value)) sb.Append(m.Groups[4].Value);
                    }
                    i += m.Length - 1;
                    continue;
                }
                if (c == '\r' || c == '\n') continue;
                if (skipDepth < 0) sb.Append(c);
            }
            return sb.ToString().Trim();
        }

        // ---- shapes ----

        public void DrawLine(Pen pen, PointF p1, PointF p2) => G.DrawLine(ToXPen(pen), p1.X, p1.Y, p2.X, p2.Y);

        public void DrawLine(Pen pen, float x1, float y1, float x2, float y2) => G.DrawLine(ToXPen(pen), x1, y1, x2, y2);

        public void DrawLines(Pen pen, PointF[] points) => G.DrawLines(ToXPen(pen), ToXPoints(points));

        public void DrawRectangle(Pen pen, RectangleF rc) => G.DrawRectangle(ToXPen(pen), ToXRect(rc));

        /// <summary>A rectangle with rounded corners of the given size.</summary>
        public void DrawRectangle(Pen pen, RectangleF rc, SizeF corner)
        {
            if (corner.Width <= 0 || corner.Height <= 0) G.DrawRectangle(ToXPen(pen), ToXRect(rc));
            else G.DrawRoundedRectangle(ToXPen(pen), ToXRect(rc), new XSize(corner.Width * 2, corner.Height * 2));
        }

        public void FillRectangle(Brush brush, RectangleF rc) => G.DrawRectangle(ToXBrush(brush), ToXRect(rc));

        public void DrawEllipse(Pen pen, RectangleF rc) => G.DrawEllipse(ToXPen(pen), ToXRect(rc));

        public void FillEllipse(Brush brush, RectangleF rc) => G.DrawEllipse(ToXBrush(brush), ToXRect(rc));

        public void DrawArc(Pen pen, RectangleF rc, float startAngle, float sweepAngle)
        {
            if (Math.Abs(sweepAngle) >= 360) G.DrawEllipse(ToXPen(pen), ToXRect(rc));
            else G.DrawArc(ToXPen(pen), ToXRect(rc), startAngle, sweepAngle);
        }

        /// <summary>Fills the pie slice of the arc (a whole ellipse for a 360° sweep).</summary>
        public void FillArc(Brush brush, RectangleF rc, float startAngle, float sweepAngle)
        {
            if (Math.Abs(sweepAngle) >= 360) G.DrawEllipse(ToXBrush(brush), ToXRect(rc));
            else G.DrawPie(ToXBrush(brush), ToXRect(rc), startAngle, sweepAngle);
        }

        public void DrawPolygon(Pen pen, PointF[] points) => G.DrawPolygon(ToXPen(pen), ToXPoints(points));

        public void FillPolygon(Brush brush, PointF[] points, FillMode fillMode) =>
            G.DrawPolygon(ToXBrush(brush), ToXPoints(points), fillMode == FillMode.Winding ? XFillMode.Winding : XFillMode.Alternate);

        public void FillPolygon(Brush brush, PointF[] points) => FillPolygon(brush, points, FillMode.Alternate);

        // ---- images ----

        public void DrawImage(Image img, RectangleF rc) => DrawImage(img, rc, ContentAlignment.MiddleCenter, ImageSizeModeEnum.Stretch);

        /// <summary>Draws the image in the rectangle: stretched, scaled to fit (keeping its shape) or at its own size.</summary>
        public void DrawImage(Image img, RectangleF rc, ContentAlignment align, ImageSizeModeEnum mode)
        {
            if (img == null) return;
            var ms = new MemoryStream();
            img.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
            ms.Position = 0;
            XImage xi = XImage.FromStream(ms);
            double w = rc.Width, h = rc.Height;
            if (mode == ImageSizeModeEnum.Scale)
            {
                double s = Math.Min(rc.Width / img.Width, rc.Height / img.Height);
                w = img.Width * s; h = img.Height * s;
            }
            else if (mode == ImageSizeModeEnum.Clip)
            {
                w = img.Width * 72.0 / (img.HorizontalResolution > 0 ? img.HorizontalResolution : 96);
                h = img.Height * 72.0 / (img.VerticalResolution > 0 ? img.VerticalResolution : 96);
            }
            double x = rc.X, y = rc.Y;
            string a = align.ToString();
            if (a.EndsWith("Center")) x = rc.X + (rc.Width - w) / 2;
            else if (a.EndsWith("Right")) x = rc.Right - w;
            if (a.StartsWith("Middle")) y = rc.Y + (rc.Height - h) / 2;
            else if (a.StartsWith("Bottom")) y = rc.Bottom - h;
            if (mode == ImageSizeModeEnum.Clip)
            {
                G.Save();
                G.IntersectClip(ToXRect(rc));
                G.DrawImage(xi, x, y, w, h);
                G.Restore();
            }
            else G.DrawImage(xi, x, y, w, h);
        }

        // ---- output ----

        private void CloseGraphics()
        {
            foreach (XGraphics g in _graphics.Values) g.Dispose();
            _graphics.Clear();
        }

        /// <summary>Writes the document to a file.</summary>
        public void Save(string fileName)
        {
            CloseGraphics();
            _doc.Save(fileName);
        }

        public void Save(Stream stream)
        {
            CloseGraphics();
            _doc.Save(stream, false);
        }

        public void Dispose()
        {
            CloseGraphics();
            _measure?.Dispose();
            _measure = null;
            _doc?.Dispose();
            _doc = null;
        }
    }
}
