// Stand-in for an overlay unit (the box that writes text and a footage counter over the camera
// picture) on a serial line. The base holds what every unit has: a footage counter that moves
// while the carrier runs, sensor readings that move with it, the screen text the program wrote,
// and a log of every byte received. Each unit class answers its own protocol on a SerialLine.
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;

namespace OverlayUnits
{
    public abstract class OverlayUnit : IDisposable
    {
        protected readonly SerialLine Line;
        protected bool OwnsLine { get; set; }
        readonly StringBuilder received = new StringBuilder();
        readonly Timer mover;
        readonly object gate = new object();
        int ticks;

        /// <summary>Footage counter in the unit's own measure (feet or metres).</summary>
        public double Counter { get; set; }
        /// <summary>How far the counter moves each 200 ms while Moving.</summary>
        public double Step { get; set; } = 0.1;
        public bool Moving { get; set; } = true;
        /// <summary>Sensor readings, in the scale each unit reports.</summary>
        public double Pressure { get; set; } = 20;
        public double Inclination { get; set; } = 1.5;
        public double Volume { get; set; } = 10;
        /// <summary>Text lines written to the screen, by row.</summary>
        public readonly SortedDictionary<int, string> Screen = new SortedDictionary<int, string>();

        protected OverlayUnit(string port) : this(SerialLine.Open(port)) { OwnsLine = true; }

        protected OverlayUnit(SerialLine line)
        {
            Line = line;
            Line.Start(OnBytes);
            mover = new Timer(_ => Tick(), null, 200, 200);
        }

        public string PortPath => Line.PortPath;

        /// <summary>Everything the program has sent, as code page 1252 text.</summary>
        public string Received { get { lock (gate) return received.ToString(); } }

        public void ClearReceived() { lock (gate) received.Clear(); }

        /// <summary>Waits until the program has sent text (from now or before); true if it came.</summary>
        public bool WaitFor(string text, int timeoutMs = 5000)
        {
            var end = DateTime.Now.AddMilliseconds(timeoutMs);
            while (DateTime.Now < end)
            {
                if (Received.Contains(text)) return true;
                Thread.Sleep(20);
            }
            return Received.Contains(text);
        }

        public string ScreenText { get { lock (gate) return string.Join("\n", Screen.Values); } }

        protected void PutText(int row, int column, string text)
        {
            lock (gate)
            {
                Screen.TryGetValue(row, out var line);
                line = (line ?? "").PadRight(column);
                line = line.Substring(0, column) + text + (line.Length > column + text.Length ? line.Substring(column + text.Length) : "");
                Screen[row] = line;
            }
        }

        protected void ClearScreen() { lock (gate) Screen.Clear(); }

        void OnBytes(byte[] data)
        {
            lock (gate) received.Append(SerialLine.Ansi.GetString(data));
            try { Receive(data); }
            catch (Exception e) { Console.Error.WriteLine(GetType().Name + ": " + e.Message); }
        }

        /// <summary>Handles a burst of bytes from the program.</summary>
        protected abstract void Receive(byte[] data);

        /// <summary>Every 200 ms: the counter and the sensors move, and a streaming unit reports.</summary>
        protected virtual void Tick()
        {
            if (!Moving) return;
            ticks++;
            Counter = Math.Round(Counter + Step, 2);
            Pressure = 20 + ticks % 10;
            Inclination = 1.5 + ticks % 5 * 0.5;
            Volume = 10 + ticks % 8 * 0.5;
        }

        protected void Send(string text) => Line.Write(SerialLine.Ansi.GetBytes(text));
        protected void Send(byte[] data) => Line.Write(data);

        public virtual void Dispose()
        {
            mover.Dispose();
            if (OwnsLine) Line.Dispose();
        }

        /// <summary>Opens a line under port (e.g. "COM7") with the named unit on it; disposing the unit closes the line.</summary>
        public static OverlayUnit Open(string unit, string port)
        {
            var u = Create(unit, SerialLine.Open(port));
            u.OwnsLine = true;
            return u;
        }

        /// <summary>Makes the stand-in of a unit by name (as GOB's OverlayTypes spell them).</summary>
        public static OverlayUnit Create(string unit, SerialLine line)
        {
            switch (unit.ToUpperInvariant())
            {
                case "PII": return new PiiUnit(line);
                case "PODACTIVE": case "ACTIVEPOD": return new ActivePodUnit(line);
                case "PODPASSIVE": case "PASSIVEPOD": return new PassivePodUnit(line);
                case "VL2000": return new VL2000Unit(line);
                case "VL3000": return new VL3000Unit(line);
                case "VL5000": return new VL5000Unit(line);
                case "VT150": return new VT150Unit(line);
                case "XBOB4": return new XBob4Unit(line);
                case "IPEK": return new IPekUnit(line);
                case "MIRAVEL": return new MiravelUnit(line);
                case "RAUSCH": return new RauschUnit(line);
                case "K2": return new K2Unit(line);
                case "PRODATA": return new ProDataUnit(line);
                case "ISTOSD": return new IstOsdUnit(line);
                default: throw new ArgumentException("No stand-in for unit " + unit);
            }
        }

        static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: OverlayUnits.exe UNIT PORT [-- command args...]");
                return 2;
            }
            OverlayUnit unit = null;
            var rest = new string[args.Length - 1];
            Array.Copy(args, 1, rest, 0, rest.Length);
            return SerialLine.Serve(rest, line => unit = Create(args[0], line));
        }
    }
}
