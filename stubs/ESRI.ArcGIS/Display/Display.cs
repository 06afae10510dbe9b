// Stand-in for ArcGIS ESRI.ArcGIS.Display: the screen display of a map and its transformation
// between map units (metres) and device pixels.
using System;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Display
{
    [Guid("cb2a1015-3dd3-4799-b8af-71e5e4dfb960")]
    public interface IScreenDisplay
    {
        IDisplayTransformation DisplayTransformation { get; }
    }

    [Guid("2cd9093e-d3aa-4056-9b96-656f3abbda30")]
    public interface IDisplayTransformation
    {
        IPoint ToMapPoint(int x, int y);
    }

    public class ScreenDisplay : IScreenDisplay
    {
        private readonly DisplayTransformation transformation = new DisplayTransformation();
        public IDisplayTransformation DisplayTransformation { get { return transformation; } }
    }

    public class DisplayTransformation : IDisplayTransformation
    {
        private const double MetresPerInch = 0.0254;
        private Envelope bounds = new Envelope(0, 0, 800, 600);

        internal int DeviceWidth { get; private set; } = 800;
        internal int DeviceHeight { get; private set; } = 600;
        /// <summary>
        /// Fixed at 96 dots per inch in this stub; in ArcGIS, Resolution can be set and is normally
        /// taken from the device.
        /// </summary>
        internal double Resolution { get; } = 96;

        /// <summary>The visible extent; a new extent is widened to the device's aspect ratio.</summary>
        internal IEnvelope VisibleBounds
        {
            get { return bounds.Copy(); }
            set
            {
                var e = new Envelope(value.XMin, value.YMin, value.XMax, value.YMax);
                double w = e.Width, h = e.Height;
                if (w <= 0 && h <= 0) { w = bounds.Width; h = bounds.Height; }
                else if (w * DeviceHeight > h * DeviceWidth) h = w * DeviceHeight / DeviceWidth;
                else w = h * DeviceWidth / DeviceHeight;
                bounds = Around(e.Centroid, w, h);
            }
        }

        /// <summary>Map scale 1:n, from the visible width in metres and the device width in metres.</summary>
        internal double ScaleRatio
        {
            // Map units are always taken as metres here; ArcGIS works the scale out from the units
            // of the map's spatial reference.
            get { return bounds.Width / (DeviceWidth / Resolution * MetresPerInch); }
            set
            {
                double w = value * DeviceWidth / Resolution * MetresPerInch;
                bounds = Around(bounds.Centroid, w, w * DeviceHeight / DeviceWidth);
            }
        }

        internal void SetDeviceFrame(int width, int height)
        {
            if (width <= 0 || height <= 0) return;
            double scale = ScaleRatio;
            DeviceWidth = width; DeviceHeight = height;
            ScaleRatio = scale;
        }

        public IPoint ToMapPoint(int x, int y)
        {
            return new Point(bounds.XMin + x * bounds.Width / DeviceWidth, bounds.YMax - y * bounds.Height / DeviceHeight);
        }

        internal System.Drawing.PointF FromMapPoint(IPoint p)
        {
            return new System.Drawing.PointF((float)((p.X - bounds.XMin) * DeviceWidth / bounds.Width),
                                             (float)((bounds.YMax - p.Y) * DeviceHeight / bounds.Height));
        }

        private static Envelope Around(IPoint centre, double w, double h)
        {
            return new Envelope(centre.X - w / 2, centre.Y - h / 2, centre.X + w / 2, centre.Y + h / 2);
        }
    }
}
