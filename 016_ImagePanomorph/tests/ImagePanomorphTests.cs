/*
 * Xunit tests drive ImagePanomorph with synthetic frames whose four quadrants have distinct
 * colours, so the centre pixel of LastImage shows which part of the lens image a view points at.
 * They check absolute and relative pan/tilt/zoom, zoom clamping, new frames dewarped at the kept
 * view, bitmap frames with padded rows, and frames of another size being ignored.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using Xunit;

namespace ImagePanomorph.Tests
{
    public class ImagePanomorphTests
    {
        static readonly Color Red = Color.FromArgb(255, 0, 0), Green = Color.FromArgb(0, 255, 0),
            Blue = Color.FromArgb(0, 0, 255), White = Color.FromArgb(255, 255, 255);

        // A 24-bit frame (rows packed, B G R) whose lens image has one colour per quadrant:
        // top-left, top-right, bottom-left, bottom-right.
        static byte[] Quadrants(int w, int h, params Color[] c)
        {
            byte[] data = new byte[w * h * 3];
            for (int y = 0; y < h; y++)
                for (int x = 0; x < w; x++)
                {
                    // The upper or lower half picks 0 or 2, and the left or right half adds 0 or
                    // 1; for example, x = 40, y = 30 in a 64 x 48 frame gives 2 + 1 = 3, the
                    // fourth colour.
                    Color q = c[(y < h / 2 ? 0 : 2) + (x < w / 2 ? 0 : 1)];
                    int i = (y * w + x) * 3;
                    // Bytes go blue, green, red, the layout of a 24-bit frame.
                    data[i] = q.B; data[i + 1] = q.G; data[i + 2] = q.R;
                }
            return data;
        }

        static Color Centre(ImagePanomorph p)
        {
            return p.LastImage.GetPixel(p.Width / 2, p.Height / 2);
        }

        static void Same(Color expected, Color actual)
        {
            // ToArgb compares only the packed colour values, so GetPixel's result matches these
            // FromArgb colours regardless of Color's other state.
            Assert.Equal(expected.ToArgb(), actual.ToArgb());
        }

        [Fact]
        public void AbsoluteViewLooksWherePanAndTiltPoint()
        {
            using (var p = new ImagePanomorph(Quadrants(64, 48, Red, Green, Blue, White), 64, 48, 0f, 0f, ImagePanomorph.DefaultZoom))
            {
                // The test expects positive pan and tilt to centre the view in the top-right
                // quadrant (Green), and negative ones in the bottom-left quadrant (Blue).
                p.UpdatePanTiltZoom(45f, 30f, 60f);
                Assert.Equal(new[] { 45f, 30f, 60f }, new[] { p.Pan, p.Tilt, p.Zoom });
                Same(Green, Centre(p));
                p.UpdatePanTiltZoom(-45f, -30f, 60f);
                Same(Blue, Centre(p));
            }
        }

        [Fact]
        public void RelativeMovesAddToTheCurrentViewWithoutZoomClamp()
        {
            using (var p = new ImagePanomorph(Quadrants(64, 48, Red, Green, Blue, White), 64, 48, 0f, 0f, 90f))
            {
                // The two steps sum to pan -60, tilt 40 and zoom 30, landing top-left (Red); zoom
                // 30 is below the 40 that absolute views clamp to, so relative moves skip the
                // clamp.
                p.UpdatePanTiltZoomRelative(-30f, 20f, -30f);
                p.UpdatePanTiltZoomRelative(-30f, 20f, -30f);
                Assert.Equal(new[] { -60f, 40f, 30f }, new[] { p.Pan, p.Tilt, p.Zoom });
                Same(Red, Centre(p));
            }
        }

        [Fact]
        public void NewFrameIsDewarpedAtTheCurrentView()
        {
            using (var p = new ImagePanomorph(Quadrants(64, 48, Red, Green, Blue, White), 64, 48, 0f, 0f, ImagePanomorph.DefaultZoom))
            {
                p.UpdatePanTiltZoom(45f, -30f, 60f);
                Same(White, Centre(p));
                // The new frame swaps the colours around, and the unchanged view at 45, -30 now
                // shows Red where White was, so the frame is dewarped at the stored view.
                p.UpdateImage(Quadrants(64, 48, White, Blue, Green, Red), p.Pan, p.Tilt, p.Zoom);
                Same(Red, Centre(p));
                Assert.Equal(new[] { 45f, -30f, 60f }, new[] { p.Pan, p.Tilt, p.Zoom });
            }
        }

        [Fact]
        public void ZoomIsClampedOnAbsoluteViews()
        {
            using (var p = new ImagePanomorph(Quadrants(64, 48, Red, Green, Blue, White), 64, 48, 0f, 0f, 200f))
            {
                // Zoom 200 becomes 180 at construction, 10 becomes 40 in UpdatePanTiltZoom, and
                // 500 becomes 180 in UpdateImage, so the test expects zoom kept within 40 to 180.
                Assert.Equal(180f, p.Zoom);
                p.UpdatePanTiltZoom(0f, 0f, 10f);
                Assert.Equal(40f, p.Zoom);
                p.UpdateImage(Quadrants(64, 48, Red, Green, Blue, White), 0f, 0f, 500f);
                Assert.Equal(180f, p.Zoom);
            }
        }

        [Fact]
        public void BitmapFrameOfOddWidthKeepsItsRowsAndStaysTheCallers()
        {
            // 101 * 3 bytes is no multiple of 4, so the bitmap's rows are padded.
            var frame = new Bitmap(101, 75, PixelFormat.Format24bppRgb);
            using (Graphics g = Graphics.FromImage(frame))
            {
                g.Clear(Blue);
                g.FillRectangle(new SolidBrush(Red), 0, 0, 50, 75);
            }
            // This constructor takes its size from the bitmap, here 101 x 75.
            using (var p = new ImagePanomorph(frame, 0f, 0f, 90f))
            {
                p.UpdateImage(frame, 0f, 0f, 90f);
                // The width check shows the caller's bitmap is left at its own size after being
                // used as a frame.
                Assert.Equal(101, frame.Width);
                foreach (int y in new[] { 2, 37, 72 })
                {
                    // Red at x 35 and Blue at x 65 on top, middle and bottom rows show the padding
                    // bytes were not read as pixels, which would shift the colour boundary from
                    // row to row.
                    Same(Red, p.LastImage.GetPixel(35, y));
                    Same(Blue, p.LastImage.GetPixel(65, y));
                }
            }
        }

        [Fact]
        public void FrameOfAnotherSizeIsDropped()
        {
            using (var p = new ImagePanomorph(Quadrants(64, 48, Red, Green, Blue, White), 64, 48, 0f, 0f, 90f))
            {
                var other = new Bitmap(32, 24, PixelFormat.Format24bppRgb);
                using (Graphics g = Graphics.FromImage(other)) g.Clear(Green);
                // The 32 x 24 green frame is ignored: Red top-left and White bottom-right remain
                // from the first frame.
                p.UpdateImage(other, 0f, 0f, 90f);
                Same(Red, p.LastImage.GetPixel(10, 10));
                Same(White, p.LastImage.GetPixel(54, 38));
            }
        }
    }
}
