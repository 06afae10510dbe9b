// Stand-in for clsBMP of the scan-side library: a 24-bit image held as three byte channels per pixel
// (R,G,B, or Y,U,V after RGBtoYUV), with the operations the side-scan stitching uses. Paths go
// through managed file streams, so Mono's MONO_IOMAP applies to them.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;

/// <summary>An image of three byte channels; channel 0 is the brightness once in YUV.</summary>
public class clsBMP
{
    private int m_width;
    private int m_height;
    private byte[] m_data;

    public int width { get { return m_width; } }
    public int height { get { return m_height; } }

    #region constructors

    /// <summary>Loads an image file (RGB).</summary>
    public clsBMP(string path)
    {
        using (Bitmap bmp = LoadBitmapFromFile(path))
        {
            FromBitmap(bmp);
        }
    }

    public clsBMP(clsBMP src)
    {
        m_width = src.m_width;
        m_height = src.m_height;
        m_data = (byte[])src.m_data.Clone();
    }

    /// <summary>A copy of the region of src; parts outside src stay black.</summary>
    public clsBMP(clsBMP src, Rectangle region) : this(region.Width, region.Height)
    {
        for (int y = 0; y < m_height; y++)
        {
            int sy = region.Y + y;
            if (sy < 0 || sy >= src.m_height) continue;
            for (int x = 0; x < m_width; x++)
            {
                int sx = region.X + x;
                if (sx < 0 || sx >= src.m_width) continue;
                int d = 3 * (y * m_width + x), s = 3 * (sy * src.m_width + sx);
                m_data[d] = src.m_data[s]; m_data[d + 1] = src.m_data[s + 1]; m_data[d + 2] = src.m_data[s + 2];
            }
        }
    }

    /// <summary>A black image.</summary>
    public clsBMP(int width, int height)
    {
        m_width = Math.Max(0, width);
        m_height = Math.Max(0, height);
        m_data = new byte[3 * m_width * m_height];
    }

    #endregion

    #region files

    /// <summary>Reads an image file into a bitmap that does not keep the file open.</summary>
    public static Bitmap LoadBitmapFromFile(string path)
    {
        using (MemoryStream ms = new MemoryStream(File.ReadAllBytes(path)))
        using (Image img = Image.FromStream(ms))
        {
            return new Bitmap(img);
        }
    }

