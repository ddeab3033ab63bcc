/*
 * NUnit tests of MSViews and Convert. The MSViews tests cover the names and matrices of the
 * standard views and building a standard view turned about one axis. They also check that such a
 * turned matrix is recognised back as the same view, axis and angle, while other matrices are
 * rejected. The Convert tests copy geometry to native structs and back. They also check that a
 * native matrix or transform stored by columns and one stored by rows give the same managed value.
 */
using System;
using Bentley.Geometry;
using Bentley.Geometry.Mdl;
using NUnit.Framework;
using Conv = Bentley.Geometry.Convert.Convert;

namespace Bentley.Geometry.Tests
{
    [TestFixture]
    public class MSViewsTest
    {
        /// <summary>
        /// Allowed error on the angle read back, which goes through cosine, sine and Atan2 and so
        /// rarely matches bit for bit.
        /// </summary>
        private const double Tolerance = 1e-12;

        [Test]
        public void StandardViewsHaveNamesAndMatrices()
        {
            Assert.AreEqual("Front", MSViews.GetStandardName(5));
            // A view number past 8 is expected to give this name rather than an exception.
            Assert.AreEqual("NonStandardViewMatrix", MSViews.GetStandardName(9));
            Assert.IsTrue(MSViews.GetStandard(out DMatrix3d right, 4));
            // View 4 is expected to map x to the second column and z to the first row, shown by
            // these two unit entries.
            Assert.AreEqual(1d, right.GetEntry(0, 1));
            Assert.AreEqual(1d, right.GetEntry(2, 0));
            // View 0 is expected to fail and still leave the identity in the out matrix.
            Assert.IsFalse(MSViews.GetStandard(out DMatrix3d none, 0));
            Assert.AreEqual(DMatrix3d.Identity, none);
        }

        // view, axis, degrees: Front turned about z, Top about x (tested after z), Iso about z (matched by its row)
        [TestCase(5, 2, 30d)]
        [TestCase(1, 0, -40d)]
        [TestCase(7, 2, 75d)]
        public void TurnedStandardViewIsRecognised(int view, int axis, double degrees)
        {
            // Degrees are turned into radians here, e.g. 30 degrees gives about 0.5236.
            Assert.IsTrue(MSViews.RotationFromStandardView(out DMatrix3d matrix, axis, Angle.FromRadians(degrees * Math.PI / 180d), view));
            Assert.IsTrue(MSViews.IsRotationFromStandardView(ref matrix, out int foundAxis, out Angle angle, out int foundView));
            Assert.AreEqual(view, foundView);
            Assert.AreEqual(axis, foundAxis);
            Assert.AreEqual(degrees * Math.PI / 180d, angle.Radians, Tolerance);
        }

        [Test]
        public void MatrixThatIsNoTurnedViewIsNotRecognised()
        {
            // Its columns are not of unit length, so no axis test can pass; the out view is
            // expected to be 0 on failure.
            DMatrix3d scaled = new DMatrix3d(2d, 2d, 1d);
            Assert.IsFalse(MSViews.IsRotationFromStandardView(ref scaled, out _, out _, out int view));
            Assert.AreEqual(0, view);
            // A shear of 0.5 in entry (0, 1) breaks the sine and cosine pattern about every axis.
            DMatrix3d sheared = new DMatrix3d(1d, 0.5d, 0d, 0d, 1d, 0d, 0d, 0d, 1d);
            Assert.IsFalse(MSViews.IsRotationFromStandardView(ref sheared, out _, out _, out _));
        }

        [Test]
        public void TurnAboutAnUntestedAxisIsNotRecognised()
        {
            MSViews.RotationFromStandardView(out DMatrix3d matrix, 0, Angle.FromRadians(0.3), 1);
            // With the first of the three trailing flags false, the turn about x is expected to go
            // unrecognised; with only that flag true, it is found as axis 0.
            Assert.IsFalse(MSViews.IsRotationFromStandardView(ref matrix, out _, out _, out _, false, true, true));
            Assert.IsTrue(MSViews.IsRotationFromStandardView(ref matrix, out int axis, out _, out _, true, false, false));
            Assert.AreEqual(0, axis);
        }

