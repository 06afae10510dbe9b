// Stand-in for the K2 overlay unit (19200 8N1, XON/XOFF). A packet is SOH, the escaped body, EOT.
// Escaping sends each byte below 0x20 as 0x10 and the byte plus 0x20. The body is XORed with the
// key the program uses (cycled from its first character) and holds host, client, serial, type, the
// payload and a CRC-CCITT (polynomial 0x1021, register from 0xFFFF, the bits shifted straight in) in
// little-endian order. A request's payload is STX, a two-byte length, UTF-16 text and ETX: "INFO",
// "EXTENT", "RANGE", "DIST" (hosts 2 main, 3 lateral), "ANGLE" (host 5) and "PRESSURE" (host 4)
// are answered with a response packet "NAME=value"; "NAME=value" sets it and, like the screen
// commands (POS, TEXT, SCREEN=CLEAR, OUTLINE, UNITS), is answered with the status PACKET_COMPLETED.
// A packet with a wrong CRC is answered with NAK, one with an unexpected serial number with the
// status PACKET_INVALID_SERIAL.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace OverlayUnits
{
    public class K2Unit : OverlayUnit
    {
        /// <summary>The key of the program's driver (a placeholder there, and the same here).</summary>
        public const string Key = "ENCRYPTION_KEY_PLACEHOLDER";
        const byte SOH = 1, STX = 2, ETX = 3, EOT = 4, NAK = 21, ESCAPE = 0x10;
        const byte RESPONSE = 0x21, STATUS = 0x22, COMPLETED = 255, INVALID_SERIAL = 36, INVALID_SYNTAX = 39;
        readonly List<byte> pending = new List<byte>();
        readonly CultureInfo inv = CultureInfo.InvariantCulture;
        double pressureZero;

        public int Width { get; set; } = 28;
        public int Height { get; set; } = 9;
        /// <summary>Inclinometer range in degrees (5 or 11).</summary>
        public int Range { get; set; } = 11;
        public double LateralCounter { get; set; }
        public string Outline { get; private set; } = "";
        /// <summary>Units set per host: 2/3 "FT" or "M", 4 "PSI" or "BARS", 5 "DEG".</summary>
        public readonly Dictionary<int, string> HostUnits = new Dictionary<int, string>();
        /// <summary>The serial number the unit takes (0: any); a packet with another is refused.</summary>
        public byte Serial { get; set; }
        /// <summary>How many of the next status answers (to sets and screen commands) go out with a wrong CRC.</summary>
        public int CorruptStatus { get; set; }
        /// <summary>The text of each request taken, in order (the last 1000).</summary>
        public readonly List<string> Requests = new List<string>();

        public K2Unit(string port) : base(port) { }
        public K2Unit(SerialLine line) : base(line) { }

        /// <summary>CRC-CCITT as the K2 protocol computes it.</summary>
        public static ushort Crc(IEnumerable<byte> data)
        {
            int register = 0xFFFF;
            foreach (var b in data)
                for (int bit = 7; bit >= 0; bit--)
                {
                    bool top = (register & 0x8000) != 0;
                    register = ((register << 1) | (b >> bit & 1)) & 0xFFFF;
                    if (top) register ^= 0x1021;
                }
            return (ushort)register;
        }

        static byte[] Crypt(IList<byte> data) => data.Select((b, i) => (byte)(b ^ Key[i % Key.Length])).ToArray();

        protected override void Receive(byte[] data)
        {
            lock (pending)
            {
                pending.AddRange(data);
                while (true)
                {
                    int eot = pending.IndexOf(EOT);
                    if (eot < 0) return;
                    int soh = pending.LastIndexOf(SOH, eot);
                    var escaped = soh < 0 ? null : pending.Skip(soh + 1).Take(eot - soh - 1).ToList();
                    pending.RemoveRange(0, eot + 1);
                    if (escaped != null) Packet(escaped);        // an EOT without SOH is another unit's
                }
            }
        }

        void Packet(List<byte> escaped)
        {
            var body = new List<byte>();
            for (int i = 0; i < escaped.Count; i++)
                body.Add(escaped[i] == ESCAPE && i + 1 < escaped.Count ? (byte)(escaped[++i] - 0x20) : escaped[i]);
            var plain = Crypt(body);
            if (plain.Length < 6 || Crc(plain.Take(plain.Length - 2)) != (plain[plain.Length - 2] | plain[plain.Length - 1] << 8))
            {
                Send(new[] { NAK });
                return;
            }
            byte host = plain[0], client = plain[1], serial = plain[2];
            var payload = plain.Skip(4).Take(plain.Length - 6).ToArray();
            if (Serial != 0 && serial != Serial) { Answer(host, client, (byte)(Serial - 1), STATUS, new[] { INVALID_SERIAL }); return; }
            if (payload.Length < 4 || payload[0] != STX || payload[payload.Length - 1] != ETX)
            {
                Answer(host, client, serial, STATUS, new[] { INVALID_SYNTAX });
                return;
            }
            var text = Encoding.Unicode.GetString(payload, 3, payload.Length - 4);
            lock (Requests) { Requests.Add(text); if (Requests.Count > 1000) Requests.RemoveAt(0); }
            var reading = Read(host, text);
            if (reading != null)
            {
                var bytes = Encoding.Unicode.GetBytes(text + "=" + reading);
                var answer = new List<byte> { STX, (byte)bytes.Length, (byte)(bytes.Length >> 8) };
                answer.AddRange(bytes);
                answer.Add(ETX);
                Answer(host, client, serial, RESPONSE, answer.ToArray());
                return;
            }
            Answer(host, client, serial, STATUS, new[] { Command(host, text) ? COMPLETED : INVALID_SYNTAX });
        }

        /// <summary>The value a read asks for, or null when text is not a read.</summary>
        string Read(int host, string text)
        {
            switch (text)
            {
                case "INFO": return "DEVICE=K2 TITLER;VERSION=1.20";
                case "EXTENT": return "HEIGHT=" + Height.ToString("00") + ";WIDTH=" + Width.ToString("00");
                case "RANGE": return Range.ToString(inv);
                case "DIST": return (host == 3 ? LateralCounter : Counter).ToString("0.000", inv);
                case "ANGLE": return Inclination.ToString("0.0", inv);
                case "PRESSURE": return (Pressure - pressureZero).ToString("0.000", inv);
                default: return null;
            }
        }

        bool Command(int host, string text)
        {
            int row = 0, column = 0;
            foreach (var part in Regex.Matches(text, "(\\w+(?:=(?:\"[^\"]*\"|[^;]*))?)").Cast<Match>().Select(m => m.Value))
            {
                var nv = part.Split(new[] { '=' }, 2);
                var value = nv.Length > 1 ? nv[1] : "";
                switch (nv[0])
                {
                    case "DIST":
                        double d = double.Parse(value, inv);
                        if (host == 3) LateralCounter = d; else Counter = d;
                        break;
                    case "PRESSURE": pressureZero = Pressure - double.Parse(value, inv); break;
                    case "UNITS": HostUnits[host] = value; break;
                    case "OUTLINE": Outline = value; break;
                    case "SCREEN": if (value == "CLEAR") ClearScreen(); break;
                    case "POS":
                        var rc = value.Split(',');
                        row = int.Parse(rc[0], inv); column = int.Parse(rc[1], inv);
                        break;
                    case "TEXT": PutText(row, column, value.Trim('"').Replace("\n", "")); row++; break;
                    default: return false;
                }
            }
            return true;
        }

        void Answer(byte host, byte client, byte serial, byte type, byte[] payload)
        {
            var plain = new List<byte> { host, client, serial, type };
            plain.AddRange(payload);
            ushort crc = Crc(plain);
            if (type == STATUS && CorruptStatus > 0) { CorruptStatus--; crc ^= 0x5A5A; }
            plain.Add((byte)crc);
            plain.Add((byte)(crc >> 8));
            var packet = new List<byte> { SOH };
            foreach (var b in Crypt(plain))
                if (b < 0x20) { packet.Add(ESCAPE); packet.Add((byte)(b + 0x20)); } else packet.Add(b);
            packet.Add(EOT);
            Send(packet.ToArray());
        }
    }
}
