// Does the GIS desktop program's part for the gINT toolbar: loads the extension, puts the toolbar's commands and
// baseline layer menu on a "gINT" menu by their CLSID, opens and saves a document, and drives the menu, the
// selection tool and the context menu's commands as a user would; then prints what the gINT stand-in received.
// With "local", only the local import runs (gINT's export opened through Jet OLE DB, which Mono lacks).
// Usage: gINTArcGISToolbarExample.exe [folder with NorthSite.gpj and SouthSite.gpj] [local]
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Text;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using gINT8;
using gINTArcGISToolbar;

internal static class Program
{
    private static MxApplication app;
    private static ICommandBar gintMenu;

    private static void Main(string[] args)
    {
        string dir = Path.GetFullPath(args.Length > 0 ? args[0] : "006_gINTArcGISToolbar/example");
        string[] projects = { Path.Combine(dir, "NorthSite.gpj"), Path.Combine(dir, "SouthSite.gpj") };

        // 1. Start-up, the gINT menu, the gINT layer from the host's enterprise database, settings saved into a
        // document and loaded back.
        app = new MxApplication();
        app.LoadExtension(new gINTExtension());
        app.NewDocument();
        gintMenu = app.Document.CommandBars.Create("gINT", esriCmdBarType.esriCmdBarTypeMenu);
        object missing = Type.Missing;
        foreach (Type t in new[] { typeof(ImportPrjCmd), typeof(ImportEntPrjCmd), typeof(BaselineLayerMenu), typeof(AboutCmd) })
            gintMenu.Add(new UIDClass { Value = t.GUID.ToString("B") }, ref missing);
        string gpj = string.Join("\r\n", projects);
        IMxDocument doc = (IMxDocument)app.Document;
        if (args.Length > 1 && args[1] == "local")
        {
            // The user picks the two projects in gINT's dialog; gINT exports them; the import opens the export.
            clsGintActiveX.ProjectSelection = new[] { gpj, "POINT", "East", "North" };
            Click("Import gINT Projects");
            Console.WriteLine("local import: " + string.Join("; ", clsGintActiveX.Calls) + "; layers: " + doc.FocusMap.LayerCount);
            return;
        }
        // The host's enterprise database: gINT's own export of the two projects. The user connects to it (user
        // name and password) in gINT's dialog.
        string geo = new clsGintActiveX().IntegrateProjectsGeoDataFnS(ref gpj, "POINT", "East", "North");
        Console.WriteLine("1. host export: " + geo);
        clsGintActiveX.EnterpriseLogin = new[] { "127.0.0.1", geo, "1", "gisuser", "Bore#hole42", "SQLOLEDB", "Driver=SQLite3;Database=" + geo };
        Click("Import gINT Enterprise Projects");
        IFeatureLayer layer = (IFeatureLayer)doc.FocusMap.get_Layer(0);
        Console.WriteLine("   layer: " + layer.Name + " (" + Count(layer.FeatureClass) + " boreholes)");
        string mxd = Path.Combine(Path.GetTempPath(), "gINTExample.mxd");
        app.SaveDocument(mxd);
        Console.WriteLine("   saved " + mxd + "; password in it as plain text: " + Encoding.UTF8.GetString(File.ReadAllBytes(mxd)).Contains("Bore#hole42"));
        gINT.sEntPassword = ""; gINT.sEntConnStr = ""; gINT.isEnterpriseDatabase = false;
        app.OpenDocument(mxd);
        Console.WriteLine("   loaded: enterprise=" + gINT.isEnterpriseDatabase + " user=" + gINT.sEntUserName + " password=" + gINT.sEntPassword
                          + " connection=" + gINT.sEntConnStr + "; layers: " + doc.FocusMap.LayerCount);

        // 2. The selection tool: a box, a shift-click, an alt-click, then a right-click for the context menu.
        gINTSelectionTool tool = (gINTSelectionTool)app.CreateCommand(new UIDClass { Value = "{" + typeof(gINTSelectionTool).GUID + "}" });
        app.SelectTool(tool);
        Console.WriteLine("2. status bar: " + app.StatusBar.get_Message(0));
        Drag(950, 1450, 1250, 1650, 0);
        Console.WriteLine("   box around the north site: " + Selected());
        Click(1000, 1000, 1);
        Console.WriteLine("   shift-click on S-1:        " + Selected());
        Click(1100, 1550, 4);
        Console.WriteLine("   alt-click on B-2:          " + Selected());
        int[] p = Pixel(1150, 1100);
        app.MouseDown(2, 0, p[0], p[1]);
        ICommandBar menu = ((CommandBarsClass)app.Document.CommandBars).LastPopup;
        Console.WriteLine("   right-click on S-2: closest ObjectID " + gINTSelectionTool.ClosestBorehole + ", context menu of " + Leaves(menu).Count() + " commands:");
        for (int i = 0; i < menu.Count; i++)
        {
            ICommandItem item = menu.get_Item(i);
            Console.WriteLine("     " + item.Caption + (item.SubMenu == null ? "" : ": " + string.Join(", ", Leaves(item.SubMenu).Select(c => c.Caption))));
        }

        // 3. The user adds a line layer, picks it in the baseline layer menu and ctrl-drags over its line; then every
        // command of the context menu (and the two current-borehole buttons).
        FeatureClass lines = new FeatureClass("Baseline", esriGeometryType.esriGeometryPolyline);
        IFeature line = lines.CreateFeature();
        PolylineClass shape = new PolylineClass();
        shape.AddPoint(new PointClass(950, 1200), ref missing, ref missing);
        shape.AddPoint(new PointClass(1250, 1300), ref missing, ref missing);
        line.Shape = shape;
        doc.FocusMap.AddLayer(new FeatureLayerClass { Name = "Baseline", FeatureClass = lines });
        gintMenu.Popup(0, 0);
        Console.WriteLine("3. gINT menu: " + string.Join(", ", Leaves(gintMenu).Select(c => c.Caption)));
        Click("Baseline");
        Drag(900, 1150, 1300, 1350, 2);
        clsGintActiveX.DialogAnswers[105] = Path.Combine(dir, "Standard.glb");
        clsGintActiveX.Calls.Clear();
        Console.WriteLine("   commands (recorded by the gINT stand-in):");
        var commands = Leaves(menu).Select(c => c.Command).ToList();
        commands.Add((ESRI.ArcGIS.SystemUI.ICommand)app.CreateCommand(new UIDClass { Value = "{" + typeof(TextDocsCurrentBoreholeCommand).GUID + "}" }));
        commands.Add((ESRI.ArcGIS.SystemUI.ICommand)app.CreateCommand(new UIDClass { Value = "{" + typeof(GraphicTextCurrentBoreholeCommand).GUID + "}" }));
        foreach (var command in commands)
        {
            int before = clsGintActiveX.Calls.Count;
            string extent = Extent(doc.ActiveView.Extent);
            command.OnClick();
            Console.WriteLine("   " + command.GetType().Name + ":");
            foreach (RecordedCall call in clsGintActiveX.Calls.Skip(before))
                Console.WriteLine("     " + call.Member + " " + call.DialogID + " " + call.DialogName + " " + Escape(call.Parameters));
            if (command is ZoomToSelectionCommand || command is ZoomToProjectCommand)
                Console.WriteLine("     extent " + extent + " -> " + Extent(doc.ActiveView.Extent));
            if (command is ClearSelectionCommand || command is SelectProjectCommand)
                Console.WriteLine("     selection: " + Selected());
        }
        Console.WriteLine("   library now: " + gINT.Instance().Library);
        clsGintActiveX.Calls.Clear();
        Click("About gINT Toolbar");
        Console.WriteLine("4. about: " + string.Join("; ", clsGintActiveX.Calls));
        app.Shutdown();
    }