    /// <summary>Saves the image (RGB) as JPEG with the quality 0..100.</summary>
    public void SaveJPG(string path, int quality)
    {
        using (Bitmap bmp = ToBitmap())
        using (FileStream fs = new FileStream(path, FileMode.Create, FileAccess.Write))
        {
            ImageCodecInfo codec = null;
            foreach (ImageCodecInfo c in ImageCodecInfo.GetImageEncoders())
                if (c.FormatID == ImageFormat.Jpeg.Guid) codec = c;
            EncoderParameters ep = new EncoderParameters(1);
            ep.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)clsMath.Clamp(quality, 0, 100));
            bmp.Save(fs, codec, ep);
        }
    }

    private void FromBitmap(Bitmap bmp)
    {
        m_width = bmp.Width;
        m_height = bmp.Height;
        m_data = new byte[3 * m_width * m_height];
        BitmapData bd = bmp.LockBits(new Rectangle(0, 0, m_width, m_height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
        byte[] row = new byte[bd.Stride];
        for (int y = 0; y < m_height; y++)
        {
            Marshal.Copy(new IntPtr(bd.Scan0.ToInt64() + (long)y * bd.Stride), row, 0, bd.Stride);
            for (int x = 0; x < m_width; x++)
            {
                int d = 3 * (y * m_width + x);
                m_data[d] = row[3 * x + 2]; m_data[d + 1] = row[3 * x + 1]; m_data[d + 2] = row[3 * x];
            }
        }
        bmp.UnlockBits(bd);
    }

    /// <summary>The image as a 24-bit bitmap, channel 0 as red.</summary>
    public Bitmap ToBitmap()
    {
        Bitmap bmp = new Bitmap(Math.Max(1, m_width), Math.Max(1, m_height), PixelFormat.Format24bppRgb);
        BitmapData bd = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
        byte[] row = new byte[bd.Stride];
        for (int y = 0; y < m_height; y++)
        {
            for (int x = 0; x < m_width; x++)
            {
                int s = 3 * (y * m_width + x);
                row[3 * x + 2] = m_data[s]; row[3 * x + 1] = m_data[s + 1]; row[3 * x] = m_data[s + 2];
            }
            Marshal.Copy(row, 0, new IntPtr(bd.Scan0.ToInt64() + (long)y * bd.Stride), bd.Stride);
        }
        bmp.UnlockBits(bd);
        return bmp;
    }

    #endregion

    #region colour

    /// <summary>RGB to YUV (full-range BT.601, U and V around 128).</summary>
    public void RGBtoYUV()
    {
        for (int p = 0; p < m_data.Length; p += 3)
        {
            double r = m_data[p], g = m_data[p + 1], b = m_data[p + 2];
            m_data[p] = ToByte(0.299 * r + 0.587 * g + 0.114 * b);
            m_data[p + 1] = ToByte(-0.168736 * r - 0.331264 * g + 0.5 * b + 128);
            m_data[p + 2] = ToByte(0.5 * r - 0.418688 * g - 0.081312 * b + 128);
        }
    }

    /// <summary>YUV back to RGB.</summary>
    public void YUVtoRGB()
    {
        for (int p = 0; p < m_data.Length; p += 3)
        {
            double yy = m_data[p], u = m_data[p + 1] - 128.0, v = m_data[p + 2] - 128.0;
            m_data[p] = ToByte(yy + 1.402 * v);
            m_data[p + 1] = ToByte(yy - 0.344136 * u - 0.714136 * v);
            m_data[p + 2] = ToByte(yy + 1.772 * u);
        }
    }

    private static byte ToByte(double v)
    {
        return v <= 0 ? (byte)0 : (v >= 255 ? (byte)255 : (byte)(v + 0.5));
    }

    /// <summary>The three channels of every pixel as [row, column, channel].</summary>
    public float[,,] GetBrightness()
    {
        float[,,] b = new float[m_height, m_width, 3];
        for (int y = 0; y < m_height; y++)
            for (int x = 0; x < m_width; x++)
                for (int i = 0; i < 3; i++)
                    b[y, x, i] = m_data[3 * (y * m_width + x) + i];
        return b;
    }

    /// <summary>Adds [row, column, channel] to the pixels, limited to 0..255.</summary>
    public void ChangeBrightness(float[,,] diff)
    {
        int h = Math.Min(m_height, diff.GetLength(0)), w = Math.Min(m_width, diff.GetLength(1));
        for (int y = 0; y < h; y++)
            for (int x = 0; x < w; x++)
                for (int i = 0; i < 3; i++)
                {
                    int p = 3 * (y * m_width + x) + i;
                    m_data[p] = ToByte(m_data[p] + diff[y, x, i]);
                }
    }

    /// <summary>
    /// Mean of each channel in areaThis of this image minus the mean in areaOther of the other image.
    /// Rows wrap round (a side scan is a closed ring), columns are cut at the edges.
    /// </summary>
    public float[] GetBrightnessDiff(clsBMP other, Rectangle areaThis, Rectangle areaOther)
    {
        float[] a = Mean(areaThis), b = other.Mean(areaOther);
        return new float[] { a[0] - b[0], a[1] - b[1], a[2] - b[2] };
    }

    private float[] Mean(Rectangle area)
    {
        double[] sum = new double[3];
        int n = 0;
        for (int yy = area.Y; yy < area.Bottom; yy++)
        {
            int y = ((yy % m_height) + m_height) % m_height;
            for (int x = Math.Max(0, area.X); x < Math.Min(m_width, area.Right); x++)
            {
                int p = 3 * (y * m_width + x);
                sum[0] += m_data[p]; sum[1] += m_data[p + 1]; sum[2] += m_data[p + 2];
                n++;
            }
        }
        if (n == 0) return new float[3];
        return new float[] { (float)(sum[0] / n), (float)(sum[1] / n), (float)(sum[2] / n) };
    }

    #endregion

    #region copy and resize

    /// <summary>Copies src into this image at (0,0), cut to this image.</summary>
    public void FillImage(clsBMP src)
    {
        FillImage(src, new Rectangle(0, 0, src.m_width, src.m_height));
    }

    /// <summary>Copies the region of src into this image at (0,0), cut to both images.</summary>
    public void FillImage(clsBMP src, Rectangle region)
    {
        int w = Math.Min(region.Width, Math.Min(m_width, src.m_width - region.X));
        int h = Math.Min(region.Height, Math.Min(m_height, src.m_height - region.Y));
        for (int y = 0; y < h; y++)
            if (w > 0) Buffer.BlockCopy(src.m_data, 3 * ((region.Y + y) * src.m_width + region.X), m_data, 3 * y * m_width, 3 * w);
    }

    /// <summary>Copies a region of this image to another place in it (the region may overlap its target).</summary>
    public void CopyRegion(Rectangle region, Point dest)
    {
        clsBMP part = new clsBMP(this, region);
        for (int y = 0; y < part.m_height; y++)
        {
            int ty = dest.Y + y;
            if (ty < 0 || ty >= m_height) continue;
            for (int x = 0; x < part.m_width; x++)
            {
                int tx = dest.X + x;
                if (tx < 0 || tx >= m_width) continue;
                int d = 3 * (ty * m_width + tx), s = 3 * (y * part.m_width + x);
                m_data[d] = part.m_data[s]; m_data[d + 1] = part.m_data[s + 1]; m_data[d + 2] = part.m_data[s + 2];
            }
        }
    }

    /// <summary>The region stretched or squeezed to destwidth columns (linear), height kept.</summary>
    public clsBMP ResizeBitmap(int destwidth, Rectangle region)
    {
        clsBMP dst = new clsBMP(Math.Max(1, destwidth), region.Height);
        double scale = (double)region.Width / dst.m_width;
        for (int x = 0; x < dst.m_width; x++)
        {
            double sx = region.X + (x + 0.5) * scale - 0.5;
            sx = Math.Max(region.X, Math.Min(region.Right - 1, sx));
            int x0 = clsMath.Clamp((int)Math.Floor(sx), 0, m_width - 1);
            int x1 = clsMath.Clamp(x0 + 1, 0, Math.Min(m_width, region.Right) - 1);
            double f = sx - Math.Floor(sx);
            for (int y = 0; y < dst.m_height; y++)
            {
                int sy = clsMath.Clamp(region.Y + y, 0, m_height - 1);
                int s0 = 3 * (sy * m_width + x0), s1 = 3 * (sy * m_width + x1), d = 3 * (y * dst.m_width + x);
                for (int i = 0; i < 3; i++)
                    dst.m_data[d + i] = ToByte(m_data[s0 + i] * (1 - f) + m_data[s1 + i] * f);
            }
        }
        return dst;
    }

    #endregion

    #region filters

    /// <summary>Sharpens with the 3x3 kernel (0 -1 0 / -1 5 -1 / 0 -1 0); the border stays.</summary>
    public void SharpenFilter()
    {
        byte[] src = (byte[])m_data.Clone();
        for (int y = 1; y < m_height - 1; y++)
            for (int x = 1; x < m_width - 1; x++)
                for (int i = 0; i < 3; i++)
                {
                    int p = 3 * (y * m_width + x) + i;
                    m_data[p] = ToByte(5 * src[p] - src[p - 3] - src[p + 3] - src[p - 3 * m_width] - src[p + 3 * m_width]);
                }
    }

    /// <summary>Median of the (2r+1)x(2r+1) neighbourhood for every pixel of the region.</summary>
    public void MedianFilter(int radius, Rectangle region)
    {
        byte[] src = (byte[])m_data.Clone();
        int n = (2 * radius + 1) * (2 * radius + 1);
        byte[] win = new byte[n];
        Rectangle r = Rectangle.Intersect(region, new Rectangle(0, 0, m_width, m_height));
        for (int y = r.Y; y < r.Bottom; y++)
            for (int x = r.X; x < r.Right; x++)
                for (int i = 0; i < 3; i++)
                {
                    int k = 0;
                    for (int dy = -radius; dy <= radius; dy++)
                        for (int dx = -radius; dx <= radius; dx++)
                        {
                            int sx = clsMath.Clamp(x + dx, 0, m_width - 1), sy = clsMath.Clamp(y + dy, 0, m_height - 1);
                            win[k++] = src[3 * (sy * m_width + sx) + i];
                        }
                    Array.Sort(win);
                    m_data[3 * (y * m_width + x) + i] = win[n / 2];
                }
    }

    /// <summary>
    /// Turns the region into an edge image: channel 0 becomes the gradient magnitude of channel 0
    /// (Sobel), kept only where it is a local maximum across the columns (horizontal) or across the
    /// rows (vertical); channels 1 and 2 become 128.
    /// </summary>
    public void NonMaxSuppression(Rectangle region, bool horizontal, bool vertical)
    {
        Rectangle r = Rectangle.Intersect(region, new Rectangle(0, 0, m_width, m_height));
        float[,] mag = new float[r.Height + 2, r.Width + 2];
        for (int y = r.Y - 1; y <= r.Bottom; y++)
            for (int x = r.X - 1; x <= r.Right; x++)
            {
                float gx = Y(x + 1, y - 1) + 2 * Y(x + 1, y) + Y(x + 1, y + 1) - Y(x - 1, y - 1) - 2 * Y(x - 1, y) - Y(x - 1, y + 1);
                float gy = Y(x - 1, y + 1) + 2 * Y(x, y + 1) + Y(x + 1, y + 1) - Y(x - 1, y - 1) - 2 * Y(x, y - 1) - Y(x + 1, y - 1);
                mag[y - r.Y + 1, x - r.X + 1] = (float)Math.Sqrt(gx * gx + gy * gy) / 4f;
            }
        for (int y = 0; y < r.Height; y++)
            for (int x = 0; x < r.Width; x++)
            {
                float m = mag[y + 1, x + 1];
                bool keep = !horizontal && !vertical;
                if (horizontal && m >= mag[y + 1, x] && m >= mag[y + 1, x + 2]) keep = true;
                if (vertical && m >= mag[y, x + 1] && m >= mag[y + 2, x + 1]) keep = true;
                int p = 3 * ((r.Y + y) * m_width + r.X + x);
                m_data[p] = keep ? ToByte(m) : (byte)0;
                m_data[p + 1] = 128; m_data[p + 2] = 128;
            }
    }

    private float Y(int x, int y)
    {
        x = clsMath.Clamp(x, 0, m_width - 1); y = clsMath.Clamp(y, 0, m_height - 1);
        return m_data[3 * (y * m_width + x)];
    }

    #endregion

    #region matching and stitching

    /// <summary>
    /// For every row y of rect (while the square fits in rect) stores in edgevalue[y] the edge
    /// strength of the square of templatesize rows starting at y and templatesize + 1 columns from
    /// rect.X: the sum of absolute brightness steps to the right and downwards.
    /// </summary>
    public void GetMostEdgeRectangle(ref float[] edgevalue, int templatesize, Rectangle rect)
    {
        int x0 = Math.Max(0, rect.X), x1 = Math.Min(Math.Min(rect.Right, rect.X + templatesize + 1), m_width - 1);
        for (int y = Math.Max(0, rect.Y); y + templatesize <= rect.Bottom && y < edgevalue.Length; y++)
        {
            float sum = 0;
            for (int yy = y; yy < y + templatesize && yy < m_height - 1; yy++)
                for (int x = x0; x < x1; x++)
                {
                    float c = Y(x, yy);
                    sum += Math.Abs(Y(x + 1, yy) - c) + Math.Abs(Y(x, yy + 1) - c);
                }
            edgevalue[y] = sum;
        }
    }

    /// <summary>
    /// Finds the template (channel 0) in the search area of this image by normalized cross-correlation.
    /// probability gets the best correlation (0..1); among equal scores the column nearest to the
    /// prediction (an offset from searcharea.X, -1 for none) wins. Returns the matched rectangle.
    /// </summary>
    public Rectangle FCorrelateFast(clsBMP template, Rectangle searcharea, ref float probability, int prediction)
    {
        int tw = template.m_width, th = template.m_height, n = tw * th;
        double tsum = 0, tsq = 0;
        for (int p = 0; p < template.m_data.Length; p += 3) { tsum += template.m_data[p]; tsq += template.m_data[p] * (double)template.m_data[p]; }
        double tvar = tsq - tsum * tsum / n;
        Rectangle sa = Rectangle.Intersect(searcharea, new Rectangle(0, 0, m_width, m_height));
        double best = double.MinValue; int bx = sa.X, by = sa.Y;
        for (int y = sa.Y; y + th <= sa.Bottom; y++)
            for (int x = sa.X; x + tw <= sa.Right; x++)
            {
                double s = 0, sq = 0, st = 0;
                for (int ty = 0; ty < th; ty++)
                {
                    int row = 3 * ((y + ty) * m_width + x), trow = 3 * ty * tw;
                    for (int tx = 0; tx < tw; tx++)
                    {
                        double v = m_data[row + 3 * tx], t = template.m_data[trow + 3 * tx];
                        s += v; sq += v * v; st += v * t;
                    }
                }
                double var = sq - s * s / n;
                double ncc = (var <= 0 || tvar <= 0) ? 0 : (st - s * tsum / n) / Math.Sqrt(var * tvar);
                bool nearer = prediction >= 0 && Math.Abs(x - sa.X - prediction) < Math.Abs(bx - sa.X - prediction);
                if (ncc > best + 1e-9 || (Math.Abs(ncc - best) <= 1e-9 && nearer)) { best = ncc; bx = x; by = y; }
            }
        probability = (float)Math.Max(0, best);
        return new Rectangle(bx, by, tw, th);
    }

    /// <summary>
    /// Stitches img2 onto this output image. The new image ends at actualwidth - overlap + img2.width,
    /// which is returned as the new filled width. translation[row, column] gives for each of its
    /// columns, which end at that right edge, the position in img2 to sample (bilinear, rows wrap
    /// round); positions left of img2 are skipped. With notranslation img2 is placed as it is. Over
    /// the overlap (actualwidth - overlap .. actualwidth) the new image is blended in linearly; left
    /// of it the old content stays.
    /// </summary>
    public int BlendImage(clsBMP img2, System.Drawing.PointF[,] translation, int overlap, bool notranslation, int actualwidth)
    {
        int w2 = img2.m_width, h2 = img2.m_height;
        int cols = notranslation ? w2 : translation.GetLength(1);
        int newEnd = actualwidth - overlap + w2;
        int start = newEnd - cols;
        int ovStart = actualwidth - overlap;
        for (int k = 0; k < Math.Min(m_height, h2); k++)
            for (int f = 0; f < cols; f++)
            {
                int c = start + f;
                if (c < 0 || c >= m_width || c < ovStart) continue;
                float sx = notranslation ? f : translation[k, f].X;
                float sy = notranslation ? k : translation[k, f].Y;
                if (sx < -0.5f || sx > w2 - 0.5f) continue;
                float alpha = c >= actualwidth ? 1f : (c - ovStart + 1) / (float)(actualwidth - ovStart + 1);
                sx = Math.Max(0, Math.Min(w2 - 1, sx));
                int x0 = (int)Math.Floor(sx), x1 = Math.Min(w2 - 1, x0 + 1);
                float fx = sx - x0;
                int y0 = (int)Math.Floor(sy);
                float fy = sy - y0;
                y0 = ((y0 % h2) + h2) % h2;
                int y1 = (y0 + 1) % h2;
                int d = 3 * (k * m_width + c);
                for (int i = 0; i < 3; i++)
                {
                    float v = (img2.m_data[3 * (y0 * w2 + x0) + i] * (1 - fx) + img2.m_data[3 * (y0 * w2 + x1) + i] * fx) * (1 - fy)
                            + (img2.m_data[3 * (y1 * w2 + x0) + i] * (1 - fx) + img2.m_data[3 * (y1 * w2 + x1) + i] * fx) * fy;
                    m_data[d + i] = ToByte(m_data[d + i] * (1 - alpha) + v * alpha);
                }
            }
        return newEnd;
    }

    /// <summary>
    /// Axial rotation: finds how far the water band (which lies symmetric round the row that the start
    /// hour gives, cAnalyserConsts.TIME2PIXEL) has turned. For each offset from lastOffset - searchRange
    /// to lastOffset + searchRange (nearest to lastOffset first) the mean brightness (channel 0) of the
    /// rows 1..halfWindow below that row is compared with the rows as far above it; the offset of the
    /// most symmetric profile is returned (rows, positive = further down; rows wrap round).
    /// </summary>
    public int calcShift2Center(int lastOffset, int searchRange, int halfWindow, int startangle)
    {
        double[] rowMean = new double[m_height];
        for (int y = 0; y < m_height; y++)
        {
            double s = 0;
            for (int x = 0; x < m_width; x++) s += m_data[3 * (y * m_width + x)];
            rowMean[y] = s / Math.Max(1, m_width);
        }
        int expected = (int)(cAnalyserConsts.TIME2PIXEL[((startangle % 12) + 12) % 12] * m_height);
        int best = lastOffset; double bestVal = double.MaxValue;
        for (int k = 0; k <= 2 * searchRange; k++)
        {
            int d = lastOffset + ((k % 2 == 1) ? -(k + 1) / 2 : k / 2);
            int c = expected + d;
            double s = 0;
            for (int j = 1; j <= halfWindow; j++)
                s += Math.Abs(rowMean[(((c + j) % m_height) + m_height) % m_height] - rowMean[(((c - j) % m_height) + m_height) % m_height]);
            if (s < bestVal) { bestVal = s; best = d; }
        }
        return best;
    }

    /// <summary>
    /// Rolls the rows round by offset (as found by calcShift2Center): row y becomes the former row
    /// y + offset, so what lay offset rows off the start hour's row comes to lie on it.
    /// </summary>
    public void Shift(int offset, int startangle)
    {
        if (m_height == 0) return;
        byte[] src = (byte[])m_data.Clone();
        int stride = 3 * m_width;
        for (int y = 0; y < m_height; y++)
        {
            int sy = (((y + offset) % m_height) + m_height) % m_height;
            Buffer.BlockCopy(src, sy * stride, m_data, y * stride, stride);
        }
    }

    #endregion
}
