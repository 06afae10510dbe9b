// Stand-in for TORLATIX.Core.clsGammaCorrector: gamma and contrast correction of an image in place.
// out = 255 * (in/255)^(1/gamma) for gamma; out = 128 + (in - 128) * contrast for contrast.
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace TORLATIX.Core
{
    public class clsGammaCorrector
    {
        public void Correct(Image img, float gammaExp) { Apply(img, gammaExp, 1f); }

        public void CorrectContrast(Image img, float contrast) { Apply(img, 1f, contrast); }

        public void CorrectGammaAndContrast(Image img, float gammaExp, float contrast) { Apply(img, gammaExp, contrast); }

        private static void Apply(Image img, float gammaExp, float contrast)
        {
            Bitmap bmp = img as Bitmap;
            if (bmp == null) return;
            byte[] lut = new byte[256];
            for (int i = 0; i < 256; i++)
            {
                double v = 255.0 * Math.Pow(i / 255.0, 1.0 / gammaExp);
                v = 128.0 + (v - 128.0) * contrast;
                lut[i] = (byte)Math.Max(0, Math.Min(255, Math.Round(v)));
            }
            Rectangle r = new Rectangle(0, 0, bmp.Width, bmp.Height);
            BitmapData bd = bmp.LockBits(r, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
            byte[] buf = new byte[bd.Stride * bd.Height];
            System.Runtime.InteropServices.Marshal.Copy(bd.Scan0, buf, 0, buf.Length);
            for (int y = 0; y < bd.Height; y++)
                for (int x = 0; x < bd.Width; x++)
                {
                    int p = y * bd.Stride + 4 * x;
                    buf[p] = lut[buf[p]]; buf[p + 1] = lut[buf[p + 1]]; buf[p + 2] = lut[buf[p + 2]];
                }
            System.Runtime.InteropServices.Marshal.Copy(buf, 0, bd.Scan0, buf.Length);
            bmp.UnlockBits(bd);
        }
    }
}
