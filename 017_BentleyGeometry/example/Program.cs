// The caller's part: prints the eight standard views with their matrices, then turns a standard view by the angle
// given on the command line (degrees; optional view number 1-8, default 1 Top, and axis 0-2, default 2 = z)
// and asks MSViews which standard view and turn the matrix is.
using System;
using System.Globalization;
using Bentley.Geometry;
using Bentley.Geometry.Mdl;

class Program
{
    static int Main(string[] args)
    {
        for (int view = 1; view <= 8; view++)
        {
            MSViews.GetStandard(out DMatrix3d m, view);
            Console.WriteLine("{0} {1}", view, MSViews.GetStandardName(view));
            for (int row = 0; row < 3; row++)
                Console.WriteLine("    {0,9:F6} {1,9:F6} {2,9:F6}", m.GetEntry(row, 0), m.GetEntry(row, 1), m.GetEntry(row, 2));
        }
        if (args.Length == 0)
            return 0;

        double degrees = double.Parse(args[0], CultureInfo.InvariantCulture);
        int standard = args.Length > 1 ? int.Parse(args[1]) : 1;
        int axis = args.Length > 2 ? int.Parse(args[2]) : 2;
        if (!MSViews.RotationFromStandardView(out DMatrix3d turned, axis, Angle.FromRadians(degrees * Math.PI / 180d), standard))
        {
            Console.WriteLine("no standard view {0}", standard);
            return 1;
        }
        Console.WriteLine("{0} turned by {1} degrees about axis {2}:", MSViews.GetStandardName(standard), degrees, axis);
        for (int row = 0; row < 3; row++)
            Console.WriteLine("    {0,9:F6} {1,9:F6} {2,9:F6}", turned.GetEntry(row, 0), turned.GetEntry(row, 1), turned.GetEntry(row, 2));
        if (MSViews.IsRotationFromStandardView(ref turned, out int foundAxis, out Angle angle, out int foundView))
            Console.WriteLine("recognised: {0} turned by {1} degrees about axis {2}", MSViews.GetStandardName(foundView), Math.Round(angle.Radians * 180d / Math.PI, 9), foundAxis);
        else
            Console.WriteLine("not recognised as a turned standard view");
        return 0;
    }
}
