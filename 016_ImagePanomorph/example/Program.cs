// Example: does what a video player's frame callback does with ImagePanomorph. It makes a
// panomorph frame (a room whose walls carry a grid, seen through a 180-degree lens whose image fills
// the frame's inscribed ellipse), dewarps it at several pan/tilt/zoom values, absolute and
// relative, hands on a new frame, and saves LastImage each time as PNG into the given folder.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace ImagePanomorphExample
{
    static class Program
    {
        static int Main(string[] args)
        {
            string dir = args.Length > 0 ? args[0] : "panomorph-out";
            Directory.CreateDirectory(dir);
            const int w = 640, h = 480;
            byte[] frame = MakeFrame(w, h, false);
            Save(ToBitmap(frame, w, h), Path.Combine(dir, "frame.png"));

            using (var pano = new ImagePanomorph.ImagePanomorph(frame, w, h, 0f, 0f, ImagePanomorph.ImagePanomorph.DefaultZoom))
            {
                Save(pano, dir, "default");
                pano.UpdatePanTiltZoom(0f, 0f, 90f); Save(pano, dir, "abs");
                pano.UpdatePanTiltZoom(45f, 0f, 90f); Save(pano, dir, "abs");
                pano.UpdatePanTiltZoom(0f, 45f, 60f); Save(pano, dir, "abs");
                pano.UpdatePanTiltZoom(-30f, -20f, 10f); Save(pano, dir, "abs");
                pano.UpdatePanTiltZoomRelative(20f, 10f, 50f); Save(pano, dir, "rel");
                pano.UpdatePanTiltZoomRelative(20f, 10f, 0f); Save(pano, dir, "rel");
                // A new frame (colours swapped) at the current view, as each video frame comes in.
                pano.UpdateImage(MakeFrame(w, h, true), pano.Pan, pano.Tilt, pano.Zoom); Save(pano, dir, "newframe");
                // A frame of another size is dropped: the view stays as it was.
                pano.UpdateImage(ToBitmap(MakeFrame(320, 240, false), 320, 240)); Save(pano, dir, "otherframe");
            }
            return 0;
        }

        static void Save(ImagePanomorph.ImagePanomorph pano, string dir, string kind)
        {
            string name = string.Format("{0}_p{1:0.#}_t{2:0.#}_z{3:0.#}.png", kind, pano.Pan, pano.Tilt, pano.Zoom);
            Save(pano.LastImage, Path.Combine(dir, name));
        }

        static void Save(Bitmap bmp, string path)
        {
            bmp.Save(path, ImageFormat.Png);
            Console.WriteLine(path);
        }

        // 24-bit frame, rows packed, B G R: each ray of the lens meets a wall of a cube room.
        static byte[] MakeFrame(int w, int h, bool swapped)
        {
            byte[][] wall = { new byte[] { 60, 60, 200 }, new byte[] { 60, 200, 60 }, new byte[] { 200, 60, 60 },
                              new byte[] { 60, 200, 200 }, new byte[] { 200, 60, 200 }, new byte[] { 200, 200, 60 } };
            byte[] data = new byte[w * h * 3];
            for (int y = 0; y < h; y++)
                for (int x = 0; x < w; x++)
                {
                    double ex = (x + 0.5 - w / 2.0) / (w / 2.0), ey = (y + 0.5 - h / 2.0) / (h / 2.0);
                    double r = Math.Sqrt(ex * ex + ey * ey);
                    if (r > 1) continue;
                    double theta = r * Math.PI / 2, phi = Math.Atan2(ey, ex);
                    double[] d = { Math.Sin(theta) * Math.Cos(phi), Math.Sin(theta) * Math.Sin(phi), Math.Cos(theta) };
                    int axis = 0;
                    for (int i = 1; i < 3; i++) if (Math.Abs(d[i]) > Math.Abs(d[axis])) axis = i;
                    double a = d[(axis + 1) % 3] / Math.Abs(d[axis]), b = d[(axis + 2) % 3] / Math.Abs(d[axis]);
                    bool line = Math.Abs(a * 4 - Math.Round(a * 4)) < 0.06 || Math.Abs(b * 4 - Math.Round(b * 4)) < 0.06;
                    byte[] c = wall[(axis * 2 + (d[axis] > 0 ? 0 : 1) + (swapped ? 3 : 0)) % 6];
                    for (int k = 0; k < 3; k++) data[(y * w + x) * 3 + k] = line ? (byte)255 : c[k];
                }
            return data;
        }

        static Bitmap ToBitmap(byte[] data, int w, int h)
        {
            var bmp = new Bitmap(w, h, PixelFormat.Format24bppRgb);
            BitmapData bd = bmp.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
            for (int y = 0; y < h; y++)
                System.Runtime.InteropServices.Marshal.Copy(data, y * w * 3, bd.Scan0 + y * bd.Stride, w * 3);
            bmp.UnlockBits(bd);
            return bmp;
        }
    }
}
