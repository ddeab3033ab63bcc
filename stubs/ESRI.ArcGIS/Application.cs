// Stand-in for the GIS desktop program itself (ESRI.ArcGIS.Framework, .ArcMapUI, .Controls): the application
// with its status bar, selection environment, loaded extensions and current tool; its one document with the
// map, search tolerance, mouse location, command bars and document events. Commands and multi-item menus are
// created from their CLSID (the class carrying that Guid), as the program does; a multi-item gives its entries when
// its bar pops up. A document is saved to a binary file: each XY
// event layer (name, connection string less any password, table, X/Y fields) and each extension's settings
// (IPersistVariant).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;

namespace ESRI.ArcGIS.Framework
{
    public enum esriCmdBarType { esriCmdBarTypeToolbar = 0, esriCmdBarTypeMenu = 1, esriCmdBarTypeShortcutMenu = 2 }

    public interface IApplication
    {
        int hWnd { get; }
        IDocument Document { get; }
        IStatusBar StatusBar { get; }
    }

    public interface IApplicationStatus { bool Initialized { get; } }

    public interface IDocument
    {
        string Title { get; }
        ICommandBars CommandBars { get; }
    }

    public interface ICommandItem
    {
        string Caption { get; }
        ICommand Command { get; }
        ICommandBar SubMenu { get; }
        void Execute();
    }

    public interface ICommandBar
    {
        string Caption { get; }
        int Count { get; }
        ICommandItem get_Item(int Index);
        ICommandItem Add(UID ID, ref object Index);
        ICommandBar CreateMenu(string Caption, ref object Index);
        void Popup(int X, int Y);
    }

    public interface ICommandBars
    {
        ICommandBar Create(string Name, esriCmdBarType barType);
    }

    internal class CommandItem : ICommandItem
    {
        public string Caption { get; internal set; }
        public ICommand Command { get; internal set; }
        public ICommandBar SubMenu { get; internal set; }
        internal IMultiItem MultiItem;
        internal int Index = -1;

        /// <summary>The user clicks the item: the command's OnClick, or the multi-item's OnItemClick for this entry.</summary>
        public void Execute()
        {
            if (Command != null) Command.OnClick();
            else if (MultiItem != null && Index >= 0) MultiItem.OnItemClick(Index);
        }
    }

    public class CommandBarClass : ICommandBar
    {
        private readonly List<CommandItem> _declared = new List<CommandItem>();
        private List<CommandItem> _items = new List<CommandItem>();
        private readonly CommandBarsClass _bars;
        internal CommandBarClass(CommandBarsClass bars, string caption) { _bars = bars; Caption = caption; }
        public string Caption { get; private set; }
        public int Count { get { return _items.Count; } }
        public ICommandItem get_Item(int Index) { return _items[Index]; }

        /// <summary>Creates the command or multi-item whose class has this CLSID; an unknown CLSID adds nothing and gives null.</summary>
        public ICommandItem Add(UID ID, ref object Index)
        {
            // Index is ignored here: the new item is always appended at the end of the bar, while
            // ArcMap inserts it at the position Index gives.
            ICommand cmd = _bars.Application.CreateCommand(ID);
            IMultiItem multi = cmd == null ? _bars.Application.Create(ID) as IMultiItem : null;
            if (cmd == null && multi == null) return null;
            CommandItem item = cmd != null ? new CommandItem { Caption = cmd.Caption, Command = cmd } : new CommandItem { Caption = multi.Caption, MultiItem = multi };
            _declared.Add(item);
            _items.Add(item);
            return item;
        }

        public ICommandBar CreateMenu(string Caption, ref object Index)
        {
            // As in Add, Index is ignored, and the submenu's item always goes to the end of the
            // bar.
            CommandBarClass sub = new CommandBarClass(_bars, Caption);
            CommandItem item = new CommandItem { Caption = Caption, SubMenu = sub };
            _declared.Add(item);
            _items.Add(item);
            return sub;
        }

