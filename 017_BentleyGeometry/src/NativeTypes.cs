// The native geometry structs that Convert copies from and to: sequential doubles, in the order Convert reads them.
// _dMatrix3d and _dTransform3d hold columns; rotMatrix and transform hold rows.

public struct _dPoint2d { public double x, y; }
public struct _dPoint3d { public double x, y, z; }
public struct _dVec2d { public double x, y; }
public struct _dVec3d { public double x, y, z; }
public struct _dRange3d { public _dPoint3d low, high; }
public struct _dEllipse3d {
    public _dPoint3d center;
    public _dVec3d vector0, vector90;
    public double start, sweep;
}
public struct _dMatrix3d { public _dVec3d column0, column1, column2; }
public struct _dTransform3d { public _dVec3d column0, column1, column2; public _dPoint3d translation; }
public unsafe struct rotMatrix { public fixed double form3d[9]; }
public unsafe struct transform { public fixed double form3d[12]; }
