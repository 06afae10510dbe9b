// Stand-in for the MIRAVEL overlay unit (19200 8-O-1). A request is STX, a two-byte little-endian
// data length, the type (0 execute, 1 read, 2 write), the code, the data and CR. An execute or a
// write is answered with ACK (NACK, 0x0F, when the frame cannot be taken); a read with STX, the
// length, the code, the data and CR: 0x32 the software revision (4 bytes), 0x2B length counter 1 as
// a little-endian Int32 in tenths, 0x2C counter 2 as an Int16 in tenths, 0x2D the tilt as two bytes
// whose sum is hundredths of a degree. Writes: 0xA0 selects a text row, 0xA1 writes UTF-16 text
// there, 0x23/0x27 preset counter 1/2 (Int16 tenths), 0x25/0x26 their units, 0x60-0x86 the places of
// the status fields. Executes switch the status fields; 0x5B clears the screen, "Z" resets.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace OverlayUnits
{
    public class MiravelUnit : OverlayUnit
    {
        const byte STX = 2, CR = 13, ACK = 6, NACK = 15;
        readonly List<byte> pending = new List<byte>();
        int textRow;

        /// <summary>Software revision bytes: version 3, 2.31, made in 2003.</summary>
        public byte[] Revision { get; set; } = { 3, 2, 31, 3 };
        public double LateralCounter { get; set; }
        /// <summary>Execute codes received, in order (field switches, clear, reset).</summary>
        public readonly List<int> Executed = new List<int>();
        /// <summary>Places of the status fields by their write code: X, Y.</summary>
        public readonly Dictionary<int, int[]> FieldPlaces = new Dictionary<int, int[]>();
        /// <summary>Counter units by write code (0x25, 0x26): 3 feet, 4 metres.</summary>
        public readonly Dictionary<int, int> CounterUnits = new Dictionary<int, int>();

        public MiravelUnit(string port) : this(SerialLine.Open(port)) { OwnsLine = true; }
        public MiravelUnit(SerialLine line) : base(line) { }

        protected override void Receive(byte[] data)
        {
            lock (pending)
            {
                pending.AddRange(data);
                while (pending.Count > 0)
                {
                    int stx = pending.IndexOf(STX);
                    if (stx < 0) { pending.Clear(); return; }
                    pending.RemoveRange(0, stx);
                    if (pending.Count < 5) return;
                    int length = pending[1] | pending[2] << 8;
                    if (length > 256 || pending[3] > 2) { pending.RemoveAt(0); continue; }   // not a frame of this unit
                    if (pending.Count < 6 + length) return;
                    if (pending[5 + length] != CR) { pending.RemoveAt(0); Send(new[] { NACK }); continue; }
                    var frame = pending.Skip(3).Take(2 + length).ToArray();
                    pending.RemoveRange(0, 6 + length);
                    lock (Executed) Command(frame[0], frame[1], frame.Skip(2).ToArray());
                }
            }
        }

        void Command(byte type, byte code, byte[] data)
        {
            if (type == 1)
            {
                switch (code)
                {
                    case 0x32: Reply(code, Revision); break;
                    case 0x2B: Reply(code, BitConverter.GetBytes((int)Math.Round(Counter * 10))); break;
                    case 0x2C: Reply(code, BitConverter.GetBytes((short)Math.Round(LateralCounter * 10))); break;
                    case 0x2D:
                        int hundredths = Math.Max(0, Math.Min(510, (int)Math.Round(Inclination * 100)));
                        Reply(code, new[] { (byte)Math.Min(255, hundredths), (byte)Math.Max(0, hundredths - 255) });
                        break;
                    default: Send(new[] { NACK }); break;
                }
                return;
            }
            if (type == 0)
            {
                Executed.Add(code);
                if (code == 0x5B || code == 'Z') ClearScreen();
            }
            else
            {
                switch (code)
                {
                    case 0xA0: if (data.Length == 1) textRow = data[0]; break;
                    case 0xA1:
                        var text = new string(Encoding.Unicode.GetString(data).Where(c => c >= ' ').ToArray());   // a field shows no control characters
                        PutText(textRow, 0, text.PadRight(53));
                        break;
                    case 0x23: Counter = BitConverter.ToInt16(data, 0) / 10.0; break;
                    case 0x27: LateralCounter = BitConverter.ToInt16(data, 0) / 10.0; break;
                    case 0x25: case 0x26: if (data.Length == 1) CounterUnits[code] = data[0]; break;
                    case 0x60: case 0x61: case 0x62: case 0x66: case 0x67: case 0x86:
                        if (data.Length == 4) FieldPlaces[code] = new int[] { BitConverter.ToInt16(data, 0), BitConverter.ToInt16(data, 2) };
                        break;
                }
            }
            Send(new[] { ACK });
        }

        void Reply(byte code, byte[] data)
        {
            var answer = new List<byte> { STX, (byte)data.Length, (byte)(data.Length >> 8), code };
            answer.AddRange(data);
            answer.Add(CR);
            Send(answer.ToArray());
        }
    }
}
