// The managed geometry types that MSViews and Convert work with.
namespace Bentley.Geometry {
    public class Geometry {
        /// <summary>
        /// Absolute tolerance that IsRotationAbout applies to every entry it compares and to c*c +
        /// s*s - 1; it is not scaled by the size of the entries.
        /// </summary>
        public const double SmallAngle = 1.0e-12;
    }

    /// <summary>
    /// Holds the angle only in radians; FromRadians stores the value as given, with no wrap into
    /// one turn, so FromRadians(7) keeps 7.
    /// </summary>
    public struct Angle {
        private double radians;
        public static Angle FromRadians(double radians) {
            Angle angle;
            angle.radians = radians;
            return angle;
        }
        public double Radians {
            get { return radians; }
        }
    }

    public struct DPoint2d { public double x, y; }

    public struct DPoint3d {
        public double x, y, z;
        public double XX { get { return x; } set { x = value; } }
        public double YY { get { return y; } set { y = value; } }
        public double ZZ { get { return z; } set { z = value; } }
    }

    public struct DVector2d { public double x, y; }

    public struct DVector3d {
        public double x, y, z;
        /// <summary>
        /// Largest of the three component differences, e.g. (1, 2, 3) against (1, 5, 2) gives
        /// max(0, 3, 1) = 3.
        /// </summary>
        public double MaxAbsDiff(ref DVector3d other) {
            return System.Math.Max(System.Math.Abs(x - other.x), System.Math.Max(System.Math.Abs(y - other.y), System.Math.Abs(z - other.z)));
        }
    }

    public struct DRange3d { public DPoint3d low, high; }

    public struct DEllipse3d {
        public DPoint3d mCenter;
        public DVector3d mVector0, mVector90;
        public Angle mStartAngle, mSweepAngle;
    }

    // 3x3 matrix, entries held row by row.
    public unsafe struct DMatrix3d {
        /// <summary>
        /// GetEntry and SetEntry treat these nine fields as one array starting at x00, at index row
        /// * 3 + col, so their order here is the row-by-row storage and must not change.
        /// </summary>
        private double x00, x01, x02, x10, x11, x12, x20, x21, x22;

        /// <summary>
        /// Diagonal matrix with the same scale on all three diagonal entries and zero elsewhere;
        /// Identity is this with 1.
        /// </summary>
        public DMatrix3d(double scale) : this(scale, scale, scale) { }
        public DMatrix3d(double xScale, double yScale, double zScale) : this(xScale, 0d, 0d, 0d, yScale, 0d, 0d, 0d, zScale) { }
        public DMatrix3d(double a00, double a01, double a02, double a10, double a11, double a12, double a20, double a21, double a22) {
            x00 = a00; x01 = a01; x02 = a02;
            x10 = a10; x11 = a11; x12 = a12;
            x20 = a20; x21 = a21; x22 = a22;
        }

        public static DMatrix3d Identity {
            get { return new DMatrix3d(1d); }
        }

        public void Init(double a00, double a01, double a02, double a10, double a11, double a12, double a20, double a21, double a22) {
            this = new DMatrix3d(a00, a01, a02, a10, a11, a12, a20, a21, a22);
        }

        /// <summary>
        /// Pins the struct for the pointer read; row and col must each be 0 to 2, e.g. (1, 2) gives
        /// index 5, the field x12.
        /// </summary>
        public double GetEntry(int row, int col) {
            fixed (double* entries = &x00) {
                return entries[row * 3 + col];
            }
        }

        private void SetEntry(int row, int col, double value) {
            fixed (double* entries = &x00) {
                entries[row * 3 + col] = value;
            }
        }

        public DVector3d GetRow(int row) {
            DVector3d vector;
            vector.x = GetEntry(row, 0);
            vector.y = GetEntry(row, 1);
            vector.z = GetEntry(row, 2);
            return vector;
        }

        public void TransposeOf(ref DMatrix3d matrix) {
            // Built in a separate value and assigned at the end, so m.TransposeOf(ref m) still
            // reads the untouched entries of m while the transpose is being filled.
            DMatrix3d result = default(DMatrix3d);
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 3; j++)
                    result.SetEntry(i, j, matrix.GetEntry(j, i));
            this = result;
        }