        /// <summary>Shows the bar as a pop-up menu; each multi-item stands as the entries its OnPopup counts.</summary>
        public void Popup(int X, int Y)
        {
            // Nothing is shown on screen and X and Y are ignored. ArcMap displays the menu at that
            // point; here Popup only rebuilds the item list and records the bar as LastPopup, so a
            // caller reaches an entry through get_Item and Execute.
            _items = _declared.SelectMany(d => d.MultiItem == null ? new[] { d } : Enumerable.Range(0, d.MultiItem.OnPopup(_bars.Application))
                .Select(i => new CommandItem { Caption = d.MultiItem.get_ItemCaption(i), MultiItem = d.MultiItem, Index = i })).ToList();
            _bars.LastPopup = this;
        }
    }

    public class CommandBarsClass : ICommandBars
    {
        internal CommandBarsClass(ESRI.ArcGIS.ArcMapUI.MxApplication app) { Application = app; }
        internal ESRI.ArcGIS.ArcMapUI.MxApplication Application { get; private set; }
        /// <summary>The last command bar shown as a pop-up menu.</summary>
        public ICommandBar LastPopup { get; internal set; }
        /// <summary>
        /// barType is ignored: toolbars, menus and shortcut menus all become the same kind of bar
        /// here.
        /// </summary>
        public ICommandBar Create(string Name, esriCmdBarType barType) { return new CommandBarClass(this, Name); }
    }
}

namespace ESRI.ArcGIS.ArcMapUI
{
    public interface IAppDisplay { IScreenDisplay FocusScreen { get; } }

    public interface IMxApplication { ISelectionEnvironment SelectionEnvironment { get; } }

    public interface IMxDocument
    {
        IMap FocusMap { get; }
        IActiveView ActiveView { get; }
        int SearchTolerancePixels { get; set; }
        double SearchTolerance { get; }
        IPoint CurrentLocation { get; }
    }

    public delegate void IDocumentEvents_OpenDocumentEventHandler();
    public delegate void IDocumentEvents_NewDocumentEventHandler();
    public delegate void IDocumentEvents_ActiveViewChangedEventHandler();

    public interface IDocumentEvents_Event
    {
        event IDocumentEvents_OpenDocumentEventHandler OpenDocument;
        event IDocumentEvents_NewDocumentEventHandler NewDocument;
        event IDocumentEvents_ActiveViewChangedEventHandler ActiveViewChanged;
    }

    public class MxDocument : IMxDocument, IDocument, IDocumentEvents_Event
    {
        private readonly MapClass _map = new MapClass();
        private readonly CommandBarsClass _bars;

        internal MxDocument(MxApplication app) { _bars = new CommandBarsClass(app); SearchTolerancePixels = 3; Title = "Untitled"; CurrentLocation = new PointClass(); }

        public event IDocumentEvents_OpenDocumentEventHandler OpenDocument;
        public event IDocumentEvents_NewDocumentEventHandler NewDocument;
        public event IDocumentEvents_ActiveViewChangedEventHandler ActiveViewChanged;

        public string Title { get; internal set; }
        public ICommandBars CommandBars { get { return _bars; } }
        public IMap FocusMap { get { return _map; } }
        public IActiveView ActiveView { get { return _map; } }
        public int SearchTolerancePixels { get; set; }
        public IPoint CurrentLocation { get; internal set; }

        /// <summary>The search tolerance in map units at the view's present scale.</summary>
        public double SearchTolerance
        {
            get { return SearchTolerancePixels * ((DisplayTransformationClass)_map.ScreenDisplay.DisplayTransformation).MapUnitsPerPixel; }
        }

        internal void RaiseNew() { if (NewDocument != null) NewDocument(); if (ActiveViewChanged != null) ActiveViewChanged(); }
        internal void RaiseOpen() { if (OpenDocument != null) OpenDocument(); if (ActiveViewChanged != null) ActiveViewChanged(); }
    }

    /// <summary>The running GIS desktop program.</summary>
    public class MxApplication : IApplication, IMxApplication, IApplicationStatus
    {
        private readonly List<IExtension> _extensions = new List<IExtension>();
        private readonly MxDocument _document;

