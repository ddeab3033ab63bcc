// Replacement for the Bentley.Civil terrain model library: a terrain model read from an XYZ text file and
// triangulated with NetTopologySuite's Delaunay triangulation, with only the members DTMGenerator calls.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using NetTopologySuite.Algorithm;
using NetTopologySuite.Geometries;
using NetTopologySuite.Triangulate;

namespace Bentley.Civil.DTM
{
    public class DTM
    {
        private readonly List<Coordinate> points = new List<Coordinate>();
        private readonly List<int[]> triangles = new List<int[]>();

        public string Name { get; private set; }

        /// <summary>The points as read, in file order.</summary>
        public IList<Coordinate> Points { get { return points; } }

        /// <summary>The faces, each three 0-based indexes into Points, counter-clockwise.</summary>
        public IList<int[]> Triangles { get { return triangles; } }

        /// <summary>Reads one point a line: x y z, separated by blanks, commas or tabs. Empty lines are skipped.</summary>
        public static DTM ImportFromXyzFile(string fileName)
        {
            DTM dtm = new DTM();
            dtm.Name = Path.GetFileNameWithoutExtension(fileName);
            int lineNo = 0;
            foreach (string line in File.ReadAllLines(fileName))
            {
                lineNo++;
                string[] parts = line.Split(new[] { ' ', ',', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length == 0)
                    continue;
                if (parts.Length != 3)
                    throw new FormatException(string.Format("{0}, line {1}: expected x y z", fileName, lineNo));
                dtm.points.Add(new CoordinateZ(double.Parse(parts[0], CultureInfo.InvariantCulture),
                                               double.Parse(parts[1], CultureInfo.InvariantCulture),
                                               double.Parse(parts[2], CultureInfo.InvariantCulture)));
            }
            return dtm;
        }

        /// <summary>Delaunay triangulation of the points in plan; a point repeating an earlier one's X and Y takes part no further.</summary>
        public void Triangulate()
        {
            Dictionary<Coordinate, int> index = new Dictionary<Coordinate, int>();
            for (int i = 0; i < points.Count; i++)
            {
                Coordinate key = new Coordinate(points[i].X, points[i].Y);
                if (!index.ContainsKey(key))
                    index.Add(key, i);
            }
            DelaunayTriangulationBuilder builder = new DelaunayTriangulationBuilder();
            builder.SetSites(points);
            triangles.Clear();
            foreach (Coordinate[] tri in builder.GetSubdivision().GetTriangleCoordinates(false))
            {
                int[] face = new int[3];
                for (int k = 0; k < 3; k++)
                    face[k] = index[new Coordinate(tri[k].X, tri[k].Y)];
                if (Orientation.Index(points[face[0]], points[face[1]], points[face[2]]) == OrientationIndex.Clockwise)
                {
                    int t = face[1]; face[1] = face[2]; face[2] = t;
                }
                triangles.Add(face);
            }
            if (triangles.Count == 0)
                throw new InvalidOperationException("A terrain model needs at least three points not on one line.");
        }
    }
}