        public void ProductOf(ref DMatrix3d a, ref DMatrix3d b) {
            // As in TransposeOf, each entry's sum reads only a and b and this is replaced at the
            // end, so a or b may be this very matrix.
            DMatrix3d result = default(DMatrix3d);
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 3; j++)
                    result.SetEntry(i, j, a.GetEntry(i, 0) * b.GetEntry(0, j) + a.GetEntry(i, 1) * b.GetEntry(1, j) + a.GetEntry(i, 2) * b.GetEntry(2, j));
            this = result;
        }

        // this = a * transpose(b)
        public void ProductOfDMatrix3dDMatrix3dTranspose(ref DMatrix3d a, ref DMatrix3d b) {
            // Transposes into a local so b itself is left as it was before ProductOf forms a *
            // bTranspose.
            DMatrix3d bTranspose = default(DMatrix3d);
            bTranspose.TransposeOf(ref b);
            ProductOf(ref a, ref bTranspose);
        }

        // Rotation about axis 0 (x), 1 (y) or 2 (z), right-handed.
        public void InitRotation(int axis, Angle angle) {
            // j and k are the two other axes in cyclic order, so for axis 2 (z) j = 0 and k = 1
            // and the rows become (c, -s, 0), (s, c, 0), (0, 0, 1); for axis 0 the cosines go to
            // (1, 1) and (2, 2).
            int j = (axis + 1) % 3, k = (axis + 2) % 3;
            double c = System.Math.Cos(angle.Radians), s = System.Math.Sin(angle.Radians);
            // Cleared first so the four entries outside the axis diagonal and the j-k block stay
            // zero.
            this = default(DMatrix3d);
            SetEntry(axis, axis, 1d);
            SetEntry(j, j, c);
            SetEntry(j, k, -s);
            SetEntry(k, j, s);
            SetEntry(k, k, c);
        }

        /// <summary>
        /// Each name is the plane the turn moves: YZ for the x axis, ZX for y, XY for z.
        /// </summary>
        public bool IsYZRotation(out Angle angle) { return IsRotationAbout(0, out angle); }
        public bool IsZXRotation(out Angle angle) { return IsRotationAbout(1, out angle); }
        public bool IsXYRotation(out Angle angle) { return IsRotationAbout(2, out angle); }

        // Is this matrix the form InitRotation gives for the axis? The angle is read from its cosine and sine.
        private bool IsRotationAbout(int axis, out Angle angle) {
            int j = (axis + 1) % 3, k = (axis + 2) % 3;
            double tolerance = Geometry.SmallAngle;
            // The angle is set from entries (j, j) and (k, j) through Atan2, so it lies in -π to π
            // and is filled in even when the checks below return false.
            double c = GetEntry(j, j), s = GetEntry(k, j);
            angle = Angle.FromRadians(System.Math.Atan2(s, c));
            // The axis row and the axis column must each match the unit vector along that axis.
            for (int i = 0; i < 3; i++) {
                if (System.Math.Abs(GetEntry(axis, i) - (i == axis ? 1d : 0d)) > tolerance
                    || System.Math.Abs(GetEntry(i, axis) - (i == axis ? 1d : 0d)) > tolerance) {
                    return false;
                }
            }
            // The rest of the block must repeat c and -s where InitRotation puts them and have
            // unit length; diag(2, 2, 1) tested about z gives c = 2, s = 0 and c*c + s*s - 1 = 3,
            // so it fails.
            return System.Math.Abs(GetEntry(k, k) - c) <= tolerance
                && System.Math.Abs(GetEntry(j, k) + s) <= tolerance
                && System.Math.Abs(c * c + s * s - 1d) <= tolerance;
        }
    }

    // 3x4 transform: a 3x3 matrix and a translation column, entries held row by row.
    public struct DTransform3d {
        private DMatrix3d matrix;
        private DPoint3d translation;

        /// <summary>
        /// Takes the transform row by row, each row's three matrix entries followed by its
        /// translation component.
        /// </summary>
        public void Init(double a00, double a01, double a02, double tx, double a10, double a11, double a12, double ty, double a20, double a21, double a22, double tz) {
            matrix = new DMatrix3d(a00, a01, a02, a10, a11, a12, a20, a21, a22);
            translation.x = tx;
            translation.y = ty;
            translation.z = tz;
        }
    }
}
