// Stand-in for the VL5000 overlay unit (9600 8N1). Commands are STX ... ETX frames: "I" is answered
// with STX "I" version ETX, "R" with STX "R" and a 30-character reading ETX (counter "0000.00",
// a space, inclination in 11, pressure in 5, lateral counter in hundredths in 6). "C" sets the
// setup fields ("~" leaves one unchanged; a run of digits presets the counter in hundredths), "V"
// carries text with ESC "[row;colH" placing and ESC "[2J" clearing. Set-up frames get no answer.
using System;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace OverlayUnits
{
    public class VL5000Unit : OverlayUnit
    {
        readonly StringBuilder pending = new StringBuilder();

        public string Version { get; set; } = "VL5000 v.2.8";

        public VL5000Unit(string port) : base(port) { }
        public VL5000Unit(SerialLine line) : base(line) { }

        protected override void Receive(byte[] data)
        {
            lock (pending)
            {
                pending.Append(SerialLine.Ansi.GetString(data));
                while (true)
                {
                    var s = pending.ToString();
                    int stx = s.IndexOf('\x02');
                    if (stx < 0) { pending.Clear(); return; }        // bytes outside a frame: other units' probes
                    int etx = s.IndexOf('\x03', stx);
                    if (etx < 0) { pending.Remove(0, stx); return; }
                    pending.Remove(0, etx + 1);
                    Command(s.Substring(stx + 1, etx - stx - 1));
                }
            }
        }

        void Command(string body)
        {
            if (body.Length == 0) return;
            var inv = CultureInfo.InvariantCulture;
            switch (body[0])
            {
                case 'I': Send("\x02I" + Version + "\x03"); break;
                case 'R':
                    var reading = Counter.ToString("0000.00", inv) + " " + Inclination.ToString("0.00", inv).PadLeft(11)
                        + Pressure.ToString("000.0", inv) + ((long)Math.Round(Counter * 100)).ToString("000000");
                    Send("\x02R" + reading + "\x03");
                    break;
                case 'C':
                    var m = Regex.Match(body, "[0-9]{4,}");
                    if (m.Success) Counter = long.Parse(m.Value) / 100.0;
                    break;
                case 'V':
                    var text = body.Substring(1);
                    if (text.Contains("\x1b[2J")) { ClearScreen(); break; }
                    var place = Regex.Match(text, "^\x1b\\[(?:(\\d+);)?(\\d+)H");
                    int row = 0, col = 0;
                    if (place.Success)
                    {
                        if (place.Groups[1].Success) { row = int.Parse(place.Groups[1].Value); col = int.Parse(place.Groups[2].Value); }
                        else row = int.Parse(place.Groups[2].Value);
                        text = text.Substring(place.Length);
                    }
                    PutText(row, col, text);
                    break;
            }
        }
    }
}
