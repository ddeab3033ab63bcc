/*
 * These NUnit tests pass coordinate arrays to CPolylineDetection.DetectCrossedPolyline and check
 * the result and the two keys it reports. Each pair of consecutive points becomes one segment,
 * keyed from 1 upward in point order, so a reported key names the segment that starts at point key
 * minus one.
 */
using NUnit.Framework;

namespace PolylineUtil
{
    [TestFixture]
    public class PolylineUtilTest
    {
        [Test]
        public void SimpleIntersectionTest()
        {
            CPolylineDetection polylineDetection = new CPolylineDetection();

            bool returnStatus;
            double[] x = new double[4];
            double[] y = new double[4];
            int firstCrossingKey = 0;
            int secondCrossingKey = 0;
            // numPoints uses every point, so four points give three segments keyed 1 to 3.
            int numPoints = x.Length;

            x[0] = 1.0;
            y[0] = 0.0;
            x[1] = 1.0;
            y[1] = 2.0;
            x[2] = 0.0;
            y[2] = 1.0;
            x[3] = 2.0;
            y[3] = 1.0;

            // Segment 1 runs up x=1 from y=0 to 2, and segment 3 runs along y=1 from x=0 to 2, so
            // they cross at (1,1).
            returnStatus = polylineDetection.DetectCrossedPolyline(ref x, ref y, ref numPoints, ref firstCrossingKey, ref secondCrossingKey);

            Assert.AreEqual(true, returnStatus);
            Assert.AreEqual(1, firstCrossingKey);
            Assert.AreEqual(3, secondCrossingKey);
        }
        [Test]
        public void SimpleLinearTest()
        {

            CPolylineDetection polylineDetection = new CPolylineDetection();

            bool returnStatus;
            double[] x = new double[4];
            double[] y = new double[4];
            int firstCrossingKey = 0;
            int secondCrossingKey = 0;
            int numPoints = x.Length;

            x[0] = 1.0;
            y[0] = 0.0;
            x[1] = 1.0;
            y[1] = 2.0;
            x[2] = 0.0;
            y[2] = 1.0;
            x[3] = 0.0;
            y[3] = 0.0;

            returnStatus = polylineDetection.DetectCrossedPolyline(ref x, ref y, ref numPoints, ref firstCrossingKey, ref secondCrossingKey);

            // Neighbouring segments here only meet at shared end points, and the test expects that
            // to count as no crossing. Both keys stay 0 because the method writes them only when a
            // crossing is found.
            Assert.AreEqual(false, returnStatus);
            Assert.AreEqual(0, firstCrossingKey);
            Assert.AreEqual(0, secondCrossingKey);
        }

        [Test]
        public void SimpleRealWorldIntersectionTest()
        {

            CPolylineDetection polylineDetection = new CPolylineDetection();

            bool returnStatus;
            double[] x = new double[7];
            double[] y = new double[7];
            int firstCrossingKey = 0;
            int secondCrossingKey = 0;
            int numPoints = x.Length;


            x[0] = 1712.76989302831;
            y[0] = 494.174459587595;
            x[1] = 3786.39532882867;
            y[1] = 1791.04600664135;
            x[2] = 5279.04812097806;
            y[2] = 3195.24485414094;
            x[3] = 6440.99340827998;
            y[3] = 4787.26647742072;
            x[4] = 3920.46593890197;
            y[4] = 5994.69860743629;
            x[5] = 4474.62446053827;
            y[5] = 4170.13449985721;
            x[6] = 5931.52509000145;
            y[6] = 3052.14178687983;

            // Seven points give six segments, and the expected crossing is between segment 3
            // (point 2 to 3) and segment 6 (point 5 to 6).
            returnStatus = polylineDetection.DetectCrossedPolyline(ref x, ref y, ref numPoints, ref firstCrossingKey, ref secondCrossingKey);

            Assert.AreEqual(true, returnStatus);
            Assert.AreEqual(3, firstCrossingKey);
            Assert.AreEqual(6, secondCrossingKey);
        }

    }
}
