// Stand-in for the VL2000 overlay unit (19200 8-O-1). Every command is a "{...}" frame and is
// acknowledged with the three bytes "{S}"; "{I}" is answered with the counter, "{S" + sign and five
// digits in tenths + "}". "{G±nnnnn}" presets the counter, "{Bccrr}" places the cursor, "{C...}"
// writes text, "{A}" clears.
using System;
using System.Text;

namespace OverlayUnits
{
    public class VL2000Unit : OverlayUnit
    {
        readonly StringBuilder pending = new StringBuilder();
        int row, column;

        public VL2000Unit(string port) : this(SerialLine.Open(port)) { OwnsLine = true; }
        public VL2000Unit(SerialLine line) : base(line) { }

        protected override void Receive(byte[] data)
        {
            lock (pending)
            {
                pending.Append(SerialLine.Ansi.GetString(data));
                int close;
                while ((close = pending.ToString().IndexOf('}')) >= 0)
                {
                    var s = pending.ToString(0, close);
                    pending.Remove(0, close + 1);
                    int open = s.LastIndexOf('{');
                    // Bytes outside a frame (other units' probes) are not commands.
                    if (open >= 0) Command(s.Substring(open + 1));
                }
            }
        }

        void Command(string body)
        {
            if (body == "I") { Send("{S" + ActivePodUnit.Signed(Counter) + "}"); return; }
            if (body.Length > 0)
                switch (body[0])
                {
                    case 'G': Counter = int.Parse(body.Substring(1).TrimStart('+')) / 10.0; break;
                    case 'B':
                        if (body.Length >= 5) { column = int.Parse(body.Substring(1, 2)); row = int.Parse(body.Substring(3, 2)); }
                        break;
                    case 'C': PutText(row, column, body.Substring(1)); column += body.Length - 1; break;
                    case 'A': ClearScreen(); break;
                }
            Send("{S}");
        }
    }
}
