/*
 * Tests for the AxPTClock wrapper, hosted on a real shown form so that its hosted control can be
 * drawn and inspected. Every test gets a new form and clock from the constructor, and Dispose
 * disposes the form after it. Lines are added through Add, and the tests read them back through
 * the wrapper's count or through the hosted control's Lines. Picture renders the hosted control to
 * a bitmap, and Coloured checks a small area of that bitmap for a colour, allowing some
 * difference.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using AxPTClockOCX;
using Xunit;

namespace AxPTIncidentOCX.Tests
{
    public class ClockTests : IDisposable
    {
        private readonly Form form = new Form();
        private readonly AxPTClock ctlInletOutletPosition = new AxPTClock();

        /// <summary>
        /// The size is set and the control added between BeginInit and EndInit, and the form is
        /// shown, all before any test calls into the clock.
        /// </summary>
        public ClockTests()
        {
            ((ISupportInitialize)ctlInletOutletPosition).BeginInit();
            ctlInletOutletPosition.Size = new Size(173, 173);
            form.Controls.Add(ctlInletOutletPosition);
            ((ISupportInitialize)ctlInletOutletPosition).EndInit();
            form.Show();
        }

        public void Dispose()
        {
            form.Dispose();
        }

        /// <summary>
        /// DataLineAdd takes every argument by reference, so the helper passes its own parameters,
        /// which lets tests pass literals.
        /// </summary>
        private void Add(int position, string label, bool outlet)
        {
            ctlInletOutletPosition.DataLineAdd(ref position, ref label, ref outlet);
        }

        private Bitmap Picture()
        {
            // The pixels come from the control that GetOcx returns, not from the wrapper, so
            // width, height and drawing are all that control's.
            Control clock = (Control)ctlInletOutletPosition.GetOcx();
            Bitmap picture = new Bitmap(clock.Width, clock.Height);
            clock.DrawToBitmap(picture, new Rectangle(Point.Empty, clock.Size));
            return picture;
        }

        /// <summary>
        /// Checks the 5 x 5 block around (x, y), 25 pixels, and matches when each channel differs
        /// by less than 60, so (0,0,255) matches a pixel of (30,40,210). Callers keep x and y at
        /// least 2 pixels inside the bitmap, because GetPixel throws outside it.
        /// </summary>
        private static bool Coloured(Bitmap picture, int x, int y, Color color)
        {
            for (int dx = -2; dx <= 2; dx++)
                for (int dy = -2; dy <= 2; dy++)
                {
                    Color c = picture.GetPixel(x + dx, y + dy);
                    if (Math.Abs(c.R - color.R) < 60 && Math.Abs(c.G - color.G) < 60 && Math.Abs(c.B - color.B) < 60) return true;
                }
            return false;
        }

        [Fact]
        public void DrawsTheInletAndOutletLinesOfAManholeAndClearsThem()
        {
            // RalnoVo.ListsAndUI.vb SetInletOutletList: clear, add a line a pipe, refresh.
            ctlInletOutletPosition.Clear();
            ctlInletOutletPosition.DataLineClear();
            Add(3, "A", true);
            Add(9, "B", false);
            ctlInletOutletPosition.Refresh();
            Assert.Equal(2, ctlInletOutletPosition.DataLineCount());

            Control clock = (Control)ctlInletOutletPosition.GetOcx();
            // For a 173 x 173 clock: cx = cy = 86 and r = (173 - 8) / 2 = 82, so each sample point
            // lies r / 3 = 27 pixels from the centre.
            int cx = clock.Width / 2, cy = clock.Height / 2, r = (Math.Min(clock.Width, clock.Height) - 8) / 2;
            using (Bitmap picture = Picture())
            {
                // 3 o'clock is to the right of the centre (an outlet, blue), 9 o'clock to the left (an inlet, green).
                Assert.True(Coloured(picture, cx + r / 3, cy, Color.Blue));
                Assert.True(Coloured(picture, cx - r / 3, cy, Color.Green));
                // No line was added at 12 o'clock, so neither colour may show up above the centre.
                Assert.False(Coloured(picture, cx, cy - r / 3, Color.Blue) || Coloured(picture, cx, cy - r / 3, Color.Green));
            }

            ctlInletOutletPosition.DataLineClear();
            ctlInletOutletPosition.Refresh();
            Assert.Equal(0, ctlInletOutletPosition.DataLineCount());
            // After DataLineClear and Refresh, the pixel that showed the 3 o'clock outlet must no
            // longer be blue.
            using (Bitmap picture = Picture()) Assert.False(Coloured(picture, cx + r / 3, cy, Color.Blue));
        }

        [Fact]
        public void APositionIsAnHourFromOneToTwelveAndALineIsFoundByLabelOrNumber()
        {
            // Hours outside 1 to 12 are rejected, and both ends, 12 and 1, are accepted below.
            Assert.Throws<ArgumentOutOfRangeException>(() => Add(0, "A", true));
            Assert.Throws<ArgumentOutOfRangeException>(() => Add(13, "A", true));
            Add(12, "A", true);
            Add(6, "B", false);
            Add(1, "C", false);
            Assert.Equal(3, ctlInletOutletPosition.DataLineCount());

            // A label key matches whatever its case, so "b" removes "B". That leaves A and C, and
            // the number 2 then removes C, the second line, so a number counts from 1.
            object key = "b";
            ctlInletOutletPosition.DataLineRemove(ref key);
            key = 2;
            ctlInletOutletPosition.DataLineRemove(ref key);
            var lines = ((PTClockOCX.PTClockControl)ctlInletOutletPosition.GetOcx()).Lines;
            Assert.Equal("A", Assert.Single(lines).get_Label());
            key = "Z";
            // A label that matches no line throws, and does not quietly do nothing.
            Assert.Throws<ArgumentException>(() => ctlInletOutletPosition.DataLineRemove(ref key));
        }
    }
}
