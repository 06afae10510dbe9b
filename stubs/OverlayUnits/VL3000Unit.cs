// Stand-in for the VL3000 overlay unit (19200 8N1, RTS/CTS). A third-level command opens with 0x03,
// which the unit answers with CR; its first byte is answered with CR too, then the rest follows.
// 0x01 0x01 asks for the 30-character version (character 19 holds the rows + 2), 0x30 0x01 the
// counter ("+0012,345"), 0x30 0x07 the inclination (5 characters), 0x30 0x0B the pressure (3),
// 0xB1 and a signed "0000,000" presets the counter. A second-level command opens with 0x16 (CR
// answer); "S" row column places the cursor. Other bytes are text, or 0x0C clear and the toggles.
using System;
using System.Globalization;

namespace OverlayUnits
{
    public class VL3000Unit : OverlayUnit
    {
        enum State { Idle, ThirdFirst, ThirdRest, Second }
        State state = State.Idle;
        byte first;
        string args = "";
        int need, row, column;
        bool inForeignFrame;

        public VL3000Unit(string port) : base(port) { }
        public VL3000Unit(SerialLine line) : base(line) { }

        protected override void Receive(byte[] data)
        {
            lock (this)
                foreach (var b in data) Byte(b);
        }

        void Byte(byte b)
        {
            switch (state)
            {
                case State.Idle:
                    if (b == 0x02) { inForeignFrame = true; return; }   // another unit's STX ... ETX frame
                    if (inForeignFrame) { if (b == 0x03) inForeignFrame = false; return; }
                    if (b == 0x03) { Send("\r"); state = State.ThirdFirst; }
                    else if (b == 0x16) { Send("\r"); state = State.Second; args = ""; }
                    else if (b == 0x0C) ClearScreen();
                    else if (b >= 0x20 && b != '{' && b != '}') { PutText(row, column, SerialLine.Ansi.GetString(new[] { b })); column++; }
                    return;
                case State.ThirdFirst:
                    first = b;
                    Send("\r");
                    args = "";
                    need = b == 0xB1 ? 9 : 1;
                    state = State.ThirdRest;
                    return;
                case State.ThirdRest:
                    args += SerialLine.Ansi.GetString(new[] { b });
                    if (args.Length < need) return;
                    state = State.Idle;
                    Third();
                    return;
                case State.Second:
                    args += SerialLine.Ansi.GetString(new[] { b });
                    if (args[0] == 'S' && args.Length < 3) return;
                    state = State.Idle;
                    if (args[0] == 'S') { row = args[1]; column = args[2]; }
                    return;
            }
        }

        void Third()
        {
            int code = args[0];
            if (first == 0x01 && code == 0x01)
            {
                // 30 characters; character 19 (1-based) is rows + 2: 16 gives 14 rows.
                var v = ("VL3000 v3.10".PadRight(18) + (char)16).PadRight(30);
                Send(v);
            }
            else if (first == 0x30 && code == 0x01)
                Send((Counter < 0 ? "-" : "+") + Math.Abs(Counter).ToString("0000.000", CultureInfo.InvariantCulture).Replace('.', ','));
            else if (first == 0x30 && code == 0x07)
                Send(Inclination.ToString("+00.0;-00.0", CultureInfo.InvariantCulture));
            else if (first == 0x30 && code == 0x0B)
                Send(((int)Pressure).ToString("000"));
            else if (first == 0xB1)
                Counter = double.Parse(args.Replace(',', '.'), CultureInfo.InvariantCulture);
        }
    }
}
