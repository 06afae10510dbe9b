// Stands in for the OLE picture object (OleCreatePictureIndirect, stdole.IPictureDisp) that ActiveX
// controls and their hosts exchange: wraps a System.Drawing.Image. No GDI handles under Mono.
using System;
using System.Drawing;

namespace AxHosting
{
    public class OlePicture : stdole.IPictureDisp
    {
        private readonly Image image;

        public OlePicture(Image image) { this.image = image; }

        public Image Image { get { return image; } }

        public static object FromImage(Image image) { return image == null ? null : new OlePicture(image); }

        public static Image ToImage(object picture)
        {
            OlePicture own = picture as OlePicture;
            return own == null ? null : own.image;
        }

        public int Handle { get { return 0; } }
        public int hPal { get { return 0; } set { } }
        public short Type { get { return 1; } }
        // OLE picture sizes are in HIMETRIC (0.01 mm).
        public int Width { get { return (int)(image.Width * 2540L / 96); } }
        public int Height { get { return (int)(image.Height * 2540L / 96); } }
        public void Render(int hdc, int x, int y, int cx, int cy, int xSrc, int ySrc, int cxSrc, int cySrc, IntPtr prcWBounds)
        {
            throw new NotSupportedException("No device contexts under Mono.");
        }
    }
}
