// Stand-in for the Sentinel overlay unit (a device) on a serial line (see stubs/SerialLine).
// It answers the commands that the Sentinel Interface Utility sends and holds the state it reads
// back and sets: identification and type, date/time and their formats, the main and lateral
// distance compensation, manual mode, pressure zero and the status byte.
//   mono Sentinel.exe PORT [--type "Deluxe Pii"] [--manual] [-- command args...]
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

public sealed class Sentinel
{
    readonly SerialLine line;
    readonly List<byte> pending = new List<byte>();
    readonly object gate = new object();

    public string Type { get; set; } = "Deluxe Pii";
    public string Version { get; set; } = "1.00";
    public bool ManualMode { get; set; }
    public bool Banner { get; private set; } = true;
    /// <summary>Status bits: low nibble = log2 of the buffer, 0x10 EXT video, 0x20 local video, 0x40 PAL.</summary>
    public byte Status { get; set; } = 0x15;
    /// <summary>Index of the date format (0 = MM/DD/YYYY ... 6 = YYYYMMDD); {tf} takes it counted from 1.</summary>
    public int DateFormat { get; set; }
    /// <summary>0 = 12 hour, 1 = 24 hour.</summary>
    public int TimeFormat { get; set; }
    public TimeSpan ClockOffset { get; private set; }
    public DateTime Clock => DateTime.Now + ClockOffset;
    public float MainCompensation { get; set; } = 1.0f;
    public float LateralCompensation { get; set; } = 1.0f;
    public bool LateralSelected { get; private set; }
    public double PressureReading { get; set; } = 0.37;
    public double PressureZero { get; private set; }
    /// <summary>Every command received, in order (for a look at the traffic).</summary>
    public List<string> Log { get; } = new List<string>();

    public Sentinel(SerialLine line)
    {
        this.line = line;
        line.Start(Receive);
    }

    void Receive(byte[] data)
    {
        lock (gate)
        {
            pending.AddRange(data);
            while (pending.Count > 0 && Step()) { }
        }
    }

    static string Text(IEnumerable<byte> bytes) => SerialLine.Ansi.GetString(bytes.ToArray());

    // Takes one command off the front of pending; False when it is still incomplete.
    bool Step()
    {
        byte first = pending[0];
        if (first == (byte)'}')
        {
            if (pending.Count < 4) return false;
            var cmd = Text(pending.Take(4));
            if (cmd == "}ml}" || cmd == "}mm}")
            {
                LateralSelected = cmd == "}ml}";
                Log.Add(cmd);
                pending.RemoveRange(0, 4);
            }
            else pending.RemoveAt(0);
            return true;
        }
        if (first != (byte)'{')
        {
            pending.RemoveAt(0);
            return true;
        }
        if (pending.Count < 2) return false;
        if (pending[1] == (byte)'S')
        {
            Log.Add("{S");
            pending.RemoveRange(0, 2);
            Reply("GOB50 Sentinel\r");
            return true;
        }
        if (pending.Count >= 3 && pending[1] == (byte)'c' && pending[2] == (byte)'s')
        {
            // {cs + 4 raw bytes of a big-endian Single + }
            if (pending.Count < 8) return false;
            var raw = pending.Skip(3).Take(4).Reverse().ToArray();
            bool closed = pending[7] == (byte)'}';
            Log.Add("{cs" + BitConverter.ToString(raw) + "}");
            pending.RemoveRange(0, closed ? 8 : 1);
            if (closed)
            {
                if (LateralSelected) LateralCompensation = BitConverter.ToSingle(raw, 0);
                else MainCompensation = BitConverter.ToSingle(raw, 0);
            }
            return true;
        }
        int end = pending.IndexOf((byte)'}');
        if (end < 0)
        {
            if (pending.Count > 64) pending.RemoveAt(0);
            return false;
        }
        var body = Text(pending.Skip(1).Take(end - 1));
        pending.RemoveRange(0, end + 1);
        Log.Add("{" + body + "}");
        Command(body);
        return true;
    }

    void Command(string body)
    {
        string name = body.Length >= 2 ? body.Substring(0, 2) : body;
        string arg = body.Length > 2 ? body.Substring(2) : "";
        switch (name)
        {
            case "zs": Banner = false; break;
            case "zt": Banner = true; break;
            case "zo": Reply("{zoGOB50|" + Type + "|" + Version + "|030329|10:52}"); break;
            case "za": Reply("BOB STATUS: " + (char)Status); break;
            case "zm": Reply("{zm" + (ManualMode ? "1" : "0") + "}"); break;
            case "tq": Reply("{tqd" + DateFormat + "t" + TimeFormat + "}"); break;
            case "tf":
                if (int.TryParse(arg, out int format) && format >= 1 && format <= 7) DateFormat = format - 1;
                break;
            case "td": Reply(SetDate(arg) ? "{tdt}" : "{tdf}"); break;
            case "tt": Reply(SetTime(arg) ? "{ttt}" : "{ttf}"); break;
            case "cg":
                var bytes = BitConverter.GetBytes(LateralSelected ? LateralCompensation : MainCompensation);
                Array.Reverse(bytes);
                line.Write(new byte[] { (byte)'{', (byte)'c' }.Concat(bytes).Concat(new[] { (byte)'}' }).ToArray());
                break;
            case "pz":
                bool deluxe = Type.StartsWith("Deluxe");
                if (deluxe) PressureZero = PressureReading;
                Reply(deluxe ? "{pzt}" : "{pzf}");
                break;
        }
    }

    // DDMMYY
    bool SetDate(string arg)
    {
        if (arg.Length != 6 || !arg.All(char.IsDigit)) return false;
        int day = int.Parse(arg.Substring(0, 2)), month = int.Parse(arg.Substring(2, 2)), year = 2000 + int.Parse(arg.Substring(4, 2));
        if (month < 1 || month > 12 || day < 1 || day > DateTime.DaysInMonth(year, month)) return false;
        var now = Clock;
        ClockOffset = new DateTime(year, month, day, now.Hour, now.Minute, now.Second) - DateTime.Now;
        return true;
    }

    // HHMMSS then 12 or 24
    bool SetTime(string arg)
    {
        if (arg.Length != 8 || !arg.All(char.IsDigit)) return false;
        int hour = int.Parse(arg.Substring(0, 2)), minute = int.Parse(arg.Substring(2, 2)), second = int.Parse(arg.Substring(4, 2));
        string format = arg.Substring(6, 2);
        if (hour > 23 || minute > 59 || second > 59 || (format != "12" && format != "24")) return false;
        var now = Clock;
        ClockOffset = new DateTime(now.Year, now.Month, now.Day, hour, minute, second) - DateTime.Now;
        TimeFormat = format == "24" ? 1 : 0;
        return true;
    }

    void Reply(string text) => line.Write(text);

    static int Main(string[] args)
    {
        var rest = new List<string>(args);
        string type = "Deluxe Pii";
        bool manual = false;
        int dash = rest.IndexOf("--");
        int typeAt = rest.IndexOf("--type");
        if (typeAt >= 0 && (dash < 0 || typeAt < dash) && typeAt + 1 < rest.Count)
        {
            type = rest[typeAt + 1];
            rest.RemoveRange(typeAt, 2);
        }
        dash = rest.IndexOf("--");
        int manualAt = rest.IndexOf("--manual");
        if (manualAt >= 0 && (dash < 0 || manualAt < dash))
        {
            manual = true;
            rest.RemoveAt(manualAt);
        }
        return SerialLine.Serve(rest.ToArray(), line => new Sentinel(line) { Type = type, ManualMode = manual });
    }
}
