using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Collections;
using Haestad.Support.Support;
using Haestad.Support.Mixed.Geometry;

namespace PolylineUtil
{
    [GuidAttribute("5371B3AD-7222-4004-8419-3034A5938EB0")]
    public interface CPolylineDetectionInterface
    {
        /// <summary>
        /// Detects if two crossing polylines exist using arrays of X and Y coordinates.  Also returns the ID of the first
        /// crossing polyline found.
        /// </summary>
        /// <param name="x">An array of doubles</param>
        /// <param name="y">An array of doubles</param>
        /// <returns>true if de two crossings were found</returns>
        [DispId(1)]
        bool DetectCrossedPolyline(ref double[] x, ref double[] y, ref Int32 numPoints, ref Int32 firstCrossingKey, ref Int32 secondCrossingKey);
    }

    /// <summary>
    /// Summary description for CPolylineDetection.
    /// </summary>
    [GuidAttribute("6EBC3545-C2E8-4f8c-A0C8-E117CF82BB8B")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces(typeof(CPolylineDetectionEvents))]
    [ComVisible(true)]
    public class CPolylineDetection: CPolylineDetectionInterface
    {

        private bool ProcessPointsTrivial(double[] x, double[] y, int numPoints)
        {
            bool ReturnValue = true;
            using (Haestad.Support.Mixed.Geometry.RangeTree2D geometryRangeTree2D = new RangeTree2D())
            {

                GeometryPoint[] geometryPoints = new GeometryPoint[2];
                int pointCount = 1;

                for (int j = 0; j < numPoints - 1; j++)
                {
                    geometryPoints[0] = new GeometryPoint(x[j], y[j]);
                    geometryPoints[1] = new GeometryPoint(x[j + 1], y[j + 1]);
                    geometryRangeTree2D.AddPolyline(geometryPoints, pointCount);
                    pointCount++;
                }
                using (Haestad.Support.Mixed.Geometry.SimpleCrossingPolyline2DSearcher simpleSearcher = new SimpleCrossingPolyline2DSearcher())
                {                    
                    geometryRangeTree2D.Traverse(simpleSearcher, null);
                    ReturnValue = simpleSearcher.HasIntersections();
                }
            }
            return ReturnValue;
        }

        private IDictionary<int, HmIDCollection> ProcessPoints(double[] x, double[] y, int numPoints)
        {
            IDictionary<int, HmIDCollection> crossings = null;

            using (Haestad.Support.Mixed.Geometry.RangeTree2D geometryRangeTree2D = new RangeTree2D())
            {

                GeometryPoint[] geometryPoints = new GeometryPoint[2];
                int pointCount = 1;

                for (int j = 0; j < numPoints - 1; j++)
                {
                    geometryPoints[0] = new GeometryPoint(x[j], y[j]);
                    geometryPoints[1] = new GeometryPoint(x[j + 1], y[j + 1]);
                    geometryRangeTree2D.AddPolyline(geometryPoints, pointCount);
                    pointCount++;
                }

                using (Haestad.Support.Mixed.Geometry.BulkCrossingPolyline2DSearcher bulkSearcher = new BulkCrossingPolyline2DSearcher())
                {
                    geometryRangeTree2D.Traverse(bulkSearcher, null);

                    crossings = bulkSearcher.GetCrossingPolylinesFound();
                }

            }

            return crossings;

        }

        /// <summary>
        /// Detects if two crossing polylines exist using arrays of X and Y coordinates.  Also returns the ID of the first
        /// crossing polyline found.
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="firstCrossingKey"></param>
        /// <param name="secondCrossingKey"></param>
        /// <returns></returns>
        public bool DetectCrossedPolyline(ref double[] x, ref double[] y, ref Int32 numPoints, ref Int32 firstCrossingKey, ref Int32 secondCrossingKey)
        {
            if (ProcessPointsTrivial(x, y, numPoints))
            {
                IDictionary<int, HmIDCollection> crossings = ProcessPoints(x, y, numPoints);
                // Get First Crossings
                foreach (KeyValuePair<int, HmIDCollection> kvp in crossings)
                {
                    firstCrossingKey = kvp.Key;
                    secondCrossingKey = kvp.Value[0];
                    break;
                }
                return true;
            }
            return false;
        }
    }
}
