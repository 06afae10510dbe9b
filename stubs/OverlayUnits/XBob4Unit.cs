// Stand-in for the XBob4 overlay unit (9600 8N1, XON/XOFF), which takes ANSI terminal sequences.
// ESC "[1}" is answered with its version line ("XBOB4 v4.1 ..."), ESC "[6n" with the cursor report
// ESC "[rr;ccR", ESC "[100|" with the counter in tenths and CR LF. ESC "[101;n|" presets the counter
// in tenths (ESC "[101;<n|" a negative one), ESC "[r;cH" places the cursor (kept inside the 15 rows
// by 33 columns), ESC "[2J" clears, ESC "[..m" sets the colours; other printable bytes are text.
using System;
using System.Globalization;
using System.Text;

namespace OverlayUnits
{
    public class XBob4Unit : OverlayUnit
    {
        public const int Rows = 15, Columns = 33;
        const char ESC = '\x1b';
        readonly StringBuilder pending = new StringBuilder();
        int row, column;

        public string Version { get; set; } = "XBOB4 v4.1 ";

        public XBob4Unit(string port) : base(port) { }
        public XBob4Unit(SerialLine line) : base(line) { }

        protected override void Receive(byte[] data)
        {
            lock (pending)
            {
                pending.Append(SerialLine.Ansi.GetString(data));
                var s = pending.ToString();
                int i = 0;
                while (i < s.Length)
                {
                    if (s[i] != ESC)
                    {
                        int end = s.IndexOf(ESC, i);
                        if (end < 0) end = s.Length;
                        var text = new StringBuilder();
                        foreach (var c in s.Substring(i, end - i)) if (c >= ' ') text.Append(c);
                        if (text.Length > 0) { PutText(row, column, text.ToString()); column += text.Length; }
                        i = end;
                        continue;
                    }
                    if (i + 1 >= s.Length) break;
                    if (s[i + 1] != '[') { i++; continue; }
                    int j = i + 2;
                    while (j < s.Length && (char.IsDigit(s[j]) || s[j] == ';' || s[j] == '<' || s[j] == '-')) j++;
                    if (j >= s.Length) break;                    // the sequence is not complete yet
                    Sequence(s.Substring(i + 2, j - i - 2), s[j]);
                    i = j + 1;
                }
                pending.Remove(0, i);
            }
        }

        void Sequence(string args, char final)
        {
            var p = args.Split(';');
            switch (final)
            {
                case '}': if (args == "1") Send(Version + "OK\r\n"); break;
                case 'n': if (args == "6") Send(ESC + "[" + row.ToString("00") + ";" + column.ToString("00") + "R"); break;
                case 'H':
                    row = Math.Min(Rows, Number(p[0]));
                    column = p.Length > 1 ? Math.Min(Columns, Number(p[1])) : 0;
                    break;
                case 'J': if (args == "2") ClearScreen(); break;
                case '|':
                    if (p[0] == "100") Send(((long)Math.Round(Counter * 10)).ToString(CultureInfo.InvariantCulture) + "\r\n");
                    else if (p[0] == "101" && p.Length > 1)
                        Counter = (p[1].StartsWith("<") ? -Math.Abs(Number(p[1].Substring(1))) : Number(p[1])) / 10.0;
                    break;
            }
        }

        static int Number(string s) => int.TryParse(s, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out var n) ? n : 0;
    }
}
