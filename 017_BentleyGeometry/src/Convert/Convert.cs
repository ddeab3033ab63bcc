/*
 * Copies geometry values between managed structs and native memory blocks by reading and writing
 * doubles at fixed byte offsets. ToManaged overloads read through a native pointer into an out
 * struct, and ToNative overloads write a managed struct's fields through a native pointer. The
 * ellipse and range converters hand their point and vector parts to the point and vector overloads
 * at offsets 0, 24 and 48, since each such part is three 8-byte doubles. Angles cross the boundary
 * as plain radians.
 */
namespace Bentley.Geometry.Convert {
    public struct Convert {
        /// <summary>
        /// The native ellipse spans 88 bytes: center at 0, the two axis vectors at 24 and 48, then
        /// start and sweep angles in radians at 72 and 80. src must cover all of it.
        /// </summary>
        public static unsafe void ToManaged(out DEllipse3d dest, global::_dEllipse3d* src) {
            ToManaged(out dest.mCenter, (global::_dPoint3d*)src);
            ToManaged(out dest.mVector0, (global::_dVec3d*)((nint)src + 24));
            ToManaged(out dest.mVector90, (global::_dVec3d*)((nint)src + 48));
            Angle sweepAngle;
            Angle startAngle = Angle.FromRadians(*(double*)((nint)src + 72));
            dest.mStartAngle = startAngle;
            sweepAngle = Angle.FromRadians(*(double*)((nint)src + 80));
            dest.mSweepAngle = sweepAngle;
        }
        /// <summary>
        /// The native range is two points back to back, low at 0 and high at 24, 48 bytes in all.
        /// </summary>
        public static unsafe void ToManaged(out DRange3d dest, global::_dRange3d* src) {
            ToManaged(out dest.low, (global::_dPoint3d*)src);
            ToManaged(out dest.high, (global::_dPoint3d*)((nint)src + 24));
        }
        public static unsafe void ToManaged(out DTransform3d dest, global::_dTransform3d* src) {
            dest = new DTransform3d();
            // Reads twelve doubles (96 bytes) with a stride of three: the first four arguments
            // come from offsets 0, 24, 48 and 72, then the run repeats from 8 and from 16. The
            // transform* overload passes the same twelve slots in plain memory order, so the two
            // native types place their entries differently.
            dest.Init(*(double*)src, *(double*)((nint)src + 24), *(double*)((nint)src + 48), *(double*)((nint)src + 72), *(double*)((nint)src + 8), *(double*)((nint)src + 32), *(double*)((nint)src + 56), *(double*)((nint)src + 80), *(double*)((nint)src + 16), *(double*)((nint)src + 40), *(double*)((nint)src + 64), *(double*)((nint)src + 88));
        }
        public static unsafe void ToManaged(out DMatrix3d dest, global::_dMatrix3d* src) {
            dest = new DMatrix3d();
            // Same stride-of-three gather as the _dTransform3d overload, over nine doubles (72
            // bytes). The rotMatrix overload instead reads them in memory order.
            dest.Init(*(double*)src, *(double*)((nint)src + 24), *(double*)((nint)src + 48), *(double*)((nint)src + 8), *(double*)((nint)src + 32), *(double*)((nint)src + 56), *(double*)((nint)src + 16), *(double*)((nint)src + 40), *(double*)((nint)src + 64));
        }
        public static unsafe void ToManaged(out DTransform3d dest, global::transform* src) {
            dest = new DTransform3d();
            // Twelve consecutive doubles, offsets 0 through 88, go to Init in the order they sit
            // in memory.
            dest.Init(*(double*)src, *(double*)((nint)src + 8), *(double*)((nint)src + 16), *(double*)((nint)src + 24), *(double*)((nint)src + 32), *(double*)((nint)src + 40), *(double*)((nint)src + 48), *(double*)((nint)src + 56), *(double*)((nint)src + 64), *(double*)((nint)src + 72), *(double*)((nint)src + 80), *(double*)((nint)src + 88));
        }
        public static unsafe void ToManaged(out DMatrix3d dest, global::rotMatrix* src) {
            dest = new DMatrix3d();
            dest.Init(*(double*)src, *(double*)((nint)src + 8), *(double*)((nint)src + 16), *(double*)((nint)src + 24), *(double*)((nint)src + 32), *(double*)((nint)src + 40), *(double*)((nint)src + 48), *(double*)((nint)src + 56), *(double*)((nint)src + 64));
        }
        /// <summary>
        /// Two-component types are 16 bytes, with x at 0 and y at 8. The three-component types add
        /// z at 16, for 24 bytes.
        /// </summary>
        public static unsafe void ToManaged(out DVector2d dest, global::_dVec2d* src) {
            dest.x = *(double*)src;
            dest.y = *(double*)((nint)src + 8);
        }
        public static unsafe void ToManaged(out DVector3d dest, global::_dVec3d* src) {
            dest.x = *(double*)src;
            dest.y = *(double*)((nint)src + 8);
            dest.z = *(double*)((nint)src + 16);
        }
        public static unsafe void ToManaged(out DPoint2d dest, global::_dPoint2d* src) {
            dest.x = *(double*)src;
            dest.y = *(double*)((nint)src + 8);
        }
        public static unsafe void ToManaged(out DPoint3d dest, global::_dPoint3d* src) {
            dest.x = *(double*)src;
            dest.y = *(double*)((nint)src + 8);
            dest.z = *(double*)((nint)src + 16);
        }
        /// <summary>
        /// Mirrors the ellipse ToManaged and writes the same 88-byte layout, so dest must point to
        /// writable memory of at least that size. The angles are stored as raw radians, so a
        /// 90-degree sweep lands at offset 80 as about 1.5708.
        /// </summary>
        public static unsafe void ToNative([System.Runtime.InteropServices.Out] global::_dEllipse3d* dest, ref DEllipse3d src) {
            ToNative((global::_dPoint3d*)dest, ref src.mCenter);
            ToNative((global::_dVec3d*)((nint)dest + 24), ref src.mVector0);
            ToNative((global::_dVec3d*)((nint)dest + 48), ref src.mVector90);
            Angle sweepAngle;
            Angle startAngle = src.mStartAngle;
            *(double*)((nint)dest + 72) = startAngle.Radians;
            sweepAngle = src.mSweepAngle;
            *(double*)((nint)dest + 80) = sweepAngle.Radians;
        }
        /// <summary>
        /// Writes low and then high into the 48-byte native range by reusing the point writer.
        /// </summary>
        public static unsafe void ToNative([System.Runtime.InteropServices.Out] global::_dRange3d* dest, ref DRange3d src) {
            ToNative((global::_dPoint3d*)dest, ref src.low);
            ToNative((global::_dPoint3d*)((nint)dest + 24), ref src.high);
        }
        public static unsafe void ToNative([System.Runtime.InteropServices.Out] global::_dVec2d* dest, ref DVector2d src) {
            *(double*)dest = src.x;
            *(double*)((nint)dest + 8) = src.y;
        }
        public static unsafe void ToNative([System.Runtime.InteropServices.Out] global::_dVec3d* dest, ref DVector3d src) {
            *(double*)dest = src.x;
            *(double*)((nint)dest + 8) = src.y;
            *(double*)((nint)dest + 16) = src.z;
        }
        public static unsafe void ToNative([System.Runtime.InteropServices.Out] global::_dPoint2d* dest, ref DPoint2d src) {
            *(double*)dest = src.x;
            *(double*)((nint)dest + 8) = src.y;
        }
        /// <summary>
        /// Each writer touches only the bytes of its own type, so memory around dest past that size
        /// is left as it was.
        /// </summary>
        public static unsafe void ToNative([System.Runtime.InteropServices.Out] global::_dPoint3d* dest, ref DPoint3d src) {
            *(double*)dest = src.x;
            *(double*)((nint)dest + 8) = src.y;
            *(double*)((nint)dest + 16) = src.z;
        }
    }
}
