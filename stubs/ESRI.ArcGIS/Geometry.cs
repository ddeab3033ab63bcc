// Stand-in for the GIS desktop program's geometry library (ESRI.ArcGIS.Geometry): points, envelopes and
// polylines in map units, distances between them, and geographic coordinate systems by their factory code.
using System;
using System.Collections.Generic;

namespace ESRI.ArcGIS.Geometry
{
    public enum esriGeometryType { esriGeometryNull = 0, esriGeometryPoint = 1, esriGeometryPolyline = 3, esriGeometryEnvelope = 5 }

    public enum esriSRGeoCSType { esriSRGeoCS_WGS1984 = 4326 }

    public interface ISpatialReference
    {
        string Name { get; }
        int FactoryCode { get; }
    }

    public interface IGeographicCoordinateSystem : ISpatialReference { }

    public interface ISpatialReferenceFactory
    {
        IGeographicCoordinateSystem CreateGeographicCoordinateSystem(int gcsType);
    }

    internal class GeographicCoordinateSystem : IGeographicCoordinateSystem
    {
        public string Name { get; internal set; }
        public int FactoryCode { get; internal set; }
    }

    public class SpatialReferenceEnvironmentClass : ISpatialReferenceFactory
    {
        public IGeographicCoordinateSystem CreateGeographicCoordinateSystem(int gcsType)
        {
            // Only WGS 1984 (code 4326) is known here and any other code throws ArgumentException,
            // where the library creates each of its predefined geographic coordinate systems.
            if (gcsType != (int)esriSRGeoCSType.esriSRGeoCS_WGS1984)
                throw new ArgumentException("Unknown geographic coordinate system " + gcsType);
            return new GeographicCoordinateSystem { Name = "GCS_WGS_1984", FactoryCode = gcsType };
        }
    }

    public interface IGeometry
    {
        esriGeometryType GeometryType { get; }
        ISpatialReference SpatialReference { get; set; }
        IEnvelope Envelope { get; }
    }

    public interface IPoint : IGeometry
    {
        double X { get; set; }
        double Y { get; set; }
        void PutCoords(double X, double Y);
    }

    public interface IEnvelope : IGeometry
    {
        double XMin { get; set; }
        double YMin { get; set; }
        double XMax { get; set; }
        double YMax { get; set; }
        double Width { get; }
        double Height { get; }
        IPoint LowerLeft { get; }
        IPoint UpperRight { get; }
        void Expand(double dx, double dy, bool asRatio);
    }

    public interface IProximityOperator
    {
        double ReturnDistance(IGeometry other);
    }

    public interface IPointCollection
    {
        int PointCount { get; }
        IPoint get_Point(int i);
        void AddPoint(IPoint inPoint, ref object before, ref object after);
    }

    public class PointClass : IPoint, IProximityOperator
    {
        public PointClass() { }
        public PointClass(double x, double y) { X = x; Y = y; }
        public double X { get; set; }
        public double Y { get; set; }
        public void PutCoords(double x, double y) { X = x; Y = y; }
        public esriGeometryType GeometryType { get { return esriGeometryType.esriGeometryPoint; } }
        public ISpatialReference SpatialReference { get; set; }
        public IEnvelope Envelope { get { return new EnvelopeClass { XMin = X, XMax = X, YMin = Y, YMax = Y, SpatialReference = SpatialReference }; } }

        public double ReturnDistance(IGeometry other)
        {
            IPoint p = other as IPoint;
            if (p != null) return Math.Sqrt((p.X - X) * (p.X - X) + (p.Y - Y) * (p.Y - Y));
            // For anything but a point the distance is to the other geometry's envelope, so for a
            // polyline it can come out shorter than the library's distance to the nearest segment.
            IEnvelope e = other.Envelope;
            double dx = Math.Max(0, Math.Max(e.XMin - X, X - e.XMax));
            double dy = Math.Max(0, Math.Max(e.YMin - Y, Y - e.YMax));
            return Math.Sqrt(dx * dx + dy * dy);
        }
    }

    public class EnvelopeClass : IEnvelope
    {
        public double XMin { get; set; }
        public double YMin { get; set; }
        public double XMax { get; set; }
        public double YMax { get; set; }
        public double Width { get { return XMax - XMin; } }
        public double Height { get { return YMax - YMin; } }
        public IPoint LowerLeft { get { return new PointClass(XMin, YMin); } }
        public IPoint UpperRight { get { return new PointClass(XMax, YMax); } }
        public esriGeometryType GeometryType { get { return esriGeometryType.esriGeometryEnvelope; } }
        public ISpatialReference SpatialReference { get; set; }
        public IEnvelope Envelope { get { return this; } }

        /// <summary>Moves each side out by dx, dy (or scales the size by dx, dy about the centre when asRatio).</summary>
        public void Expand(double dx, double dy, bool asRatio)
        {
            double w = asRatio ? Width * dx : Width + 2 * dx, h = asRatio ? Height * dy : Height + 2 * dy;
            double cx = (XMin + XMax) / 2, cy = (YMin + YMax) / 2;
            XMin = cx - w / 2; XMax = cx + w / 2; YMin = cy - h / 2; YMax = cy + h / 2;
        }

        internal bool Intersects(IEnvelope o)
        {
            return o.XMin <= XMax && o.XMax >= XMin && o.YMin <= YMax && o.YMax >= YMin;
        }
    }

    public class PolylineClass : IGeometry, IPointCollection
    {
        private readonly List<IPoint> _points = new List<IPoint>();
        public esriGeometryType GeometryType { get { return esriGeometryType.esriGeometryPolyline; } }
        public ISpatialReference SpatialReference { get; set; }
        public int PointCount { get { return _points.Count; } }
        public IPoint get_Point(int i) { return _points[i]; }
        /// <summary>
        /// before and after are ignored and the point is always appended, where the library inserts
        /// it before or after the given index.
        /// </summary>
        public void AddPoint(IPoint inPoint, ref object before, ref object after) { _points.Add(inPoint); }

        public IEnvelope Envelope
        {
            get
            {
                var e = new EnvelopeClass { XMin = double.MaxValue, YMin = double.MaxValue, XMax = double.MinValue, YMax = double.MinValue };
                foreach (IPoint p in _points)
                {
                    e.XMin = Math.Min(e.XMin, p.X); e.XMax = Math.Max(e.XMax, p.X);
                    e.YMin = Math.Min(e.YMin, p.Y); e.YMax = Math.Max(e.YMax, p.Y);
                }
                return e;
            }
        }
    }
}
