/*
 * Tests the embedded viewer server through PanoramoViewer_bi, using PanoramoViewer_biInside to
 * build it. Each test uses the same handle for CreateUse, Show and FreeUse. Show takes a
 * comma-separated list of quoted values.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace TORLATIX.DrasaRia.Tests
{
    // The embedded viewer server, made through DllCreate, driven through PanoramoViewer_bi.
    public class PanoramoViewerTests
    {
        [Fact]
        public void ShowAtADistance_ThenPositionAndSnapshot()
        {
            using (Form frm = new Form { ClientSize = new Size(320, 240) })
            {
                frm.Show();
                // The form's window handle serves as the user handle, and Show places the viewer's
                // window inside that form.
                int user = frm.Handle.ToInt32();
                PanoramoViewer_bi viewer = new PanoramoViewer_biInside();
                Assert.True(viewer.CreateUse(user, ""));
                int hWnd = viewer.Show(user, true, "\"\",\"film.ipf\",\"12.345\",\"2\",\"30\",\"5\",\"80\"");
                Assert.Same(frm, Control.FromHandle(new IntPtr(hWnd)).Parent);
                // GetPosition returns the last five values given to Show joined by ';', so
                // "12.345","2","30","5","80" becomes "12.345;2;30;5;80".
                Assert.Equal("12.345;2;30;5;80", viewer.GetPosition());
                string bmp = Path.Combine(Path.GetTempPath(), "DrasaRiaTest_" + Guid.NewGuid().ToString("N") + ".bmp");
                // The picture saved is expected to match the form's 320 x 240 client area.
                Assert.True(viewer.DigPicture("", bmp, ""));
                using (Image img = Image.FromFile(bmp))
                    Assert.Equal(new Size(320, 240), img.Size);
                File.Delete(bmp);
                viewer.FreeUse(user);
            }
        }

        [Fact]
        public void ByReferenceArguments_ComeBackFromTheServer()
        {
            PanoramoViewer_bi viewer = new PanoramoViewer_biInside();
            viewer.CreateUse(1, "");
            // The window is hidden here, but MeasureEx and GetFilmParams still work and write
            // their by-reference results back through the array copying in PanoramoViewer_biClass.
            viewer.Show(1, false, "\"\",\"f.ipf\",\"3.048\",\"0\",\"0\",\"0\",\"90\"");
            double value = 0;
            int exit = -1;
            viewer.MeasureEx(0, 1, ref value, ref exit, 0);
            Assert.Equal(10.0, value, 6);
            Assert.Equal(0, exit);
            string film = null;
            viewer.GetFilmParams(ref film);
            Assert.StartsWith("f.ipf;3.048;", film);
            viewer.FreeUse(1);
        }
    }
}
