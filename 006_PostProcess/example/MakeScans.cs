// Makes a folder of side-scan bands for PostProcess: SA_<position mm>.jpg, each 400 x 800 pixels cut
// from one long unrolled pipe wall (textured, with a dark water band round 6 o'clock = row 0),
// 360 pixels apart (so neighbours overlap by 40 pixels) at 1 pixel per mm, each turned a few rows
// further round the pipe; and a sibling FRONTVIEW folder with FV_<position mm>_... pictures.
// Usage: mono MakeScans.exe <folder>/SCANS [count]
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

static class MakeScans
{
    const int W = 400, H = 800, Step = 360;

    static void Main(string[] args)
    {
        string dir = args[0];
        int count = args.Length > 1 ? int.Parse(args[1]) : 6;
        Directory.CreateDirectory(dir);
        string fv = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(dir)), "FRONTVIEW");
        Directory.CreateDirectory(fv);
        Random rnd = new Random(7);
        int len = Step * (count - 1) + W;
        using (Bitmap wall = new Bitmap(len, H))
        {
            using (Graphics g = Graphics.FromImage(wall))
            {
                g.Clear(Color.FromArgb(150, 120, 90));
                for (int i = 0; i < len * H / 40; i++)
                {
                    int s = rnd.Next(2, 10);
                    using (Brush b = new SolidBrush(Color.FromArgb(rnd.Next(40, 256), rnd.Next(40, 220), rnd.Next(30, 200))))
                        g.FillEllipse(b, rnd.Next(-5, len), rnd.Next(-5, H), s, s);
                }
                using (Brush water = new SolidBrush(Color.FromArgb(20, 30, 45)))
                {
                    g.FillRectangle(water, 0, 0, len, 101); // rows -100..100 round row 0
                    g.FillRectangle(water, 0, H - 100, len, 100);
                }
            }
            for (int i = 0; i < count; i++)
            {
                int roll = 2 * i; // the camera turns 2 rows further round the pipe per band
                using (Bitmap band = new Bitmap(W, H))
                {
                    for (int y = 0; y < H; y++)
                        for (int x = 0; x < W; x++)
                            band.SetPixel(x, (y + roll) % H, wall.GetPixel(i * Step + x, y));
                    band.Save(Path.Combine(dir, string.Format("SA_{0:D6}.jpg", i * Step)), ImageFormat.Jpeg);
                }
            }
        }
        string[] fvNames = { "FV_000100_01_02_03.jpg", "FV_000500_01_02_03_000.jpg", "FV_000900_01_02_03_000_x.jpg" };
        foreach (string n in fvNames)
            using (Bitmap b = new Bitmap(64, 48))
            {
                using (Graphics g = Graphics.FromImage(b)) g.Clear(Color.Gray);
                b.Save(Path.Combine(fv, n), ImageFormat.Jpeg);
            }
        Console.WriteLine("made " + count + " scans in " + dir + " and " + fvNames.Length + " front views in " + fv);
    }
}
