// Stand-in for the Rausch overlay unit (CamSync, 9600 8N2, XON/XOFF). A frame is STX, a command
// letter, optional row and column (each plus 128), data, ETX, the checksum (the sum of the bytes
// from STX to ETX in four upper-case hex digits) and EOT. A good frame is answered with ACK, a bad
// checksum with NAK; a read adds a data frame (STX, data, ETX, checksum, EOT) after the ACK, which
// the program acknowledges. "!" reads the identity, "T"/"U" the main and lateral footage ("T0012.5");
// "R"/"S" with data preset it in tenths, without data place its display; "4" writes text at the row
// and column, "6" clears, "0"/"1" initialise and reset, "x" switches the video source.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace OverlayUnits
{
    public class RauschUnit : OverlayUnit
    {
        const byte STX = 2, ETX = 3, EOT = 4, ACK = 6, NAK = 21;
        readonly List<byte> pending = new List<byte>();

        public string Identity { get; set; } = "CamSync 2.04";
        public double LateralCounter { get; set; }
        /// <summary>Video source picked with "x": 0 main camera, 1 lateral camera.</summary>
        public int VideoSource { get; private set; }
        /// <summary>Row and column of the footage display (row 0: hidden).</summary>
        public int[] CounterPlace { get; private set; } = { 0, 0 };
        /// <summary>How many of the next data frames go out with a wrong checksum.</summary>
        public int CorruptReplies { get; set; }

        public RauschUnit(string port) : base(port) { }
        public RauschUnit(SerialLine line) : base(line) { }

        /// <summary>The frame's checksum: the sum of its bytes in four upper-case hex digits.</summary>
        public static string Checksum(IEnumerable<byte> frame) => frame.Sum(b => (int)b).ToString("X4");

        protected override void Receive(byte[] data)
        {
            lock (pending)
            {
                pending.AddRange(data);
                while (true)
                {
                    int etx = pending.IndexOf(ETX);
                    int stx = etx < 0 ? pending.LastIndexOf(STX) : pending.LastIndexOf(STX, etx);
                    if (stx < 0) { pending.RemoveRange(0, etx < 0 ? pending.Count : etx + 1); if (etx < 0) return; continue; }
                    pending.RemoveRange(0, stx);                         // the program's ACK/NAK, or other units' probes
                    etx -= stx;
                    if (etx < 0 || pending.Count < etx + 6) return;
                    if (pending[etx + 5] != EOT) { pending.RemoveAt(0); continue; }
                    var frame = pending.Take(etx + 1).ToArray();
                    var sum = SerialLine.Ansi.GetString(pending.Skip(etx + 1).Take(4).ToArray());
                    pending.RemoveRange(0, etx + 6);
                    if (sum != Checksum(frame)) { Send(new[] { NAK }); continue; }
                    Command(frame.Skip(1).Take(frame.Length - 2).ToArray());
                }
            }
        }

        void Command(byte[] body)
        {
            if (body.Length == 0) { Send(new[] { NAK }); return; }
            char command = (char)body[0];
            int at = 1, row = -1, column = -1;
            if (command != '!' && command != 'x' && body.Length > 2 && body[1] >= 128 && body[2] >= 128)
            {
                row = body[1] - 128; column = body[2] - 128; at = 3;
            }
            var data = SerialLine.Ansi.GetString(body, at, body.Length - at);
            var inv = CultureInfo.InvariantCulture;
            switch (command)
            {
                case '!': Answer("!" + Identity); return;
                case 'T': Answer("T" + Counter.ToString("0000.0", inv)); return;
                case 'U': Answer("U" + LateralCounter.ToString("0000.0", inv)); return;
                case 'R': case 'S':
                    if (data.Length > 0)
                    {
                        double value = int.Parse(data, NumberStyles.AllowLeadingSign, inv) / 10.0;
                        if (command == 'R') Counter = value; else LateralCounter = value;
                    }
                    else if (command == 'R' && row >= 0) CounterPlace = new[] { row, column };
                    break;
                case '4': if (row >= 0 && data.Length > 0) PutText(row, Math.Max(0, column), data); break;
                case '6': case '1': ClearScreen(); break;
                case 'x': VideoSource = data.Length > 0 ? data[0] : 0; break;
            }
            Send(new[] { ACK });
        }

        /// <summary>ACK, then the data frame the program reads.</summary>
        void Answer(string data)
        {
            var frame = new List<byte> { STX };
            frame.AddRange(SerialLine.Ansi.GetBytes(data));
            frame.Add(ETX);
            var sum = Checksum(frame);
            if (CorruptReplies > 0) { CorruptReplies--; sum = (Convert.ToInt32(sum, 16) + 1).ToString("X4"); }
            var answer = new List<byte> { ACK };
            answer.AddRange(frame);
            answer.AddRange(SerialLine.Ansi.GetBytes(sum));
            answer.Add(EOT);
            Send(answer.ToArray());
        }
    }
}