        public MxApplication()
        {
            _document = new MxDocument(this);
            StatusBar = new StatusBarClass();
            SelectionEnvironment = new SelectionEnvironmentClass();
        }

        /// <summary>
        /// Always 0 here, whereas ArcMap gives the handle of its main window.
        /// </summary>
        public int hWnd { get { return 0; } }
        public IDocument Document { get { return _document; } }
        public IStatusBar StatusBar { get; private set; }
        public ISelectionEnvironment SelectionEnvironment { get; private set; }
        /// <summary>
        /// Always true here; in ArcMap it stays false until the application has finished starting
        /// up.
        /// </summary>
        public bool Initialized { get { return true; } }
        public ITool CurrentTool { get; private set; }

        /// <summary>Starts an extension with this application as its initialization data.</summary>
        public void LoadExtension(IExtension extension)
        {
            object self = this;
            extension.Startup(ref self);
            _extensions.Add(extension);
        }

        public void Shutdown()
        {
            foreach (IExtension e in _extensions) e.Shutdown();
            _extensions.Clear();
        }

        /// <summary>Creates and hooks the command whose class carries this CLSID; null when there is none.</summary>
        public ICommand CreateCommand(UID id)
        {
            ICommand cmd = Create(id) as ICommand;
            if (cmd != null) cmd.OnCreate(this);
            return cmd;
        }

        /// <summary>Creates the command or multi-item whose class carries this CLSID; null when there is none.</summary>
        internal object Create(UID id)
        {
            // Only classes in assemblies already loaded into this AppDomain are found, by their
            // GuidAttribute. Nothing is looked up through COM registration as in ArcMap, so a
            // command in an assembly not yet loaded gives null.
            Guid clsid = new Guid(id.Value);
            Type type = AppDomain.CurrentDomain.GetAssemblies().SelectMany(SafeTypes)
                .FirstOrDefault(t => (typeof(ICommand).IsAssignableFrom(t) || typeof(IMultiItem).IsAssignableFrom(t)) && !t.IsAbstract
                                     && t.IsDefined(typeof(GuidAttribute), false) && t.GUID == clsid);
            return type == null ? null : Activator.CreateInstance(type);
        }

        private static IEnumerable<Type> SafeTypes(System.Reflection.Assembly a)
        {
            try { return a.GetTypes(); } catch (System.Reflection.ReflectionTypeLoadException e) { return e.Types.Where(t => t != null); }
        }

        /// <summary>Clicks a tool's button: the tool's OnClick runs and it takes the view's mouse events.</summary>
        public void SelectTool(ICommand tool)
        {
            // The bool Deactivate returns is ignored, so the previous tool is always replaced. In
            // ArcMap a tool that answers false stays the current tool.
            if (CurrentTool != null) CurrentTool.Deactivate();
            tool.OnClick();
            CurrentTool = (ITool)tool;
        }

        public void MouseDown(int button, int shift, int x, int y)
        {
            _document.CurrentLocation = _document.ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(x, y);
            CurrentTool.OnMouseDown(button, shift, x, y);
            // The bool OnContextMenu returns is ignored. ArcMap shows its own context menu when
            // the tool answers false.
            if (button == 2) CurrentTool.OnContextMenu(x, y);
        }

        public void MouseMove(int button, int shift, int x, int y)
        {
            _document.CurrentLocation = _document.ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(x, y);
            CurrentTool.OnMouseMove(button, shift, x, y);
        }

        public void MouseUp(int button, int shift, int x, int y)
        {
            _document.CurrentLocation = _document.ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(x, y);
            CurrentTool.OnMouseUp(button, shift, x, y);
        }

        public void NewDocument()
        {
            ((MapClass)_document.FocusMap).ClearLayers();
            _document.Title = "Untitled";
            _document.RaiseNew();
        }

