/*
 * Holds eight view orientations as rotation matrices with display names, indexed 1 to 8, and
 * recognizes whether a matrix is one of them turned about a single coordinate axis. The static
 * constructor fills all the tables. GetStandard and GetStandardName map an index to a matrix or a
 * name, falling back to identity or a fixed non-standard name. IsRotationFromStandardView tries
 * candidate views through the two private Parse helpers until one matches.
 * RotationFromStandardView builds a matrix from an axis, an angle and a view index of the kind
 * that test reports.
 */
namespace Bentley.Geometry.Mdl {
    public struct MSViews {
        /// <summary>
        /// Square roots of 2/3, 1/2, 1/3 and 1/6, used as entries of the Iso and RightIso matrices.
        /// </summary>
        private static double s2_3;
        private static double s1_2;
        private static double s1_3;
        private static double s1_6;
        /// <summary>
        /// Names follow the STANDARDVIEW_ indices, shifted down by one.
        /// </summary>
        private static string[] StandardViewName;
        private static string NullViewName;
        public static DMatrix3d Top;
        public static DMatrix3d Bottom;
        public static DMatrix3d Left;
        public static DMatrix3d Right;
        public static DMatrix3d Front;
        public static DMatrix3d Back;
        public static DMatrix3d Iso;
        public static DMatrix3d RightIso;
        /// <summary>
        /// Assigned 1 through 8 in the static constructor. 0 and anything above 8 name no standard
        /// view.
        /// </summary>
        public static int STANDARDVIEW_Top;
        public static int STANDARDVIEW_Bottom;
        public static int STANDARDVIEW_Left;
        public static int STANDARDVIEW_Right;
        public static int STANDARDVIEW_Front;
        public static int STANDARDVIEW_Back;
        public static int STANDARDVIEW_Iso;
        public static int STANDARDVIEW_RightIso;
        private static int NUM_STANDARDVIEW;
        public static string GetStandardName(int viewIndex) {
            int nameIndex = viewIndex - 1;
            // Casting to uint folds both range checks into one test. viewIndex 0 gives -1, which
            // becomes a huge unsigned value above 7, and viewIndex 9 gives 8, so both return
            // NullViewName.
            if ((uint)nameIndex <= 7u) {
                return StandardViewName[nameIndex];
            }
            return NullViewName;
        }
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public static bool GetStandard(out DMatrix3d Matrix, int index) {
            // Shifting by one makes the cases follow the STANDARDVIEW_ numbering, so index 7
            // yields Iso. An out-of-range index still sets Matrix to identity, as the out
            // parameter requires, and reports false.
            switch (index - 1) {
            case 0:
                Matrix = Top;
                return true;
            case 1:
                Matrix = Bottom;
                return true;
            case 2:
                Matrix = Left;
                return true;
            case 3:
                Matrix = Right;
                return true;
            case 4:
                Matrix = Front;
                return true;
            case 5:
                Matrix = Back;
                return true;
            case 6:
                Matrix = Iso;
                return true;
            case 7:
                Matrix = RightIso;
                return true;
            default:
                Matrix = DMatrix3d.Identity;
                return false;
            }
        }
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        private static bool ParseRotationFromStandardView(DMatrix3d matrix, int pivotRow, int pivotCol, double a00, int viewId, out int viewIdOut, out int axisIdOut, out Angle angleOut) {
            viewIdOut = 0;
            axisIdOut = 0;
            angleOut = default(Angle);
            int i;
            // Geometry.SmallAngle serves as an absolute tolerance on matrix entries, which lie
            // between -1 and 1 for a rotation.
            double tolerance = Geometry.SmallAngle;
            if (System.Math.Abs(matrix.GetEntry(pivotRow, pivotCol) - a00) > tolerance) {
                return false;
            }
            i = 0;
            do {
                // One pass over i checks column pivotCol and row pivotRow together, skipping the
                // pivot itself in each.
                if (i != pivotRow && System.Math.Abs(matrix.GetEntry(i, pivotCol)) > tolerance) {
                    return false;
                }
                if (i != pivotCol && System.Math.Abs(matrix.GetEntry(pivotRow, i)) > tolerance) {
                    return false;
                }
                i = i + 1;
            } while (i < 3);
            Angle rotationAngle;
            DMatrix3d rotation, standardTranspose, standard;
            standard = default(DMatrix3d);
            standardTranspose = default(DMatrix3d);
            rotation = default(DMatrix3d);
            GetStandard(out standard, viewId);
            standardTranspose.TransposeOf(ref standard);
            rotation.ProductOf(ref matrix, ref standardTranspose);
            rotationAngle = default(Angle);
            // pivotRow picks the axis: row 0 means a turn in the YZ plane, row 1 the ZX plane and
            // row 2 the XY plane. Such a turn leaves that row of the standard unchanged, which is
            // what the earlier checks require. axisIdOut reports pivotRow as the axis number.
            if (pivotRow == 0 && rotation.IsYZRotation(out rotationAngle) || (pivotRow == 1 && rotation.IsZXRotation(out rotationAngle) || pivotRow == 2 && rotation.IsXYRotation(out rotationAngle))) {
                viewIdOut = viewId;
                axisIdOut = pivotRow;
                angleOut = rotationAngle;
                return true;
            }
            return false;
        }
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        private static bool ParseRotationFromMatrix(ref DMatrix3d matrixRV, DMatrix3d matrixV, int pivotRow, int viewId, out int viewIdOut, out int axisIdOut, out Angle angleOut) {
            viewIdOut = 0;
            axisIdOut = 0;
            angleOut = default(Angle);
            double tolerance = Geometry.SmallAngle;
            Angle rotationAngle;
            DMatrix3d rotation;
            DVector3d viewRow;
            DVector3d rotatedRow = matrixRV.GetRow(pivotRow);
            viewRow = matrixV.GetRow(pivotRow);
            if (rotatedRow.MaxAbsDiff(ref viewRow) > tolerance) {
                return false;
            }
            rotation = default(DMatrix3d);
            // Forms matrixRV times the transpose of matrixV, the turn that carries the view matrix
            // to the given one, and tests it for a turn about the axis named by pivotRow.
            rotation.ProductOfDMatrix3dDMatrix3dTranspose(ref matrixRV, ref matrixV);
            rotationAngle = default(Angle);
            if (pivotRow == 0 && rotation.IsYZRotation(out rotationAngle) || (pivotRow == 1 && rotation.IsZXRotation(out rotationAngle) || pivotRow == 2 && rotation.IsXYRotation(out rotationAngle))) {
                viewIdOut = viewId;
                axisIdOut = pivotRow;
                angleOut = rotationAngle;
                return true;
            }
            return false;
        }
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public static bool IsRotationFromStandardView(ref DMatrix3d matrix, out int rotationAxis, out Angle angle, out int viewIndex) {
            // Tests all three axes.
            return IsRotationFromStandardView(ref matrix, out rotationAxis, out angle, out viewIndex, true, true, true);
        }
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public static bool IsRotationFromStandardView(ref DMatrix3d matrix, out int rotationAxis, out Angle angle, out int viewIndex, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool testX, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool testY, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool testZ) {
            // The outputs stay zero when nothing matches, because each helper also resets them
            // before it can fail.
            rotationAxis = 0;
            angle = default(Angle);
            viewIndex = 0;
            int result;
            // Candidates are tried in a fixed order with short-circuiting, so the first match sets
            // the outputs. The order is Z-axis turns of Top, Front, Right, Left, Back, Bottom, Iso
            // and RightIso, then X-axis turns of Top, Right, Left and Back, then Y-axis turns of
            // Top, Front and Bottom. Views left out of a group share the pivot row of one listed,
            // so a Front turned about X is reported as a turned Top.
            if (testZ && (ParseRotationFromStandardView(matrix, 2, 2, 1d, 1, out viewIndex, out rotationAxis, out angle) || ParseRotationFromStandardView(matrix, 2, 1, -1d, 5, out viewIndex, out rotationAxis, out angle) || ParseRotationFromStandardView(matrix, 2, 0, 1d, 4, out viewIndex, out rotationAxis, out angle) || ParseRotationFromStandardView(matrix, 2, 0, -1d, 3, out viewIndex, out rotationAxis, out angle) || ParseRotationFromStandardView(matrix, 2, 1, 1d, 6, out viewIndex, out rotationAxis, out angle) || ParseRotationFromStandardView(matrix, 2, 2, -1d, 2, out viewIndex, out rotationAxis, out angle) || ParseRotationFromMatrix(ref matrix, Iso, 2, 7, out viewIndex, out rotationAxis, out angle) || ParseRotationFromMatrix(ref matrix, RightIso, 2, 8, out viewIndex, out rotationAxis, out angle)) || (testX && (ParseRotationFromStandardView(matrix, 0, 0, 1d, 1, out viewIndex, out rotationAxis, out angle) || ParseRotationFromStandardView(matrix, 0, 1, 1d, 4, out viewIndex, out rotationAxis, out angle) || ParseRotationFromStandardView(matrix, 0, 1, -1d, 3, out viewIndex, out rotationAxis, out angle) || ParseRotationFromStandardView(matrix, 0, 0, -1d, 6, out viewIndex, out rotationAxis, out angle)) || testY && (ParseRotationFromStandardView(matrix, 1, 1, 1d, 1, out viewIndex, out rotationAxis, out angle) || ParseRotationFromStandardView(matrix, 1, 2, 1d, 5, out viewIndex, out rotationAxis, out angle) || ParseRotationFromStandardView(matrix, 1, 1, -1d, 2, out viewIndex, out rotationAxis, out angle)))) {
                result = 1;
            } else {
                result = 0;
            }
            return (byte)result != 0;
        }
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public static bool RotationFromStandardView(out DMatrix3d matrix, int rotationAxis, Angle angle, int viewIndex) {
            DMatrix3d rotation;
            rotation = default(DMatrix3d);
            DMatrix3d standard;
            standard = default(DMatrix3d);
            if (GetStandard(out standard, viewIndex)) {
                rotation = DMatrix3d.Identity;
                rotation.InitRotation(rotationAxis, angle);
                matrix = default(DMatrix3d);
                matrix.ProductOf(ref rotation, ref standard);
                return true;
            }
            matrix = DMatrix3d.Identity;
            return false;
        }
        static MSViews() {
            NUM_STANDARDVIEW = 8;
            STANDARDVIEW_RightIso = 8;
            STANDARDVIEW_Iso = 7;
            STANDARDVIEW_Back = 6;
            STANDARDVIEW_Front = 5;
            STANDARDVIEW_Right = 4;
            STANDARDVIEW_Left = 3;
            STANDARDVIEW_Bottom = 2;
            STANDARDVIEW_Top = 1;
            s2_3 = System.Math.Sqrt(0.6666666666666666);
            s1_2 = System.Math.Sqrt(0.5);
            s1_3 = System.Math.Sqrt(0.3333333333333333);
            s1_6 = System.Math.Sqrt(0.16666666666666666);
            StandardViewName = new string[8];
            StandardViewName[0] = "Top";
            StandardViewName[1] = "Bottom";
            StandardViewName[2] = "Left";
            StandardViewName[3] = "Right";
            StandardViewName[4] = "Front";
            StandardViewName[5] = "Back";
            StandardViewName[6] = "Iso";
            StandardViewName[7] = "RightIso";
            NullViewName = "NonStandardViewMatrix";
            // The pivots in IsRotationFromStandardView depend on these entries. For example,
            // Bottom's (1,1) and (2,2) entries must be -1, and Front's row 1 must hold 1 in column
            // 2, so changing a matrix here means changing its pivot there.
            Top = new DMatrix3d(1d);
            Bottom = new DMatrix3d(1d, -1d, -1d);
            Left = new DMatrix3d(0d, -1d, 0d, 0d, 0d, 1d, -1d, 0d, 0d);
            Right = new DMatrix3d(0d, 1d, 0d, 0d, 0d, 1d, 1d, 0d, 0d);
            Front = new DMatrix3d(1d, 0d, 0d, 0d, 0d, 1d, 0d, -1d, 0d);
            Back = new DMatrix3d(-1d, 0d, 0d, 0d, 0d, 1d, 0d, 1d, 0d);
            // Iso and RightIso rows are orthonormal. Iso's second row gives 1/6 + 1/6 + 2/3 = 1,
            // and its first two rows give s1_2*s1_6 - s1_2*s1_6 + 0 = 0.
            Iso = new DMatrix3d(s1_2, -s1_2, 0d, s1_6, s1_6, s2_3, -s1_3, -s1_3, s1_3);
            RightIso = new DMatrix3d(s1_2, s1_2, 0d, -s1_6, s1_6, s2_3, s1_3, -s1_3, s1_3);
        }
    }
}