    private static int Count(IFeatureClass fc)
    {
        int n = 0;
        IFeatureCursor c = fc.Search(null, false);
        while (c.NextFeature() != null) n++;
        return n;
    }

    // The user opens the gINT menu and clicks the item with this caption.
    private static void Click(string caption)
    {
        gintMenu.Popup(0, 0);
        Leaves(gintMenu).First(c => c.Caption == caption).Execute();
    }

    // The boreholes the user sees highlighted: drawn with the gINT renderer's selection symbol.
    private static string Selected()
    {
        IMap map = ((IMxDocument)app.Document).FocusMap;
        IGeoFeatureLayer layer = Enumerable.Range(0, map.LayerCount).Select(i => map.get_Layer(i)).OfType<IGeoFeatureLayer>().First(l => l.Name.StartsWith("gINT"));
        ISymbol highlight = ((gINTRenderer)layer.Renderer).SelectedSymbol;
        var points = ((ScreenDisplayClass)((IMxDocument)app.Document).ActiveView.ScreenDisplay).Drawn.Where(d => d.Value == highlight).Select(d => (IPoint)d.Key).ToList();
        var ids = new System.Collections.Generic.List<string>();
        IFeatureCursor c = layer.FeatureClass.Search(null, false);
        for (IFeature f = c.NextFeature(); f != null; f = c.NextFeature())
            if (points.Any(p => p.X == ((IPoint)f.Shape).X && p.Y == ((IPoint)f.Shape).Y)) ids.Add((string)f.get_Value(f.Fields.FindField("PointID")));
        return string.Join(" ", ids.OrderBy(s => s));
    }

    private static int[] Pixel(double x, double y)
    {
        IEnvelope b = ((IMxDocument)app.Document).ActiveView.ScreenDisplay.DisplayTransformation.VisibleBounds;
        return new[] { (int)Math.Round((x - b.XMin) / b.Width * 800), (int)Math.Round((b.YMax - y) / b.Height * 600) };
    }

    private static void Drag(double x1, double y1, double x2, double y2, int shift)
    {
        int[] a = Pixel(x1, y1), b = Pixel(x2, y2);
        app.MouseDown(1, shift, a[0], a[1]);
        app.MouseMove(1, shift, b[0], b[1]);
        app.MouseUp(1, shift, b[0], b[1]);
    }

    private static void Click(double x, double y, int shift)
    {
        int[] a = Pixel(x, y);
        app.MouseDown(1, shift, a[0], a[1]);
        app.MouseUp(1, shift, a[0], a[1]);
    }

    private static System.Collections.Generic.IEnumerable<ICommandItem> Leaves(ICommandBar bar)
    {
        for (int i = 0; i < bar.Count; i++)
        {
            ICommandItem item = bar.get_Item(i);
            if (item.SubMenu == null) yield return item;
            else foreach (ICommandItem sub in Leaves(item.SubMenu)) yield return sub;
        }
    }

    private static string Extent(IEnvelope e)
    {
        return string.Format(System.Globalization.CultureInfo.InvariantCulture, "({0:0.#},{1:0.#})-({2:0.#},{3:0.#})", e.XMin, e.YMin, e.XMax, e.YMax);
    }

    private static string Escape(string s)
    {
        StringBuilder b = new StringBuilder();
        foreach (char c in s) b.Append(c == '\0' ? "\\0" : c == '\r' ? "\\r" : c == '\n' ? "\\n" : c == '\t' ? "\\t" : c < ' ' ? "\\x" + ((int)c).ToString("x2") : c.ToString());
        return b.ToString();
    }
}