        public void SaveDocument(string path)
        {
            // Writes this stub's own binary format, not an ArcMap map document. Only feature
            // layers over XY event sources are kept and any other layer is dropped.
            using (BinaryWriter w = new BinaryWriter(File.Create(path)))
            {
                IMap map = _document.FocusMap;
                List<FeatureLayerClass> layers = Enumerable.Range(0, map.LayerCount).Select(i => map.get_Layer(i))
                    .OfType<FeatureLayerClass>().Where(l => l.FeatureClass is XYEventSource).Reverse().ToList();
                w.Write(layers.Count);
                foreach (FeatureLayerClass l in layers)
                {
                    XYEventSource src = (XYEventSource)l.FeatureClass;
                    w.Write(l.Name);
                    w.Write(string.Join(";", src.TableName.ConnectionString.Split(';').Where(part => !part.Trim().StartsWith("Password=", StringComparison.OrdinalIgnoreCase))));
                    w.Write(src.TableName.Name);
                    w.Write(src.Properties.XFieldName);
                    w.Write(src.Properties.YFieldName);
                    w.Write(src.SpatialReference == null ? 0 : src.SpatialReference.FactoryCode);
                }
                List<IPersistVariant> persisted = _extensions.OfType<IPersistVariant>().ToList();
                w.Write(persisted.Count);
                foreach (IPersistVariant p in persisted)
                {
                    VariantStreamClass stream = new VariantStreamClass();
                    p.Save(stream);
                    w.Write(p.ID.Value);
                    w.Write(stream.Values.Count);
                    foreach (object v in stream.Values)
                    {
                        if (v is bool) { w.Write('b'); w.Write((bool)v); }
                        else if (v == null) { w.Write('n'); }
                        else { w.Write('s'); w.Write(Convert.ToString(v)); }
                    }
                }
            }
            _document.Title = Path.GetFileName(path);
        }

        public void OpenDocument(string path)
        {
            MapClass map = (MapClass)_document.FocusMap;
            map.ClearLayers();
            using (BinaryReader r = new BinaryReader(File.OpenRead(path)))
            {
                int layers = r.ReadInt32();
                for (int i = 0; i < layers; i++)
                {
                    FeatureLayerClass l = new FeatureLayerClass { Name = r.ReadString(), Selectable = true };
                    TableName table = new TableName(r.ReadString(), r.ReadString());
                    XYEventSourceNameClass name = new XYEventSourceNameClass
                    {
                        EventTableName = table,
                        EventProperties = new XYEvent2FieldsPropertiesClass { XFieldName = r.ReadString(), YFieldName = r.ReadString() }
                    };
                    int sr = r.ReadInt32();
                    if (sr != 0) name.SpatialReference = new SpatialReferenceEnvironmentClass().CreateGeographicCoordinateSystem(sr);
                    l.FeatureClass = (IFeatureClass)name.Open();
                    map.AddLayer(l);
                }
                int extensions = r.ReadInt32();
                for (int i = 0; i < extensions; i++)
                {
                    string id = r.ReadString();
                    List<object> values = new List<object>();
                    int n = r.ReadInt32();
                    for (int k = 0; k < n; k++)
                    {
                        char t = r.ReadChar();
                        values.Add(t == 'b' ? (object)r.ReadBoolean() : t == 's' ? r.ReadString() : null);
                    }
                    IPersistVariant p = _extensions.OfType<IPersistVariant>().FirstOrDefault(e => e.ID.Value == id);
                    if (p != null) p.Load(new VariantStreamClass(values));
                }
            }
            _document.Title = Path.GetFileName(path);
            _document.RaiseOpen();
        }
    }
}

namespace ESRI.ArcGIS.Controls
{
    using ESRI.ArcGIS.ArcMapUI;

    public interface IHookHelper
    {
        object Hook { get; set; }
        IActiveView ActiveView { get; }
    }

    /// <summary>Finds the active view of the application it is hooked to.</summary>
    public class HookHelperClass : IHookHelper
    {
        public object Hook { get; set; }
        public IActiveView ActiveView
        {
            get
            {
                IApplication app = Hook as IApplication;
                // Only an IApplication hook is understood here. Any other hook, such as a map or
                // page layout control, which ArcObjects' HookHelper also accepts, gives a null
                // ActiveView.
                return app == null ? null : ((IMxDocument)app.Document).ActiveView;
            }
        }
    }
}
