// Stand-in for the VT150 overlay unit (38400 8N1). Commands are STX + three letters + data + ETX:
// "GSW" is answered with STX "FSW" and the status word in four hex digits, "GDS" with STX "FDS" and
// the counter "+0012.3" followed by its unit letter ("F" feet), "STN" with STX "FTN" and the text
// number; "SDS±nnnn.n" presets the counter, "SSW" sets the status word, "WTX rr;cc;text" writes,
// "CLS" clears. Every command other than a query is acknowledged with STX "ACT" ETX.
using System;
using System.Globalization;
using System.Text;

namespace OverlayUnits
{
    public class VT150Unit : OverlayUnit
    {
        readonly StringBuilder pending = new StringBuilder();

        public string Status { get; private set; } = "0000";
        public string TextNumber { get; private set; } = "1";

        public VT150Unit(string port) : base(port) { }
        public VT150Unit(SerialLine line) : base(line) { }

        protected override void Receive(byte[] data)
        {
            lock (pending)
            {
                pending.Append(SerialLine.Ansi.GetString(data));
                while (true)
                {
                    var s = pending.ToString();
                    int stx = s.IndexOf('\x02');
                    if (stx < 0) { pending.Clear(); return; }
                    int etx = s.IndexOf('\x03', stx);
                    if (etx < 0) { pending.Remove(0, stx); return; }
                    pending.Remove(0, etx + 1);
                    var body = s.Substring(stx + 1, etx - stx - 1);
                    if (body.Length >= 3) Command(body.Substring(0, 3), body.Substring(3));
                }
            }
        }

        void Command(string code, string data)
        {
            var inv = CultureInfo.InvariantCulture;
            switch (code)
            {
                case "GSW": Send("\x02" + "FSW" + Status + "\x03"); return;
                case "GDS": Send("\x02" + "FDS" + Counter.ToString("+0000.0;-0000.0", inv) + "F\x03"); return;
                case "STN": TextNumber = data; Send("\x02" + "FTN" + data + "\x03"); return;
                case "SDS": Counter = double.Parse(data, inv); break;
                case "SSW": Status = data; break;
                case "CLS": ClearScreen(); break;
                case "WTX":
                    var p = data.Split(new[] { ';' }, 3);
                    if (p.Length == 3) PutText(int.Parse(p[0]), int.Parse(p[1]), p[2]);
                    break;
                default: return;
            }
            Send("\x02" + "ACT" + "\x03");
        }
    }
}
