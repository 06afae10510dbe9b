// Stand-in for a GPS receiver (a device) on a serial line (see stubs/SerialLine). Once a period it
// sends an NMEA 0183 GGA and an RMC sentence for a fix that moves at a steady speed and course.
//   mono GPSReceiver.exe PORT [--at LAT,LON,ALT] [--speed M/S] [--course DEG] [--period MS] [--nofix]
//                        [-- command args...]
using System;
using System.Globalization;
using System.Linq;
using System.Threading;

public sealed class GPSReceiver
{
    const double MetresPerDegree = 111320, KnotsPerMetrePerSecond = 1.943844;
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

    readonly SerialLine line;
    Thread loop;

    public double Latitude { get; set; } = 45.5;
    public double Longitude { get; set; } = -73.5;
    /// <summary>Metres above mean sea level.</summary>
    public double Altitude { get; set; } = 30;
    /// <summary>Metres per second along Course (degrees from north).</summary>
    public double Speed { get; set; } = 5;
    public double Course { get; set; } = 45;
    public int PeriodMs { get; set; } = 1000;
    /// <summary>No satellites: GGA quality 0 and RMC status V, without a position.</summary>
    public bool NoFix { get; set; }

    public GPSReceiver(SerialLine line) { this.line = line; }

    public void Start()
    {
        loop = new Thread(() =>
        {
            while (true)
            {
                Send(DateTime.UtcNow);
                Thread.Sleep(PeriodMs);
                Move(PeriodMs / 1000.0);
            }
        }) { IsBackground = true, Name = "GPSReceiver" };
        loop.Start();
    }

    void Move(double seconds)
    {
        double metres = Speed * seconds, rad = Course * Math.PI / 180;
        Latitude += metres * Math.Cos(rad) / MetresPerDegree;
        Longitude += metres * Math.Sin(rad) / (MetresPerDegree * Math.Cos(Latitude * Math.PI / 180));
    }

    /// <summary>The GGA and RMC sentences of one moment.</summary>
    public string Sentences(DateTime utc)
    {
        string time = utc.ToString("HHmmss.ff", Inv), date = utc.ToString("ddMMyy", Inv);
        string lat = "", ns = "", lon = "", ew = "", alt = "";
        if (!NoFix)
        {
            lat = Angle(Latitude, 2); ns = Latitude < 0 ? "S" : "N";
            lon = Angle(Longitude, 3); ew = Longitude < 0 ? "W" : "E";
            alt = Altitude.ToString("0.0", Inv);
        }
        var gga = $"GPGGA,{time},{lat},{ns},{lon},{ew},{(NoFix ? 0 : 1)},{(NoFix ? "00" : "08")},0.9,{alt},M,-32.5,M,,";
        var rmc = $"GPRMC,{time},{(NoFix ? "V" : "A")},{lat},{ns},{lon},{ew}," +
                  $"{(Speed * KnotsPerMetrePerSecond).ToString("0.0", Inv)},{Course.ToString("0.0", Inv)},{date},,,{(NoFix ? "N" : "A")}";
        return Frame(gga) + Frame(rmc);
    }

    void Send(DateTime utc) => line.Write(Sentences(utc));

    /// <summary>"$" body "*" checksum (XOR of the body's bytes) CR LF.</summary>
    public static string Frame(string body) =>
        "$" + body + "*" + body.Aggregate(0, (sum, c) => sum ^ c).ToString("X2") + "\r\n";

    /// <summary>ddmm.mmmm (or dddmm.mmmm) of the absolute value.</summary>
    static string Angle(double degrees, int degreeDigits)
    {
        double abs = Math.Abs(degrees), whole = Math.Floor(abs);
        return whole.ToString(new string('0', degreeDigits), Inv) + ((abs - whole) * 60).ToString("00.0000", Inv);
    }

    static int Main(string[] args)
    {
        var rest = args.ToList();
        string Take(string name)
        {
            int i = rest.IndexOf(name), dash = rest.IndexOf("--");
            if (i < 0 || (dash >= 0 && i > dash)) return null;
            var value = rest[i + 1];
            rest.RemoveRange(i, 2);
            return value;
        }
        var at = Take("--at");
        var speed = Take("--speed");
        var course = Take("--course");
        var period = Take("--period");
        int nofix = rest.IndexOf("--nofix");
        bool noFix = nofix >= 0 && (rest.IndexOf("--") < 0 || nofix < rest.IndexOf("--"));
        if (noFix) rest.RemoveAt(nofix);
        return SerialLine.Serve(rest.ToArray(), line =>
        {
            var gps = new GPSReceiver(line) { NoFix = noFix };
            if (at != null)
            {
                var p = at.Split(',').Select(s => double.Parse(s, Inv)).ToArray();
                gps.Latitude = p[0]; gps.Longitude = p[1];
                if (p.Length > 2) gps.Altitude = p[2];
            }
            if (speed != null) gps.Speed = double.Parse(speed, Inv);
            if (course != null) gps.Course = double.Parse(course, Inv);
            if (period != null) gps.PeriodMs = int.Parse(period, Inv);
            gps.Start();
        });
    }
}
