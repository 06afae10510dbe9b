// Stand-in for ArcGIS ESRI.ArcGIS.Geometry: points, envelopes, polylines and polygons in map units.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace ESRI.ArcGIS.Geometry
{
    [Guid("dd11c98f-412c-45ed-b0a8-19d38e0b3935")]
    public interface IGeometry
    {
        /// <summary>A new envelope around the geometry on every call.</summary>
        IEnvelope Envelope { get; }
    }

    [Guid("7aeb1d6d-8874-4acd-87dd-222bbc54e17b")]
    public interface IPoint : IGeometry
    {
        double X { get; set; }
        double Y { get; set; }
    }

    [Guid("1d88c288-c3b0-4c0b-9a3b-cb97bbb4247f")]
    public interface IEnvelope : IGeometry
    {
        double XMin { get; set; }
        double YMin { get; set; }
        double XMax { get; set; }
        double YMax { get; set; }
        /// <summary>asRatio: scale width and height about the centre; else grow each side by dx, dy.</summary>
        void Expand(double dx, double dy, bool asRatio);
        void CenterAt(IPoint p);
    }

    [Guid("fd4ca49c-5f9b-4e62-8acd-6eb773f6b3c6")]
    public interface IArea
    {
        IPoint Centroid { get; }
    }

    public class Point : IPoint
    {
        public Point() { }
        public Point(double x, double y) { X = x; Y = y; }
        public double X { get; set; }
        public double Y { get; set; }
        public IEnvelope Envelope { get { return new Envelope(X, Y, X, Y); } }
    }

    public class Envelope : IEnvelope, IArea
    {
        public Envelope() { }
        public Envelope(double xMin, double yMin, double xMax, double yMax)
        {
            XMin = xMin; YMin = yMin; XMax = xMax; YMax = yMax;
        }

        public double XMin { get; set; }
        public double YMin { get; set; }
        public double XMax { get; set; }
        public double YMax { get; set; }
        internal double Width { get { return XMax - XMin; } }
        internal double Height { get { return YMax - YMin; } }
        IEnvelope IGeometry.Envelope { get { return Copy(); } }
        internal Envelope Copy() { return new Envelope(XMin, YMin, XMax, YMax); }
        public IPoint Centroid { get { return new Point((XMin + XMax) / 2, (YMin + YMax) / 2); } }

        public void Expand(double dx, double dy, bool asRatio)
        {
            if (asRatio)
            {
                double cx = (XMin + XMax) / 2, cy = (YMin + YMax) / 2;
                double w = Width * dx / 2, h = Height * dy / 2;
                XMin = cx - w; XMax = cx + w; YMin = cy - h; YMax = cy + h;
            }
            else
            {
                XMin -= dx; XMax += dx; YMin -= dy; YMax += dy;
            }
        }

        public void CenterAt(IPoint p)
        {
            double w = Width / 2, h = Height / 2;
            XMin = p.X - w; XMax = p.X + w; YMin = p.Y - h; YMax = p.Y + h;
        }

        internal static Envelope Around(IEnumerable<Point> points)
        {
            var list = points.ToList();
            if (list.Count == 0) return null;
            return new Envelope(list.Min(p => p.X), list.Min(p => p.Y), list.Max(p => p.X), list.Max(p => p.Y));
        }
    }

    /// <summary>Polylines and polygons: parts (paths or rings) of points.</summary>
    public abstract class PartsGeometry : IGeometry
    {
        internal readonly List<List<Point>> Parts = new List<List<Point>>();
        /// <summary>
        /// An empty polyline or polygon gives null here, whereas ArcGIS returns an envelope whose
        /// IsEmpty is true.
        /// </summary>
        public IEnvelope Envelope { get { return Geometry.Envelope.Around(Parts.SelectMany(p => p)); } }
    }

    /// <summary>Whether a shape touches a box: a point inside it, a path or ring crossing or inside it,
    /// or a polygon around it.</summary>
    internal static class Relation
    {
        internal static bool Hits(IGeometry shape, Envelope box)
        {
            var point = shape as Point;
            if (point != null) return Inside(point.X, point.Y, box);
            var parts = ((PartsGeometry)shape).Parts;
            foreach (var part in parts)
            {
                if (part.Any(p => Inside(p.X, p.Y, box))) return true;
                for (int i = 1; i < part.Count; i++)
                    if (Crosses(part[i - 1], part[i], box)) return true;
            }
            if (!(shape is Polygon)) return false;
            double cx = (box.XMin + box.XMax) / 2, cy = (box.YMin + box.YMax) / 2;
            bool inside = false;
            foreach (var ring in parts)
                for (int i = 0, j = ring.Count - 1; i < ring.Count; j = i++)
                    if ((ring[i].Y > cy) != (ring[j].Y > cy) &&
                        cx < (ring[j].X - ring[i].X) * (cy - ring[i].Y) / (ring[j].Y - ring[i].Y) + ring[i].X)
                        inside = !inside;
            return inside;
        }

        private static bool Inside(double x, double y, Envelope box)
        {
            return x >= box.XMin && x <= box.XMax && y >= box.YMin && y <= box.YMax;
        }

        private static bool Crosses(Point a, Point b, Envelope box)
        {
            var corners = new[] { new Point(box.XMin, box.YMin), new Point(box.XMax, box.YMin), new Point(box.XMax, box.YMax), new Point(box.XMin, box.YMax) };
            for (int i = 0; i < 4; i++)
                if (Intersect(a, b, corners[i], corners[(i + 1) % 4])) return true;
            return false;
        }

        private static bool Intersect(Point p1, Point p2, Point q1, Point q2)
        {
            double d1 = Side(q1, q2, p1), d2 = Side(q1, q2, p2), d3 = Side(p1, p2, q1), d4 = Side(p1, p2, q2);
            return d1 * d2 <= 0 && d3 * d4 <= 0;
        }

        private static double Side(Point a, Point b, Point c)
        {
            return (b.X - a.X) * (c.Y - a.Y) - (b.Y - a.Y) * (c.X - a.X);
        }
    }

    public class Polyline : PartsGeometry { }

    /// <summary>Rings: the first outer, those that follow holes.</summary>
    public class Polygon : PartsGeometry { }
}
