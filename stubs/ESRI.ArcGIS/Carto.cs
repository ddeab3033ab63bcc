// Stand-in for the GIS desktop program's mapping library (ESRI.ArcGIS.Carto, .LocationUI): a map with its layers,
// which is also the active view (its extent, screen display, redraws and after-draw event); feature layers with
// renderer, label properties, extensions and a feature selection; the feature cache of the nearest features.
using System;
using System.Collections.Generic;
using System.Linq;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public enum esriViewDrawPhase
    {
        esriViewNone = 0, esriViewBackground = 1, esriViewGeography = 2, esriViewGeoSelection = 4,
        esriViewGraphics = 8, esriViewGraphicSelection = 16, esriViewLabels = 32, esriViewForeground = 64
    }

    public enum esriSelectionResultEnum
    {
        esriSelectionResultNew = 0, esriSelectionResultAdd = 1, esriSelectionResultSubtract = 2,
        esriSelectionResultAnd = 3, esriSelectionResultXOR = 4
    }

    public enum esriLabelWhichFeatures { esriAllFeatures = 0, esriVisibleFeatures = 1, esriSelectedFeatures = 2, esriUnselectedFeatures = 3 }

    public interface ISelectionEnvironment { esriSelectionResultEnum CombinationMethod { get; set; } }

    public class SelectionEnvironmentClass : ISelectionEnvironment
    {
        public esriSelectionResultEnum CombinationMethod { get; set; }
    }

    public interface ILayer
    {
        string Name { get; set; }
        bool Visible { get; set; }
        void Draw(esriDrawPhase DrawPhase, IDisplay Display, ITrackCancel TrackCancel);
    }

    public interface IFeatureLayer : ILayer
    {
        IFeatureClass FeatureClass { get; set; }
        bool Selectable { get; set; }
    }

    public interface IFeatureRenderer
    {
        bool CanRender(IFeatureClass featClass, IDisplay Display);
        void Draw(IFeatureCursor Cursor, esriDrawPhase DrawPhase, IDisplay Display, ITrackCancel TrackCancel);
    }

    public interface IElementCollection { int Count { get; } }

    /// <summary>
    /// Count is always 0 here, so every label class reports no placed or unplaced elements,
    /// whatever the layer has drawn.
    /// </summary>
    internal class ElementCollection : IElementCollection { public int Count { get { return 0; } } }

    public interface IAnnotateLayerProperties
    {
        bool DisplayAnnotation { get; set; }
        esriLabelWhichFeatures LabelWhichFeatures { get; set; }
    }

    public interface ILabelEngineLayerProperties { ITextSymbol Symbol { get; set; } }

    public class LabelEngineLayerPropertiesClass : IAnnotateLayerProperties, ILabelEngineLayerProperties
    {
        public bool DisplayAnnotation { get; set; }
        public esriLabelWhichFeatures LabelWhichFeatures { get; set; }
        public ITextSymbol Symbol { get; set; }
    }

    public interface IAnnotateLayerPropertiesCollection
    {
        int Count { get; }
        void QueryItem(int Index, out IAnnotateLayerProperties Properties, out IElementCollection placedElements, out IElementCollection unplacedElements);
    }

    internal class AnnotateLayerPropertiesCollection : IAnnotateLayerPropertiesCollection
    {
        private readonly List<IAnnotateLayerProperties> _items = new List<IAnnotateLayerProperties>
        {
            new LabelEngineLayerPropertiesClass { Symbol = new TextSymbolClass { Size = 8, Color = new RgbColorClass() } }
        };
        public int Count { get { return _items.Count; } }
        public void QueryItem(int Index, out IAnnotateLayerProperties Properties, out IElementCollection placedElements, out IElementCollection unplacedElements)
        {
            Properties = _items[Index];
            placedElements = new ElementCollection();
            unplacedElements = new ElementCollection();
        }
    }

    public interface IGeoFeatureLayer : IFeatureLayer
    {
        IFeatureRenderer Renderer { get; set; }
        bool DisplayAnnotation { get; set; }
        IAnnotateLayerPropertiesCollection AnnotationProperties { get; }
    }

    public interface ILayerExtensions
    {
        int ExtensionCount { get; }
        object get_Extension(int Index);
        void AddExtension(object ext);
    }

    public interface IFeatureSelection
    {
        ISelectionSet SelectionSet { get; }
        void SelectFeatures(IQueryFilter Filter, esriSelectionResultEnum Method, bool justOne);
        void Clear();
    }

    internal class SelectionSet : ISelectionSet
    {
        private readonly IFeatureClass _fc;
        internal readonly SortedSet<int> Ids = new SortedSet<int>();
        internal SelectionSet(IFeatureClass fc) { _fc = fc; }
        public int Count { get { return Ids.Count; } }
        public void Search(IQueryFilter QueryFilter, bool Recycling, out ICursor Cursor)
        {
            List<IFeature> all = new List<IFeature>();
            IFeatureCursor c = _fc.Search(QueryFilter, false);
            for (IFeature f = c.NextFeature(); f != null; f = c.NextFeature()) if (Ids.Contains(f.OID)) all.Add(f);
            Cursor = (ICursor)new FeatureCursorOf(all);
        }
    }

    internal class FeatureCursorOf : IFeatureCursor, ICursor
    {
        private readonly Queue<IFeature> _q;
        internal FeatureCursorOf(IEnumerable<IFeature> f) { _q = new Queue<IFeature>(f); }
        public IFeature NextFeature() { return _q.Count > 0 ? _q.Dequeue() : null; }
        public IRow NextRow() { return NextFeature(); }
    }

    public class FeatureLayerClass : IGeoFeatureLayer, ILayerExtensions, IFeatureSelection
    {
        private readonly List<object> _extensions = new List<object>();
        private readonly IAnnotateLayerPropertiesCollection _anno = new AnnotateLayerPropertiesCollection();
        private SelectionSet _selection;
        private IFeatureClass _fc;

        public FeatureLayerClass() { Visible = true; }
        public string Name { get; set; }
        public bool Visible { get; set; }
        public bool Selectable { get; set; }
        public IFeatureRenderer Renderer { get; set; }
        public bool DisplayAnnotation { get; set; }
        public IAnnotateLayerPropertiesCollection AnnotationProperties { get { return _anno; } }

        public IFeatureClass FeatureClass
        {
            get { return _fc; }
            set { _fc = value; _selection = new SelectionSet(value); }
        }

        public int ExtensionCount { get { return _extensions.Count; } }
        public object get_Extension(int Index) { return _extensions[Index]; }
        public void AddExtension(object ext) { _extensions.Add(ext); }

        /// <summary>Draws the features with the renderer, or each as a plain marker when the layer has none.</summary>
        public void Draw(esriDrawPhase DrawPhase, IDisplay Display, ITrackCancel TrackCancel)
        {
            if (!Visible || _fc == null) return;
            if (Renderer != null)
            {
                Renderer.Draw(_fc.Search(null, false), DrawPhase, Display, TrackCancel);
                return;
            }
            Display.SetSymbol(new SimpleMarkerSymbolClass { Size = 4, Color = new RgbColorClass() });
            IFeatureCursor c = _fc.Search(null, false);
            for (IFeature f = c.NextFeature(); f != null; f = c.NextFeature()) Display.DrawPoint(f.Shape);
        }

        public ISelectionSet SelectionSet { get { return _selection; } }
        public void Clear() { if (_selection != null) _selection.Ids.Clear(); }

        public void SelectFeatures(IQueryFilter Filter, esriSelectionResultEnum Method, bool justOne)
        {
            List<int> found = new List<int>();
            IFeatureCursor c = _fc.Search(Filter, false);
            for (IFeature f = c.NextFeature(); f != null; f = c.NextFeature())
            {
                found.Add(f.OID);
                if (justOne) break;
            }
            SortedSet<int> ids = _selection.Ids;
            switch (Method)
            {
                case esriSelectionResultEnum.esriSelectionResultNew: ids.Clear(); ids.UnionWith(found); break;
                case esriSelectionResultEnum.esriSelectionResultAdd: ids.UnionWith(found); break;
                case esriSelectionResultEnum.esriSelectionResultSubtract: ids.ExceptWith(found); break;
                case esriSelectionResultEnum.esriSelectionResultAnd: ids.IntersectWith(found); break;
                case esriSelectionResultEnum.esriSelectionResultXOR: ids.SymmetricExceptWith(found); break;
            }
        }

        internal IEnvelope Extent
        {
            get
            {
                if (_fc == null) return null;
                IEnvelope e = null;
                IFeatureCursor c = _fc.Search(null, false);
                for (IFeature f = c.NextFeature(); f != null; f = c.NextFeature())
                {
                    IEnvelope fe = f.Shape.Envelope;
                    if (e == null) e = new EnvelopeClass { XMin = fe.XMin, YMin = fe.YMin, XMax = fe.XMax, YMax = fe.YMax };
                    else { e.XMin = Math.Min(e.XMin, fe.XMin); e.YMin = Math.Min(e.YMin, fe.YMin); e.XMax = Math.Max(e.XMax, fe.XMax); e.YMax = Math.Max(e.YMax, fe.YMax); }
                }
                return e;
            }
        }
    }

    public interface IFeatureCache
    {
        int Count { get; }
        void Initialize(IPoint pPoint, double searchTolerance);
        void AddFeatures(IFeatureClass featureClass);
        IFeature get_Feature(int Index);
    }

    /// <summary>The features within the search tolerance of a point; an index past the end gives null.</summary>
    public class FeatureCacheClass : IFeatureCache
    {
        private IPoint _point;
        private double _tolerance;
        private readonly List<IFeature> _features = new List<IFeature>();
        public int Count { get { return _features.Count; } }
        public void Initialize(IPoint pPoint, double searchTolerance) { _point = pPoint; _tolerance = searchTolerance; _features.Clear(); }
        public IFeature get_Feature(int Index) { return Index < _features.Count ? _features[Index] : null; }

        public void AddFeatures(IFeatureClass featureClass)
        {
            IProximityOperator near = new PointClass(_point.X, _point.Y);
            IFeatureCursor c = featureClass.Search(null, false);
            for (IFeature f = c.NextFeature(); f != null; f = c.NextFeature())
                if (near.ReturnDistance(f.Shape) <= _tolerance) _features.Add(f);
        }
    }

    public interface IMap
    {
        string Name { get; set; }
        int LayerCount { get; }
        ILayer get_Layer(int Index);
        void AddLayer(ILayer Layer);
        void DeleteLayer(ILayer Layer);
        ISpatialReference SpatialReference { get; set; }
    }

    public interface IActiveView
    {
        IScreenDisplay ScreenDisplay { get; }
        IMap FocusMap { get; }
        IEnvelope Extent { get; set; }
        void Refresh();
        void PartialRefresh(esriViewDrawPhase phase, object data, IEnvelope envelope);
    }

    public delegate void IActiveViewEvents_AfterDrawEventHandler(IDisplay Display, esriViewDrawPhase phase);

    public interface IActiveViewEvents_Event
    {
        event IActiveViewEvents_AfterDrawEventHandler AfterDraw;
    }

    /// <summary>The map of a document, and the view that shows it on an 800 x 600 pixel screen display.</summary>
    public class MapClass : IMap, IActiveView, IActiveViewEvents_Event
    {
        private readonly List<ILayer> _layers = new List<ILayer>();
        private readonly ScreenDisplayClass _display = new ScreenDisplayClass(800, 600);

        public MapClass() { Name = "Layers"; }
        public event IActiveViewEvents_AfterDrawEventHandler AfterDraw;
        public string Name { get; set; }
        public ISpatialReference SpatialReference { get; set; }
        public int LayerCount { get { return _layers.Count; } }
        public ILayer get_Layer(int Index) { return _layers[Index]; }
        public IScreenDisplay ScreenDisplay { get { return _display; } }
        public IMap FocusMap { get { return this; } }
        /// <summary>
        /// Not ArcObjects members: RefreshCount and PartialRefreshCount only count the calls to
        /// Refresh and PartialRefresh.
        /// </summary>
        public int RefreshCount { get; private set; }
        public int PartialRefreshCount { get; private set; }

        /// <summary>Adds the layer on top; the first layer with features sets the view's extent to its own.</summary>
        public void AddLayer(ILayer Layer)
        {
            // Unlike ArcMap, adding the first layer does not give the map that layer's spatial
            // reference; only the view's extent is taken from it.
            _layers.Insert(0, Layer);
            FeatureLayerClass fl = Layer as FeatureLayerClass;
            if (_layers.Count == 1 && fl != null && fl.Extent != null) Extent = fl.Extent;
        }

        public void DeleteLayer(ILayer Layer) { _layers.Remove(Layer); }
        public void ClearLayers() { _layers.Clear(); }

        public IEnvelope Extent
        {
            get { return _display.DisplayTransformation.VisibleBounds; }
            set { _display.DisplayTransformation.VisibleBounds = value; }
        }

        /// <summary>Redraws every layer, bottom first, then raises AfterDraw for the geography phase.</summary>
        public void Refresh()
        {
            // Draws at once and raises AfterDraw only for the geography phase. In ArcMap, Refresh
            // invalidates the view, which is redrawn later with AfterDraw raised for each phase
            // drawn.
            RefreshCount++;
            _display.StartDrawing();
            for (int i = _layers.Count - 1; i >= 0; i--) _layers[i].Draw(esriDrawPhase.esriDPGeography, _display, null);
            if (AfterDraw != null) AfterDraw(_display, esriViewDrawPhase.esriViewGeography);
        }

        /// <summary>
        /// Redraws nothing here: only PartialRefreshCount goes up, whereas ArcMap invalidates and
        /// redraws the given phase within the envelope.
        /// </summary>
        public void PartialRefresh(esriViewDrawPhase phase, object data, IEnvelope envelope) { PartialRefreshCount++; }
    }
}

namespace ESRI.ArcGIS.LocationUI
{
    /// <summary>The property page that shows an XY event layer's source; a layer only carries it.</summary>
    public class XYDataSourcePageExtensionClass { }
}
