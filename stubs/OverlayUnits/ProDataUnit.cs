// Stand-in for the ProData overlay unit (9600 8N1). It reports by itself: every 200 ms, while the
// line is set to its speed, it sends an 18-byte packet, the counter as a sign and "0000.0", "F#"
// (feet; "M#" metres), spaces and CR. Commands are SOH ... EOT: 0x05 shows the comment text (lines
// separated by NUL, LF ends it), 0x1E presets the counter (sign and five digits in tenths), 0x02
// moves the text (A up, B/C down, D right, H left), 0x1B hides the counter, 0x09 dims the text.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;

namespace OverlayUnits
{
    public class ProDataUnit : OverlayUnit
    {
        const byte SOH = 1, EOT = 4;
        const uint B9600 = 13, FIONREAD = 0x541B;
        readonly List<byte> pending = new List<byte>();
        readonly int watch = -1;          // the program side of the line, to read its settings

        public bool Metric { get; set; }
        public bool CounterShown { get; private set; } = true;
        public int Intensity { get; private set; } = 16;
        /// <summary>Text moves asked for with 0x02, in order.</summary>
        public readonly List<char> Moves = new List<char>();

        [DllImport("libc")] static extern int open(string path, int flags);
        [DllImport("libc")] static extern int close(int fd);
        [DllImport("libc")] static extern int tcgetattr(int fd, byte[] termios);
        [DllImport("libc")] static extern uint cfgetospeed(byte[] termios);
        [DllImport("libc")] static extern int ioctl(int fd, uint request, out int count);

        public ProDataUnit(string port) : this(SerialLine.Open(port)) { OwnsLine = true; }
        public ProDataUnit(SerialLine line) : base(line) { watch = open(line.SlavePath, 2 | 0x100 | 0x800); }

        /// <summary>The packet the unit sends now.</summary>
        public string Packet => (Counter < 0 ? "-" : "+") + Math.Abs(Counter).ToString("0000.0", CultureInfo.InvariantCulture)
            + (Metric ? "M#" : "F#") + new string(' ', 8) + "\r";

        protected override void Tick()
        {
            base.Tick();
            // Bytes sent at 9600 are lost on a line set to another speed, and the unit does not
            // fill a line that nobody reads.
            var t = new byte[256];
            if (watch < 0 || tcgetattr(watch, t) != 0 || cfgetospeed(t) != B9600) return;
            if (ioctl(watch, FIONREAD, out int waiting) == 0 && waiting < 64) Send(Packet);
        }

        protected override void Receive(byte[] data)
        {
            lock (pending)
            {
                pending.AddRange(data);
                while (true)
                {
                    int eot = pending.IndexOf(EOT);
                    if (eot < 0) return;
                    int soh = pending.LastIndexOf(SOH, eot);           // bytes before it are other units' probes
                    if (soh < 0) { pending.RemoveRange(0, eot + 1); continue; }
                    var body = pending.Skip(soh + 1).Take(eot - soh - 1).ToArray();
                    pending.RemoveRange(0, eot + 1);
                    if (body.Length > 0) Command(body[0], SerialLine.Ansi.GetString(body, 1, body.Length - 1));
                }
            }
        }

        void Command(byte command, string data)
        {
            switch (command)
            {
                case 0x05:
                    ClearScreen();
                    int row = 0;
                    foreach (var line in data.Split('\0').Select(l => l.Replace("\n", "")))
                        if (line.Length > 0) PutText(row++, 0, line);
                    break;
                case 0x1E: Counter = int.Parse(data, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture) / 10.0; break;
                case 0x02: if (data.Length > 0) lock (Moves) Moves.Add(data[0]); break;
                case 0x1B: CounterShown = false; break;
                case 0x1C: CounterShown = true; break;
                case 0x09: Intensity--; break;
            }
        }

        public override void Dispose()
        {
            base.Dispose();
            if (watch >= 0) close(watch);
        }
    }
}