        [Test]
        public void UnknownViewGivesNoRotation()
        {
            // An unknown view is expected to give false and leave the identity in the out matrix.
            Assert.IsFalse(MSViews.RotationFromStandardView(out DMatrix3d matrix, 2, Angle.FromRadians(1d), 9));
            Assert.AreEqual(DMatrix3d.Identity, matrix);
        }
    }

    [TestFixture]
    public unsafe class ConvertTest
    {
        [Test]
        public void EllipseAndRangeGoToNativeAndBack()
        {
            var ellipse = new DEllipse3d();
            ellipse.mCenter.x = 1; ellipse.mCenter.y = 2; ellipse.mCenter.z = 3;
            ellipse.mVector0.x = 4; ellipse.mVector90.z = 5;
            ellipse.mStartAngle = Angle.FromRadians(0.5); ellipse.mSweepAngle = Angle.FromRadians(-2);
            // A stack local whose address is handed to Convert, hence the unsafe class.
            _dEllipse3d native;
            Conv.ToNative(&native, ref ellipse);
            Assert.AreEqual(3d, native.center.z);
            Assert.AreEqual(4d, native.vector0.x);
            Assert.AreEqual(5d, native.vector90.z);
            Assert.AreEqual(-2d, native.sweep);
            Conv.ToManaged(out DEllipse3d back, &native);
            // Struct equality compares every field, so this checks that the round trip keeps all
            // values.
            Assert.AreEqual(ellipse, back);

            var range = new DRange3d();
            range.low.x = -1; range.high.z = 7;
            _dRange3d nativeRange;
            Conv.ToNative(&nativeRange, ref range);
            Assert.AreEqual(7d, nativeRange.high.z);
            Conv.ToManaged(out DRange3d rangeBack, &nativeRange);
            Assert.AreEqual(range, rangeBack);
        }

        [Test]
        public void NativeColumnsAndRowsGiveTheSameMatrixAndTransform()
        {
            // Columns of the matrix (1 2 3 / 4 5 6 / 7 8 9) with translation (10 11 12)
            double[] columns = { 1, 4, 7, 2, 5, 8, 3, 6, 9, 10, 11, 12 };
            // Each row of the matrix is followed by its translation component, matching the four
            // doubles a row of transform holds.
            double[] rows = { 1, 2, 3, 10, 4, 5, 6, 11, 7, 8, 9, 12 };
            _dTransform3d byColumns;
            transform byRows;
            _dMatrix3d matrixByColumns;
            rotMatrix matrixByRows;
            // The native structs are filled as flat runs of doubles through pointers, in the field
            // order they declare.
            double* c = (double*)&byColumns, r = byRows.form3d, mc = (double*)&matrixByColumns, mr = matrixByRows.form3d;
            for (int i = 0; i < 12; i++) { c[i] = columns[i]; r[i] = rows[i]; }
            // mr receives 1 to 9 in order, the rows of the same matrix whose columns go into mc.
            for (int i = 0; i < 9; i++) { mc[i] = columns[i]; mr[i] = i + 1; }

            Conv.ToManaged(out DMatrix3d fromColumns, &matrixByColumns);
            Conv.ToManaged(out DMatrix3d fromRows, &matrixByRows);
            // Columns (1, 4, 7), (2, 5, 8), (3, 6, 9) must come out as rows 1 2 3 / 4 5 6 / 7 8 9.
            Assert.AreEqual(new DMatrix3d(1, 2, 3, 4, 5, 6, 7, 8, 9), fromColumns);
            Assert.AreEqual(fromColumns, fromRows);
            // Row 1, column 2 of that matrix is 6.
            Assert.AreEqual(6d, fromRows.GetEntry(1, 2));

            Conv.ToManaged(out DTransform3d transformFromColumns, &byColumns);
            Conv.ToManaged(out DTransform3d transformFromRows, &byRows);
            Assert.AreEqual(transformFromColumns, transformFromRows);
        }
    }
}
