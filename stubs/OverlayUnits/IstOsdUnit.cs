// Stand-in for the ISTOSD overlay unit (19200 8N1, RTS/CTS). Single bytes are commands: 0x04 asks
// for the 16-character status, 0x05 for the counter ("+0012.500"), 0x01 clears, 0x0C zeroes the
// counter, 0x06/0x07/0x09/0x0A/0x0B/0x1B/0x1C toggle the status line style, border, background,
// counter place, date/time style, date and time, 0xC0-0xC3 open the menus (main, counter, date,
// time). 0x03 0x00 row column places the cursor and 0x03 0x01 with nine characters presets the
// counter. Other bytes are text at the cursor; CR starts the next row.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace OverlayUnits
{
    public class IstOsdUnit : OverlayUnit
    {
        readonly List<byte> pending = new List<byte>();
        int row, column;

        public string Status { get; set; } = "IST OSD V2.10";
        /// <summary>Toggles by their command byte: true while switched on.</summary>
        public readonly Dictionary<int, bool> Toggles = new Dictionary<int, bool>();
        /// <summary>Menus opened, by their command byte (0xC0-0xC3), in order.</summary>
        public readonly List<int> Menus = new List<int>();

        public IstOsdUnit(string port) : base(port) { }
        public IstOsdUnit(SerialLine line) : base(line) { }

        protected override void Receive(byte[] data)
        {
            lock (pending)
            {
                pending.AddRange(data);
                while (pending.Count > 0)
                {
                    byte b = pending[0];
                    if (b == 3)
                    {
                        if (pending.Count < 2) return;
                        if (pending[1] == 0)
                        {
                            if (pending.Count < 4) return;
                            row = pending[2]; column = pending[3];
                            pending.RemoveRange(0, 4);
                        }
                        else if (pending[1] == 1)
                        {
                            if (pending.Count < 11) return;
                            var value = SerialLine.Ansi.GetString(pending.Skip(2).Take(9).ToArray());
                            if (double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out var d)) Counter = d;
                            pending.RemoveRange(0, 11);
                        }
                        else pending.RemoveAt(0);
                        continue;
                    }
                    pending.RemoveAt(0);
                    Byte(b);
                }
            }
        }

        void Byte(byte b)
        {
            switch (b)
            {
                case 1: ClearScreen(); break;
                case 4: Send(Status.PadRight(16)); break;
                case 5: Send((Counter < 0 ? "-" : "+") + Math.Abs(Counter).ToString("0000.000", CultureInfo.InvariantCulture)); break;
                case 12: Counter = 0; break;
                case 13: row++; column = 0; break;
                case 6: case 7: case 9: case 10: case 11: case 27: case 28:
                    lock (Toggles) Toggles[b] = !(Toggles.TryGetValue(b, out var on) && on);
                    break;
                case 0xC0: case 0xC1: case 0xC2: case 0xC3: lock (Menus) Menus.Add(b); break;
                default:
                    if (b >= 0x20) { PutText(row, column, SerialLine.Ansi.GetString(new[] { b })); column++; }
                    break;
            }
        }
    }
}
