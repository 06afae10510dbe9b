// Stand-in for the command set shared by the Pii, ActivePOD and PassivePOD overlay units: "{" and
// "}" commands in code page 1252 text. "{S" asks for the version, "{M" the number of fonts and
// graphics, "{J"/"{K" which are fonts and graphics, "{N" the current font, "{R"/"{T" its columns
// and rows (digits reversed), "{Fnnn" selects a font, "{P±nnnnn" presets the counter in tenths,
// "{Q" asks for the counter, "{Ccrr" places text, "{AE" clears the screen; a lower-case command
// ("{zm}", "{pz}") runs to its "}".
using System;
using System.Text;

namespace OverlayUnits
{
    public abstract class GobUnit : OverlayUnit
    {
        // Three fonts and one graphic: columns and rows of each.
        static readonly int[] FontColumns = { 40, 28, 20, 40 }, FontRows = { 16, 12, 8, 16 };
        readonly StringBuilder pending = new StringBuilder();
        int textRow, textColumn;
        bool placing;

        public int ActiveFont { get; private set; }
        /// <summary>The version reply to "{S".</summary>
        public abstract string Version { get; }

        protected GobUnit(string port) : base(port) { }
        protected GobUnit(SerialLine line) : base(line) { }

        protected override void Receive(byte[] data)
        {
            lock (pending)
            {
                pending.Append(SerialLine.Ansi.GetString(data));
                var s = pending.ToString();
                int used = Parse(s);
                pending.Remove(0, used);
            }
        }

        /// <summary>Handles the commands in s; returns how many characters were used (an unfinished command waits).</summary>
        int Parse(string s)
        {
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                if (c != '{' && c != '}')
                {
                    int end = s.IndexOfAny(new[] { '{', '}' }, i);
                    if (end < 0) end = s.Length;
                    if (placing) { PutText(textRow, textColumn, s.Substring(i, end - i)); textColumn += end - i; }
                    i = end;
                    continue;
                }
                bool wasPlacing = placing;
                placing = false;
                if (i + 1 >= s.Length) { placing = wasPlacing; return i; }
                string rest = s.Substring(i);
                if (c == '}')
                {
                    if (rest.StartsWith("}5}")) { StopReporting(); i += 3; continue; }
                    int close = s.IndexOf('}', i + 1);
                    if (close < 0) { placing = wasPlacing; return i; }
                    Setting(s.Substring(i + 1, close - i - 1));
                    i = close + 1;
                    continue;
                }
                char k = s[i + 1];
                switch (k)
                {
                    case 'S': StopReporting(); Send(Version); i += 2; break;   // a new session: reports wait for its "{Q"
                    case 'M': Send(FontColumns.Length.ToString("000")); i += 2; break;
                    case 'J': Send("0;1;2"); i += 2; break;
                    case 'K': Send("3;"); i += 2; break;
                    case 'N': Send(ActiveFont.ToString("000")); i += 2; break;
                    case 'R': Send(Reversed(FontColumns[ActiveFont])); i += 2; break;
                    case 'T': Send(Reversed(FontRows[ActiveFont])); i += 2; break;
                    case 'Q': Query(); i += 2; break;
                    case 'F':
                    {
                        int j = i + 2;
                        while (j < s.Length && j < i + 5 && char.IsDigit(s[j])) j++;
                        if (j == s.Length && j < i + 5) { placing = wasPlacing; return i; }
                        if (j > i + 2) ActiveFont = Math.Min(int.Parse(s.Substring(i + 2, j - i - 2)), FontColumns.Length - 1);
                        i = j;
                        break;
                    }
                    case 'P':
                        if (rest.Length < 7) { placing = wasPlacing; return i; }
                        int len = rest[2] == '+' || rest[2] == '-' ? 8 : 7;
                        if (rest.Length < len) { placing = wasPlacing; return i; }
                        Counter = int.Parse(rest.Substring(2, len - 2).TrimStart('+')) / 10.0;
                        i += len;
                        break;
                    case 'C':
                        if (rest.Length < 6) { placing = wasPlacing; return i; }
                        textColumn = int.Parse(rest.Substring(2, 2));
                        textRow = int.Parse(rest.Substring(4, 2));
                        placing = true;
                        i += 6;
                        break;
                    case 'A':
                        ClearScreen();
                        i += rest.Length > 2 && rest[2] == 'E' ? 3 : 2;
                        break;
                    case 'V': case 'O':   // colours of the text that follows
                        placing = wasPlacing;
                        if (rest.Length < 3) { placing = wasPlacing; return i; }
                        i += 3;
                        break;
                    case 'E': case 'W': case 'X':
                        if (rest.Length < 3) { placing = wasPlacing; return i; }
                        i += 3;
                        break;
                    case char _ when char.IsLower(k):   // "{zm}", "{pz}", ...: up to their "}"
                    {
                        int close = s.IndexOf('}', i);
                        if (close < 0) { placing = wasPlacing; return i; }
                        if (s.Substring(i, close - i + 1) == "{zm}") Send("{zm0}");
                        Command(s.Substring(i + 1, close - i - 1));
                        i = close + 1;
                        break;
                    }
                    default: i += 2; break;
                }
            }
            return i;
        }

        static string Reversed(int n)
        {
            var a = n.ToString("000").ToCharArray();
            Array.Reverse(a);
            return new string(a);
        }

        /// <summary>"}x...}" settings (sensor recording, lateral, location line); most only change what the unit shows.</summary>
        protected virtual void Setting(string body) { }
        /// <summary>"{x...}" commands ("{pz}" zeroes the pressure).</summary>
        protected virtual void Command(string body) { }
        protected virtual void StopReporting() { }
        /// <summary>"{Q": the counter is asked for (answered, or streamed from now on).</summary>
        protected abstract void Query();
    }
}
