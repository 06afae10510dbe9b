// Stand-in for the Pii overlay unit (57600 8N1, XON/XOFF). After "{Q" it streams the counter as
// "{fnnnnnn}" (tenths) and, while the program has switched their recording on ("}pw}", "}iw}",
// "}gw}"), the pressure "{p..}" (above the zero that "{pz}" sets) and inclination "{i..}" as 12-bit
// counts and the volume "{g....}" as a big-endian float; "}5}" stops the stream.
using System;

namespace OverlayUnits
{
    public class PiiUnit : GobUnit
    {
        volatile bool streaming, pressureOn, inclinationOn, volumeOn;

        /// <summary>Version 5; the last letter is the capability mask + 64 ("O": volume 1, inclination 2, pressure 4, lateral 8).</summary>
        public override string Version => "GOB50k" + Capabilities;
        public string Capabilities { get; set; } = "O";
        /// <summary>Full scale of the analog inputs (the program's MaxValue/MinValue must match).</summary>
        public double PressureMax { get; set; } = 100;
        public double InclinationMin { get; set; } = -5;
        public double InclinationMax { get; set; } = 5;
        /// <summary>The pressure that "{pz}" took as zero.</summary>
        public double PressureZero { get; private set; }

        public PiiUnit(string port) : base(port) { }
        public PiiUnit(SerialLine line) : base(line) { }

        protected override void Query() => streaming = true;
        protected override void StopReporting() => streaming = false;

        protected override void Command(string body)
        {
            if (body == "pz") PressureZero = Pressure;
        }

        protected override void Setting(string body)
        {
            switch (body)
            {
                case "pw": pressureOn = true; break;
                case "pd": pressureOn = false; break;
                case "iw": inclinationOn = true; break;
                case "id": inclinationOn = false; break;
                case "gw": volumeOn = true; break;
                case "gd": volumeOn = false; break;
            }
        }

        protected override void Tick()
        {
            base.Tick();
            if (!streaming) return;
            long tenths = (long)Math.Round(Counter * 10);
            Send("{f" + (tenths < 0 ? "-" + (-tenths).ToString("00000") : tenths.ToString("000000")) + "}");
            if (pressureOn) SendCount("{p", (Pressure - PressureZero) / PressureMax);
            if (inclinationOn) SendCount("{i", (Inclination - InclinationMin) / (InclinationMax - InclinationMin));
            if (volumeOn)
            {
                var b = BitConverter.GetBytes((float)Volume);
                Array.Reverse(b);
                if (Safe(b)) Send(Frame("{g", b));
            }
        }

        void SendCount(string head, double fraction)
        {
            int n = (int)Math.Round(Math.Max(0, Math.Min(1, fraction)) * 4095);
            var b = new[] { (byte)(n >> 8), (byte)(n & 255) };
            if (!Safe(b)) b[1]++;
            Send(Frame(head, b));
        }

        static byte[] Frame(string head, byte[] value)
        {
            var f = new byte[head.Length + value.Length + 1];
            SerialLine.Ansi.GetBytes(head).CopyTo(f, 0);
            value.CopyTo(f, head.Length);
            f[f.Length - 1] = (byte)'}';
            return f;
        }

        // XON, XOFF and the braces would be taken as flow control or framing.
        static bool Safe(byte[] b) => Array.TrueForAll(b, x => x != 0x11 && x != 0x13 && x != '{' && x != '}');
    }
}
