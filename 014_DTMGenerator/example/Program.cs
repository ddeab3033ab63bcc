// The host's part: creates the DTMBuilder class by its name, as the host creates the COM class, and asks it to
// publish the borehole points of an XYZ file as a LandXML terrain surface.
// Usage: DTMGeneratorExample <boreholes.xyz> <out.xml> <project name> [metric|imperial]
using System;
using DTMGenerator;

class Program
{
    static int Main(string[] args)
    {
        Type type = Type.GetType("DTMGenerator.DTMBuilder, DTMGenerator");
        IDTMBuilder builder = (IDTMBuilder)Activator.CreateInstance(type);
        bool isMetric = args.Length < 4 || args[3] != "imperial";
        bool published = builder.PublishDTM(args[0], args[1], args[2], isMetric);
        Console.WriteLine("PublishDTM: {0}", published);
        return published ? 0 : 1;
    }
}
