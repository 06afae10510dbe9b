// Stand-in for the iPek overlay unit (9600 8N1). A request is STX, command, sub-command (1 read,
// 2 write), data length, 0, the data and ETX; each is acknowledged with ACK, and a read's answer
// follows the ACK as STX, command, sub-command, length, 0, data, ETX. 0xFF 1 asks for the version
// (text holding "iPEK"); 48 1 and 54 1 read the main and the lateral counter in metres as a
// big-endian float, 48 2 and 54 2 preset them; 177 1 reads the tilt as a big-endian float (slope
// times 100), 32 1 as a 16-bit count (low byte first); 98 2 places the cursor (column, row) and 136
// clears. Bytes outside a frame after a cursor command are text. Other set-up commands are taken.
using System;
using System.Collections.Generic;
using System.Linq;

namespace OverlayUnits
{
    public class IPekUnit : OverlayUnit
    {
        const byte STX = 2, ETX = 3, ACK = 6;
        readonly List<byte> pending = new List<byte>();
        int row, column;
        bool text;

        public string Version { get; set; } = "iPEK Overlay Controller 3.10";
        /// <summary>The lateral camera's counter in metres (the main one is Counter).</summary>
        public double LateralCounter { get; set; }

        public IPekUnit(string port) : base(port) { }
        public IPekUnit(SerialLine line) : base(line) { }

        protected override void Receive(byte[] data)
        {
            lock (pending)
            {
                pending.AddRange(data);
                while (pending.Count > 0)
                {
                    if (pending[0] != STX)
                    {
                        int stx = pending.IndexOf(STX);
                        int end = stx < 0 ? pending.Count : stx;
                        if (text) { var t = SerialLine.Ansi.GetString(pending.Take(end).ToArray()); PutText(row, column, t); column += t.Length; }
                        pending.RemoveRange(0, end);
                        continue;
                    }
                    if (pending.Count < 5) return;
                    int length = pending[3];
                    if (length > 64 || pending[4] != 0) { pending.RemoveAt(0); continue; }   // not a frame of this unit
                    if (pending.Count < 6 + length) return;
                    if (pending[5 + length] != ETX) { pending.RemoveAt(0); continue; }
                    var frame = pending.Skip(1).Take(4 + length).ToArray();
                    pending.RemoveRange(0, 6 + length);
                    Command(frame[0], frame[1], frame.Skip(4).ToArray());
                }
            }
        }

        void Command(byte command, byte sub, byte[] data)
        {
            switch (command)
            {
                case 0xFF: Reply(command, sub, SerialLine.Ansi.GetBytes(Version)); return;
                case 48: case 54:
                    if (sub == 1) { Reply(command, sub, Float(command == 48 ? Counter : LateralCounter)); return; }
                    if (sub == 2 && data.Length == 4)
                    {
                        double value = BitConverter.ToSingle(data.Reverse().ToArray(), 0);
                        if (command == 48) Counter = Math.Round(value, 3); else LateralCounter = Math.Round(value, 3);
                    }
                    break;
                case 177:
                    if (sub == 1) { Reply(command, sub, new byte[] { 1 }.Concat(Float(Math.Tan(Inclination * Math.PI / 180) * 100)).ToArray()); return; }
                    break;
                case 32:
                    if (sub == 1)
                    {
                        int count = (int)Math.Round((Math.Tan(Inclination * Math.PI / 180) * 100 + 16.4) / 0.03214);
                        Reply(command, sub, new byte[] { 1, (byte)(count & 255), (byte)(count >> 8) });
                        return;
                    }
                    break;
                case 98: if (data.Length == 2) { column = data[0]; row = data[1]; text = true; } break;
                case 134: text = true; break;
                case 136: ClearScreen(); break;
            }
            Send(new[] { ACK });
        }

        void Reply(byte command, byte sub, byte[] data)
        {
            var answer = new List<byte> { ACK, STX, command, sub, (byte)data.Length, 0 };
            answer.AddRange(data);
            answer.Add(ETX);
            Send(answer.ToArray());
        }

        static byte[] Float(double value)
        {
            var b = BitConverter.GetBytes((float)value);
            Array.Reverse(b);
            return b;
        }
    }
}
