/*
 * Runs the toolbar inside a simulated host application and checks its behaviour end to end:
 * building the gINT layer from a two-project export, selecting with the tool by box and click, the
 * context menu, the parameter strings that reach the host's gINT object, zooming, baseline
 * picking, and the string helpers. Each test starts from StartHost, which resets every static the
 * toolbar keeps, and most then call AddGintLayer to get five boreholes on the map. Tests drive the
 * tool through Pixel, Click and Drag, which turn map coordinates into mouse events, and read
 * results from ArcGISUtilities.SelectedFeatures or from clsGintActiveX.Calls, the record of calls
 * into the host.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using gINT8;
using gINTArcGISToolbar;
using NUnit.Framework;

[TestFixture]
public class ToolbarTests
{
    private const string Password = "Bore#hole42";
    private MxApplication app;
    private IMxDocument doc;
    private string dir;

    // The GIS program with the extension loaded, and the gINT layer over the host's export of two projects
    // (B-1..B-3 in North.gpj, S-1 and S-2 in South.gpj), reached through the enterprise login.
    [SetUp]
    public void StartHost()
    {
        // Both project files are rewritten on every setup, so a test that changes them cannot
        // affect the next one.
        dir = Path.Combine(Path.GetTempPath(), "gINTToolbarTests");
        Directory.CreateDirectory(dir);
        File.WriteAllText(Path.Combine(dir, "North.gpj"), "PointID,East,North\nB-1,1000,1500\nB-2,1100,1550\nB-3,1200,1600\n");
        File.WriteAllText(Path.Combine(dir, "South.gpj"), "PointID,East,North\nS-1,1000,1000\nS-2,1150,1100\n");
        // These statics outlive a single test; without this reset a selection, baseline or project
        // list left by one test would leak into the next.
        ArcGISUtilities.SelectedFeatures.Clear();
        ArcGISUtilities.BaselineLayer = null;
        gINTSelectionTool.ClosestBorehole = -1;
        gINT.GPJList = "";
        clsGintActiveX.Calls.Clear();
        // A null project selection is what LocalImport_CancelledProjectSelectionKeepsTheLayer
        // relies on to make the project dialog behave as cancelled.
        clsGintActiveX.ProjectSelection = null;
        app = new MxApplication();
        app.LoadExtension(new gINTExtension());
        app.NewDocument();
        doc = (IMxDocument)app.Document;
    }

    [TearDown]
    public void StopHost() { app.Shutdown(); }

    // The host's enterprise database (gINT's export of both projects); the user imports it, logging in in gINT's dialog.
    private void AddGintLayer()
    {
        // The project paths are joined with CRLF, one per line, before being passed by reference
        // to the export call.
        string gpj = Path.Combine(dir, "North.gpj") + "\r\n" + Path.Combine(dir, "South.gpj");
        string geo = new clsGintActiveX().IntegrateProjectsGeoDataFnS(ref gpj, "POINT", "East", "North");
        // The host's login dialog answers with this array, so the import command connects without
        // user input.
        clsGintActiveX.EnterpriseLogin = new[] { "127.0.0.1", geo, "1", "gisuser", Password, "SQLOLEDB", "Driver=SQLite3;Database=" + geo };
        Command(typeof(ImportEntPrjCmd)).OnClick();
        // Clears the calls made during import so that each test's assertions on Calls[0] see only
        // its own work.
        clsGintActiveX.Calls.Clear();
    }

    private ESRI.ArcGIS.SystemUI.ICommand Command(Type type)
    {
        // Commands are created by their COM GUID in braces, the same way the host loads them from
        // a menu.
        return app.CreateCommand(new UIDClass { Value = type.GUID.ToString("B") });
    }

    private int[] Pixel(double x, double y)
    {
        IEnvelope b = doc.ActiveView.ScreenDisplay.DisplayTransformation.VisibleBounds;
        // Maps a map point onto an 800 by 600 screen with y flipped, because screen rows grow
        // downward while map y grows upward.
        return new[] { (int)Math.Round((x - b.XMin) / b.Width * 800), (int)Math.Round((b.YMax - y) / b.Height * 600) };
    }

    private void Drag(double x1, double y1, double x2, double y2, int shift)
    {
        int[] a = Pixel(x1, y1), b = Pixel(x2, y2);
        app.MouseDown(1, shift, a[0], a[1]);
        app.MouseMove(1, shift, b[0], b[1]);
        app.MouseUp(1, shift, b[0], b[1]);
    }

    private void Click(double x, double y, int shift)
    {
        int[] a = Pixel(x, y);
        app.MouseDown(1, shift, a[0], a[1]);
        app.MouseUp(1, shift, a[0], a[1]);
    }

    private string Selected()
    {
        // Returns the PointIDs of the selected boreholes sorted and space-joined, so assertions do
        // not depend on selection order.
        return string.Join(" ", ArcGISUtilities.SelectedFeatures.Values.Cast<IFeature>()
            .Select(f => (string)f.get_Value(f.Fields.FindField("PointID"))).OrderBy(s => s));
    }

    private static int Leaves(ICommandBar bar)
    {
        int n = 0;
        // Counts only leaf items, recursing into each submenu, so nested menus are measured by
        // their clickable commands.
        for (int i = 0; i < bar.Count; i++) n += bar.get_Item(i).SubMenu == null ? 1 : Leaves(bar.get_Item(i).SubMenu);
        return n;
    }

    private gINTSelectionTool SelectTool()
    {
        gINTSelectionTool tool = (gINTSelectionTool)Command(typeof(gINTSelectionTool));
        app.SelectTool(tool);
        return tool;
    }

    [Test]
    public void BuildsLayerFromExport_SavesAndLoadsSettings()
    {
        AddGintLayer();
        IFeatureLayer layer = (IFeatureLayer)doc.FocusMap.get_Layer(0);
        IFeatureCursor boreholes = layer.FeatureClass.Search(null, false);
        int count = 0;
        while (boreholes.NextFeature() != null) count++;
        // Three boreholes from North.gpj plus two from South.gpj give five features.
        Assert.AreEqual(5, count);
        Assert.IsInstanceOf<gINTRenderer>(((IGeoFeatureLayer)layer).Renderer);
        // The layer name holds the settings separated by semicolons; field 0 marks the layer and
        // field 4 holds the encrypted password.
        string[] name = layer.Name.Split(';');
        Assert.AreEqual("gINT", name[0]);
        Assert.AreEqual(Password, gINT.DecryptString(name[4]));
        string mxd = Path.Combine(dir, "site.mxd");
        app.SaveDocument(mxd);
        // The saved document must not contain the plain password anywhere in its bytes.
        Assert.IsFalse(Encoding.UTF8.GetString(File.ReadAllBytes(mxd)).Contains(Password));

        // The statics are cleared so that the assertions after reopening can only pass if the
        // settings are read back from the saved layer.
        gINT.sEntPassword = "";
        gINT.isEnterpriseDatabase = false;
        app.OpenDocument(mxd);
        Assert.IsTrue(gINT.isEnterpriseDatabase);
        Assert.AreEqual(Password, gINT.sEntPassword);
        Assert.AreEqual(1, doc.FocusMap.LayerCount);
        Assert.IsTrue(ArcGISUtilities.IsGintEnterpriseDatabase());
    }

    [Test]
    public void SelectsByBoxAndClick_AndBuildsTheContextMenu()
    {
        AddGintLayer();
        SelectTool();
        // A drag with no modifier replaces the selection with the boreholes inside the box, here
        // the three North ones.
        Drag(950, 1450, 1250, 1650, 0);
        Assert.AreEqual("B-1 B-2 B-3", Selected());
        // Shift value 1 adds the clicked borehole, S-1 at (1000, 1000), to the selection.
        Click(1000, 1000, 1);
        Assert.AreEqual("B-1 B-2 B-3 S-1", Selected());
        // Shift value 4 removes the clicked borehole, B-2, from the selection.
        Click(1100, 1550, 4);
        Assert.AreEqual("B-1 B-3 S-1", Selected());
        Drag(950, 950, 1050, 1050, 0);
        Assert.AreEqual("S-1", Selected());

        int[] p = Pixel(1150, 1100);
        // A right-button press (button 2) records the borehole nearest the cursor, S-2, and opens
        // the context menu.
        app.MouseDown(2, 0, p[0], p[1]);
        Assert.AreEqual(5, gINTSelectionTool.ClosestBorehole);
        Assert.AreEqual(28, Leaves(((CommandBarsClass)app.Document.CommandBars).LastPopup));
    }

    [Test]
    public void CommandsReachTheHostAndActOnTheMap()
    {
        AddGintLayer();
        SelectTool();
        // The box from (950, 950) to (1200, 1150) holds S-1 and S-2 only; the right-click at S-1
        // then makes it the current borehole.
        Drag(950, 950, 1200, 1150, 0);
        int[] s1 = Pixel(1000, 1000);
        app.MouseDown(2, 0, s1[0], s1[1]);
        string db = gINT.Instance().GetEnterpriseConnectionString();
        string head = "<<GIS>><<" + db + ">><<";

        new OutputAllBoreholesCommand().OnClick();
        new TextTableSelectedBoreholesCommand().OnClick();
        new TextDocsCurrentBoreholeCommand().OnClick();
        string[] p = clsGintActiveX.Calls.Select(c => c.DialogID + " " + c.Parameters).ToArray();
        // Each command is expected to send a fixed dialog id followed by a packed string of tagged
        // sections; all-boreholes sends all five, selected sends S-1 and S-2, current sends only
        // S-1.
        Assert.AreEqual("280 " + head + "South.gpj\02,North.gpj\01>><<Log>><<North.gpj|B-1\0North.gpj|B-2\0North.gpj|B-3\0South.gpj|S-1\0South.gpj|S-2>>", p[0]);
        Assert.AreEqual("94 " + head + "South.gpj\02,South.gpj\02>><<TextTbl>><<South.gpj|S-1\0South.gpj|S-2>>", p[1]);
        Assert.AreEqual("154 " + head + "South.gpj\02,North.gpj\01>><<TextDoc>><<South.gpj|S-1>>", p[2]);

        new ZoomToSelectionCommand().OnClick();
        IEnvelope e = doc.ActiveView.Extent;
        // The extent is expected to match the bounds of S-1 and S-2 within two map units.
        Assert.That(new[] { e.XMin, e.YMin, e.XMax, e.YMax }, Is.EqualTo(new[] { 1000.0, 1000, 1150, 1100 }).Within(2.0));
        new ClearSelectionCommand().OnClick();
        Assert.AreEqual(0, ArcGISUtilities.SelectedFeatures.Count);
        // After clearing, nothing drawn on the screen may still use the highlight symbol.
        Assert.IsFalse(((ScreenDisplayClass)doc.ActiveView.ScreenDisplay).Drawn.Any(d => d.Value == ((gINTRenderer)ArcGISUtilities.Renderer).SelectedSymbol));
    }

    [Test]
    public void LocalImport_CancelledProjectSelectionKeepsTheLayer()
    {
        AddGintLayer();
        Command(typeof(ImportPrjCmd)).OnClick();
        // Only the project selection call reaches the host, and the existing layer stays in the
        // map.
        Assert.AreEqual("SelectProjectsFnB", string.Join(" ", clsGintActiveX.Calls.Select(c => c.Member)));
        Assert.AreEqual(1, doc.FocusMap.LayerCount);
    }

    [Test]
    public void About_ReachesTheHost()
    {
        Command(typeof(AboutCmd)).OnClick();
        Assert.AreEqual("AboutArcGISToolbar", clsGintActiveX.Calls.Single().Member);
        StringAssert.EndsWith("|08.30.04.260|gINT Toolbar for ArcGIS|", clsGintActiveX.Calls[0].Parameters);
    }

    [Test]
    public void BaselineMenu_ListsLineLayers_ThePickedOneIsSelectedByCtrlClickAndSentToTheFence()
    {
        AddGintLayer();
        FeatureClass lines = new FeatureClass("Lines", esriGeometryType.esriGeometryPolyline);
        PolylineClass shape = new PolylineClass();
        object missing = Type.Missing;
        // A single line from (950, 1200) to (1250, 1300) passes near (1100, 1250), the point the
        // ctrl-click later uses.
        shape.AddPoint(new PointClass(950, 1200), ref missing, ref missing);
        shape.AddPoint(new PointClass(1250, 1300), ref missing, ref missing);
        lines.CreateFeature().Shape = shape;
        FeatureLayerClass line = new FeatureLayerClass { Name = "Section A", FeatureClass = lines };
        doc.FocusMap.AddLayer(line);

        ICommandBar menu = app.Document.CommandBars.Create("gINT", esriCmdBarType.esriCmdBarTypeMenu);
        menu.Add(new UIDClass { Value = typeof(BaselineLayerMenu).GUID.ToString("B") }, ref missing);
        menu.Popup(0, 0);
        Assert.AreEqual(1, menu.Count);
        Assert.AreEqual("Section A", menu.get_Item(0).Caption);
        menu.get_Item(0).Execute();
        Assert.AreSame(line, ArcGISUtilities.BaselineLayer);

        SelectTool();
        // Shift value 2 (ctrl) selects the feature under the cursor in the baseline layer, not
        // boreholes.
        Click(1100, 1250, 2);
        Assert.AreEqual(1, line.SelectionSet.Count);
        new OutputFenceAllBoreholesCommand().OnClick();
        // The baseline body is 19 characters: 950, 1200, 1250 and 1300 plus one null between x and
        // y and two nulls between points, and 19 is 0x13.
        StringAssert.EndsWith("<<NONE>><<\x13\0950\01200\0\01250\01300>>", clsGintActiveX.Calls[0].Parameters);
    }

    [Test]
    public void Click_SelectsWithinTheEightPixelTolerance()
    {
        AddGintLayer();
        SelectTool();
        int[] b1 = Pixel(1000, 1500);
        // Six pixels from B-1 is inside the tolerance and selects it; ten pixels from S-1 is
        // outside and leaves the selection unchanged.
        app.MouseDown(1, 1, b1[0] + 6, b1[1]);
        app.MouseUp(1, 1, b1[0] + 6, b1[1]);
        Assert.AreEqual("B-1", Selected());
        int[] s1 = Pixel(1000, 1000);
        app.MouseDown(1, 1, s1[0] + 10, s1[1]);
        app.MouseUp(1, 1, s1[0] + 10, s1[1]);
        Assert.AreEqual("B-1", Selected());
    }

    [Test]
    public void ParameterPacking_TrimsValuesAndDropsEmptyOnes()
    {
        gINT.GPJList = " a.gpj\r\nb.gpj ";
        gINT.Instance().OutputBoreholeLog_AllBoreholes();
        gINT.GPJList = "";
        gINT.Instance().OutputBoreholeLog_AllBoreholes();
        // The first section holds the trimmed list; the later sections show "b.gpj " with its
        // trailing space still attached.
        Assert.AreEqual("<<GIS>><<a.gpj,b.gpj>><<a.gpj\0,b.gpj \0>><<Log>><<a.gpj|\0b.gpj |\0>>", clsGintActiveX.Calls[0].Parameters);
        // An empty project list still produces a null terminator in each section.
        Assert.AreEqual("<<GIS>><<\0>><<Log>><<|\0>>", clsGintActiveX.Calls[1].Parameters);
    }

    [Test]
    public void DataFields_CarryTheirLengthInTwoOrSixBytes()
    {
        MethodInfo clip = typeof(gINT).GetMethod("MakeDataClipField", BindingFlags.NonPublic | BindingFlags.Static);
        // Strings shorter than 0xFFFF get a two-byte little-endian length: 5 becomes "\x05\0" and
        // 300 (0x012C) becomes "\x2c\x01".
        Assert.AreEqual("\x05\0POINT", clip.Invoke(null, new object[] { "POINT" }));
        Assert.AreEqual("\x2c\x01" + new string('x', 300), clip.Invoke(null, new object[] { new string('x', 300) }));
        string big = new string('y', 0x10203);
        // A length of 0x10203 is written as the marker FF FF followed by four little-endian bytes
        // 03 02 01 00.
        Assert.AreEqual("\xff\xff\x03\x02\x01\0" + big, clip.Invoke(null, new object[] { big }));
    }

    [Test]
    public void Baseline_IsSentWithNullSeparatorsAndComesBackAsRows()
    {
        AddGintLayer();
        FeatureClass lines = new FeatureClass("Baseline", esriGeometryType.esriGeometryPolyline);
        object missing = Type.Missing;
        foreach (double[] xy in new[] { new[] { 1.0, 2, 3, 4 }, new[] { 5.5, 6 } })
        {
            PolylineClass shape = new PolylineClass();
            for (int i = 0; i < xy.Length; i += 2) shape.AddPoint(new PointClass(xy[i], xy[i + 1]), ref missing, ref missing);
            lines.CreateFeature().Shape = shape;
        }
        FeatureLayerClass baseline = new FeatureLayerClass { FeatureClass = lines };
        baseline.SelectFeatures(null, esriSelectionResultEnum.esriSelectionResultNew, false);
        ArcGISUtilities.BaselineLayer = baseline;

        gINT.Instance().OutputFence_AllBoreholes();
        Assert.AreEqual(160, clsGintActiveX.Calls[0].DialogID);
        // The two features' three points give 15 characters, 0x0f, with points separated by two
        // nulls even across features.
        StringAssert.EndsWith("<<NONE>><<\x0f\01\02\0\03\04\0\05.5\06>>", clsGintActiveX.Calls[0].Parameters);
        // The next call carries the same points as rows, x and y separated by '|' and rows by
        // '\r'.
        StringAssert.EndsWith("\t1|2\r3|4\r5.5|6|>>", clsGintActiveX.Calls[1].Parameters);
    }

    [Test]
    public void Encryption_RoundTripsAndHidesTheText()
    {
        string secret = gINT.EncryptString("pässwörd;42");
        Assert.AreNotEqual("pässwörd;42", secret);
        Assert.AreEqual("pässwörd;42", gINT.DecryptString(secret));
        // Encryption is deterministic: the same input gives the same output on a second call.
        Assert.AreEqual(secret, gINT.EncryptString("pässwörd;42"));
        Assert.AreEqual("", gINT.EncryptString(""));
        Assert.IsNull(gINT.DecryptString(null));
        // Null input and text that is not valid base64 both decrypt to null instead of throwing.
        Assert.IsNull(gINT.DecryptString("not base64!"));
    }
}
