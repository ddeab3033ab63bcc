// The iModel engine's part: starts the CAD program stand-in with a 3D (or 2D) design file, finds the plug-in in
// gINTPlugin.dll by its [IModelCreateExtension] attribute, hands it the borehole XML file as credentials, calls
// Create, and prints what the saved design file holds.
// Usage: gINTPluginExample <borehole.xml> <schema file> <design file> [2d]
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Bentley.Interop.MicroStationDGN;
using Bentley.IModelToolkit.Api;
using Bentley.MicroStation.InteropServices;

class Program
{
    static int Main(string[] args)
    {
        ApplicationClass app = new ApplicationClass();
        DesignFile dgn = app.OpenDesignFile(Path.GetFullPath(args[2]), !(args.Length > 3 && args[3] == "2d"));
        Utilities.ComApp = app;

        Assembly plugins = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "gINTPlugin.dll"));
        Type type = plugins.GetTypes().First(t => t.GetCustomAttributes(typeof(IModelCreateExtensionAttribute), false).Length > 0);
        IIModelCreate plugin = (IIModelCreate)Activator.CreateInstance(type);
        Console.WriteLine("plug-in: {0}", ((IIModelEnginePlugin)plugin).GetIdentifier());

        ExtendedData data = new ExtendedData();
        data.Credentials["BOREHOLEINFORMATION"] = Path.GetFullPath(args[0]);
        bool created = plugin.Create(dgn.FullName, Path.GetFullPath(args[1]), 2, 0, "Back end", "1.0", data);
        Console.WriteLine("Create: {0}", created);
        if (File.Exists(dgn.SavedFileName))
            Console.WriteLine(File.ReadAllText(dgn.SavedFileName));
        return created ? 0 : 1;
    }
}
