// Replacement for the Haestad.Support library: the 2D polyline store and the searchers that find
// polylines crossing each other, with only the members PolylineUtil calls.
using System;
using System.Collections.Generic;
using Haestad.Support.Support;

namespace Haestad.Support.Support
{
    public class HmIDCollection
    {
        private readonly List<int> _ids = new List<int>();

        public int this[int index] { get { return _ids[index]; } }

        internal void Add(int id) { _ids.Add(id); }
    }
}

namespace Haestad.Support.Mixed.Geometry
{
    public struct GeometryPoint
    {
        public readonly double X;
        public readonly double Y;

        public GeometryPoint(double x, double y) { X = x; Y = y; }
    }

    public abstract class Polyline2DSearcher : IDisposable
    {
        // Called once for every pair of polylines, the lower id first, in order of ids.
        internal abstract void Visit(int firstId, int secondId);

        internal virtual bool Done { get { return false; } }

        public void Dispose() { }
    }

    public class SimpleCrossingPolyline2DSearcher : Polyline2DSearcher
    {
        private bool _found;

        internal override void Visit(int firstId, int secondId) { _found = true; }

        internal override bool Done { get { return _found; } }

        public bool HasIntersections() { return _found; }
    }

    public class BulkCrossingPolyline2DSearcher : Polyline2DSearcher
    {
        private readonly IDictionary<int, HmIDCollection> _found = new Dictionary<int, HmIDCollection>();

        internal override void Visit(int firstId, int secondId)
        {
            HmIDCollection ids;
            if (!_found.TryGetValue(firstId, out ids))
            {
                ids = new HmIDCollection();
                _found.Add(firstId, ids);
            }
            ids.Add(secondId);
        }

        public IDictionary<int, HmIDCollection> GetCrossingPolylinesFound() { return _found; }
    }

    public class RangeTree2D : IDisposable
    {
        private readonly SortedDictionary<int, GeometryPoint[]> _polylines = new SortedDictionary<int, GeometryPoint[]>();

        public void AddPolyline(GeometryPoint[] points, int id)
        {
            _polylines[id] = (GeometryPoint[])points.Clone();
        }

        // Hands the searcher every pair of polylines that cross; polylines that only share an end point do not cross.
        public void Traverse(Polyline2DSearcher searcher, object context)
        {
            var items = new List<KeyValuePair<int, GeometryPoint[]>>(_polylines);
            for (int i = 0; i < items.Count && !searcher.Done; i++)
                for (int j = i + 1; j < items.Count && !searcher.Done; j++)
                    if (Cross(items[i].Value, items[j].Value))
                        searcher.Visit(items[i].Key, items[j].Key);
        }

        private static bool Cross(GeometryPoint[] a, GeometryPoint[] b)
        {
            for (int i = 0; i < a.Length - 1; i++)
                for (int j = 0; j < b.Length - 1; j++)
                    if (SegmentsCross(a[i], a[i + 1], b[j], b[j + 1]))
                        return true;
            return false;
        }

        private static bool SegmentsCross(GeometryPoint p1, GeometryPoint p2, GeometryPoint q1, GeometryPoint q2)
        {
            if (Same(p1, q1) || Same(p1, q2) || Same(p2, q1) || Same(p2, q2))
                return false;
            double d1 = Side(q1, q2, p1), d2 = Side(q1, q2, p2), d3 = Side(p1, p2, q1), d4 = Side(p1, p2, q2);
            if (((d1 > 0 && d2 < 0) || (d1 < 0 && d2 > 0)) && ((d3 > 0 && d4 < 0) || (d3 < 0 && d4 > 0)))
                return true;
            return (d1 == 0 && Within(q1, q2, p1)) || (d2 == 0 && Within(q1, q2, p2))
                || (d3 == 0 && Within(p1, p2, q1)) || (d4 == 0 && Within(p1, p2, q2));
        }

        private static bool Same(GeometryPoint a, GeometryPoint b) { return a.X == b.X && a.Y == b.Y; }

        private static double Side(GeometryPoint a, GeometryPoint b, GeometryPoint c)
        {
            return (b.X - a.X) * (c.Y - a.Y) - (b.Y - a.Y) * (c.X - a.X);
        }

        private static bool Within(GeometryPoint a, GeometryPoint b, GeometryPoint c)
        {
            return Math.Min(a.X, b.X) <= c.X && c.X <= Math.Max(a.X, b.X) && Math.Min(a.Y, b.Y) <= c.Y && c.Y <= Math.Max(a.Y, b.Y);
        }

        public void Dispose() { _polylines.Clear(); }
    }
}
