// The caller's part: reads X/Y pairs from the arguments ("x,y x,y ...") or from a text file of one pair a line,
// asks CPolylineDetection whether the polyline crosses itself, and prints the result and the two segment keys.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PolylineUtil;

class Program
{
    static int Main(string[] args)
    {
        IEnumerable<string> pairs = args.Length == 1 && File.Exists(args[0]) ? File.ReadAllLines(args[0]) : args;
        var points = pairs.Where(p => p.Trim().Length > 0)
            .Select(p => p.Split(new[] { ',', ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries).Select(double.Parse).ToArray()).ToList();
        double[] x = points.Select(p => p[0]).ToArray();
        double[] y = points.Select(p => p[1]).ToArray();
        int numPoints = x.Length, first = 0, second = 0;
        bool crossed = new CPolylineDetection().DetectCrossedPolyline(ref x, ref y, ref numPoints, ref first, ref second);
        Console.WriteLine("crossed: {0}", crossed);
        Console.WriteLine("first key: {0}, second key: {1}", first, second);
        return 0;
    }
}
