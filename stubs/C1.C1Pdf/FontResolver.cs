// Part of the stand-in for ComponentOne's C1.C1Pdf: PDFsharp's font resolver over the fonts Debian
// installs (fonts-dejavu-core). Serif families map to DejaVu Serif, fixed-pitch ones to DejaVu Sans
// Mono, every other family to DejaVu Sans, each with its bold and italic faces.
using System;
using System.Collections.Generic;
using System.IO;
using PdfSharp.Fonts;

namespace C1.C1Pdf
{
    internal sealed class DebianFontResolver : IFontResolver
    {
        private static readonly string[] Dirs = { "/usr/share/fonts/truetype/dejavu", "/usr/share/fonts/dejavu", "/usr/share/fonts/TTF" };
        private static readonly string[] SerifHints = { "serif", "times", "roman", "antiqua", "georgia", "cambria", "garamond", "book", "palatino", "century", "copperplate" };
        private static readonly string[] MonoHints = { "mono", "courier", "consolas", "console", "fixed", "technical" };
        private readonly Dictionary<string, byte[]> _cache = new Dictionary<string, byte[]>();

        private static readonly object Gate = new object();
        private static bool _installed;

        internal static void Install()
        {
            lock (Gate)
            {
                if (_installed) return;
                if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new DebianFontResolver();
                _installed = true;
            }
        }

        public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
        {
            string f = (familyName ?? "").ToLowerInvariant();
            string face;
            if (Array.Exists(MonoHints, h => f.Contains(h))) face = "DejaVuSansMono";
            else if (f.Contains("sans") || f.Contains("sans serif")) face = "DejaVuSans";
            else if (Array.Exists(SerifHints, h => f.Contains(h))) face = "DejaVuSerif";
            else face = "DejaVuSans";
            // Narrow families (Calibri, Segoe UI, Tahoma, Arial Narrow) take the condensed face when installed.
            if (face == "DejaVuSans" && (f.Contains("calibri") || f.Contains("segoe") || f.Contains("tahoma") || f.Contains("narrow")) && Find("DejaVuSansCondensed") != null)
                face = "DejaVuSansCondensed";
            string style = isBold && isItalic ? (face == "DejaVuSerif" ? "-BoldItalic" : "-BoldOblique")
                : isBold ? "-Bold"
                : isItalic ? (face == "DejaVuSerif" ? "-Italic" : "-Oblique") : "";
            if (Find(face + style) != null) return new FontResolverInfo(face + style);
            // Without the styled face (fonts-dejavu-extra), PDFsharp simulates it from the plain one.
            return new FontResolverInfo(face, isBold, isItalic);
        }

        private static string Find(string faceName)
        {
            foreach (string dir in Dirs)
            {
                string path = Path.Combine(dir, faceName + ".ttf");
                if (File.Exists(path)) return path;
            }
            return null;
        }

        public byte[] GetFont(string faceName)
        {
            lock (_cache)
            {
                if (_cache.TryGetValue(faceName, out byte[] data)) return data;
                string path = Find(faceName);
                if (path != null) data = File.ReadAllBytes(path);
                if (data == null && faceName != "DejaVuSans") data = GetFont("DejaVuSans");
                if (data == null) throw new FileNotFoundException("No font file for " + faceName + " (install fonts-dejavu-core)");
                _cache[faceName] = data;
                return data;
            }
        }
    }
}
