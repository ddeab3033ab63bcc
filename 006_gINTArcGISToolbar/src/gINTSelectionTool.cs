using System;
using System.Collections;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;

using ESRI.ArcGIS.ArcMapUI;

using ESRI.ArcGIS.Carto;

using ESRI.ArcGIS.Display;

using ESRI.ArcGIS.esriSystem;

using ESRI.ArcGIS.Framework;

using ESRI.ArcGIS.Geodatabase;

using ESRI.ArcGIS.Geometry;

using ESRI.ArcGIS.SystemUI;

using ESRI.ArcGIS.Controls;
namespace gINTArcGISToolbar
{
    /// <summary>
    /// Map tool for selecting gINT boreholes.
    /// </summary>
    [Guid("63DD9A8D-22E4-450d-9C5F-B76CB2F50950")]
	[ComVisible(true)][ProgId("gINTArcGISToolbar.gINTSelectionTool")]
	public class gINTSelectionTool : BaseTool
	{
		#region COM Registration Function(s)
		[ComRegisterFunction()]
		[ComVisible(false)]
		static void RegisterFunction(Type registerType)
		{
			// Required for ArcGIS Component Category Registrar support
			ArcGISCategoryRegistration(registerType);
		}

		[ComUnregisterFunction()]
		[ComVisible(false)]
		static void UnregisterFunction(Type registerType)
		{
			// Required for ArcGIS Component Category Registrar support
			ArcGISCategoryUnregistration(registerType);
		}

		#region ArcGIS Component Category Registrar generated code
		/// <summary>
		/// Required method for ArcGIS Component Category registration -
		/// Do not modify the contents of this method with the code editor.
		/// </summary>
		private static void ArcGISCategoryRegistration(Type registerType)
		{
			string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
			ControlsCommands.Register(regKey);

		}
		/// <summary>
		/// Required method for ArcGIS Component Category unregistration -
		/// Do not modify the contents of this method with the code editor.
		/// </summary>
		private static void ArcGISCategoryUnregistration(Type registerType)
		{
			string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
			ControlsCommands.Unregister(regKey);
		}

		#endregion
		#endregion

        private IApplication _application = null;
        private IHookHelper _HookHelper;

        private bool _enabled = true;
        private bool _checked = false;
        private IAppDisplay _appDisplay;

        private System.Windows.Forms.Cursor _cursor;

        private IPoint _initialPoint = null;
        private ISpatialReference _reference = null;
        private bool _mouseDown = false;
        private INewEnvelopeFeedback _feedbackEnv = null;

        private bool _oldSelectionBehavior = true;

		public gINTSelectionTool()
		{
			m_category = "gINT ArcGIS Tools";
			m_caption = "gINT Selection Tool";
			m_message = "gINT Selection Tool";
			m_toolTip = "gINT Selection Tool";
			m_name = m_category + "_" + m_caption;
			try
			{
				m_bitmap = global::gINTArcGISToolbar.gINTArcGISToolbarResources.gINTSelectionTool;
            }
			catch (Exception ex)
			{
				System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap");
			}

            this._HookHelper = new HookHelperClass();
		}
        ~gINTSelectionTool()
        {
        }

        public override void OnClick()
        {
            _mouseDown = false;

            IStatusBar sb = this._application.StatusBar;
            sb.set_Message(0, "Hold CTRL key for BASELINE selection.");
        }

        public override void OnCreate(object hook)
        {
            this._application = hook as IApplication;
            this._HookHelper.Hook = hook;

            this._appDisplay = (IAppDisplay)this._HookHelper.ActiveView.ScreenDisplay;

            this._enabled = true;
            this._checked = false;

            _cursor = new System.Windows.Forms.Cursor(GetType().Assembly.GetManifestResourceStream(GetType(), "Hand.cur"));
        }

        public override bool Checked
        {
            get
            {
                return _checked;
            }
        }

        public override bool Enabled
        {
            get
            {
                return _enabled;
            }
        }

        public override string HelpFile
        {
            get
            {
                return null;
            }
        }

        private IScreenDisplay getFocusDisplay()
        {
            IActiveView view = this._HookHelper.ActiveView;
            if (view is IMap)
            {
                return _appDisplay.FocusScreen;
            }
            else
            {
                view = this._HookHelper.ActiveView.FocusMap as IActiveView;
                return view.ScreenDisplay;
            }
        }

        private string bracketedGUID(string className)
        {
            return "{" + System.Type.GetType(className).GUID.ToString() + "}";
        }

        public override bool OnContextMenu(int x, int y)
        {
            IDocument doc = this._application.Document as IDocument;
            ICommandBars commandBars = doc.CommandBars;

            ICommandBar bar = commandBars.Create("gINT Selection Tool", esriCmdBarType.esriCmdBarTypeShortcutMenu);
            object Missing = Type.Missing;

            // View Project Details
            UID ss1UID = new UIDClass();
            ss1UID.Value = this.bracketedGUID("gINTArcGISToolbar.ProjectDetailsCommand");
            bar.Add(ss1UID, ref Missing);

            // View Borehole Details
            UID ss2UID = new UIDClass();
            ss2UID.Value = this.bracketedGUID("gINTArcGISToolbar.BoreholeDetailsCommand");
            bar.Add(ss2UID, ref Missing);

            // View Associated Files
            if (ArcGISUtilities.IsGintEnterpriseDatabase())
            {
                UID ss2aUID = new UIDClass();
                ss2aUID.Value = this.bracketedGUID("gINTArcGISToolbar.ViewAssociatedFilesCommand");
                bar.Add(ss2aUID, ref Missing);
            }

            // View Borehole Details by Table
            UID ss1aUID = new UIDClass();
            ss1aUID.Value = this.bracketedGUID("gINTArcGISToolbar.BoreholeDetailsByTableCommand");
            bar.Add(ss1aUID, ref Missing);

            // gINT Queries ...
            UID ss2bUID = new UIDClass();
            ss2bUID.Value = this.bracketedGUID("gINTArcGISToolbar.QueriesCommand");
            bar.Add(ss2bUID, ref Missing);

            // gINT Zoom To Selections...
            UID ss2cUID = new UIDClass();
            ss2cUID.Value = this.bracketedGUID("gINTArcGISToolbar.ZoomToSelectionCommand");
            bar.Add(ss2cUID, ref Missing);

            UID ss2dUID = new UIDClass();
            ss2dUID.Value = this.bracketedGUID("gINTArcGISToolbar.ZoomToProjectCommand");
            bar.Add(ss2dUID, ref Missing);

            UID ss3a1UID = new UIDClass();
            ss3a1UID.Value = this.bracketedGUID("gINTArcGISToolbar.ClearSelectionCommand");
            bar.Add(ss3a1UID, ref Missing);

            UID ss2eUID = new UIDClass();
            ss2eUID.Value = this.bracketedGUID("gINTArcGISToolbar.SelectProjectCommand");
            bar.Add(ss2eUID, ref Missing);
            AddOutputBoreholeLogsMenu(bar);
            AddOutputFenceReportMenu(bar);
            AddGraphsMenu(bar);
            AddHistogramMenu(bar);
            AddGraphicTablesMenu(bar);
            AddTextTablesMenu(bar);
            AddGraphicTextMenu(bar);
            AddTextDocsMenu(bar);
            AddSiteMapMenu(bar);

            UID ss7bUID = new UIDClass();
            ss7bUID.Value = this.bracketedGUID("gINTArcGISToolbar.SelectgINTLibraryFileCmd");
            bar.Add(ss7bUID, ref Missing);

            bar.Popup(0, 0);

            return true;
        }

        public override bool Deactivate()
        {
            _mouseDown = false;

            return true;
        }

        #region MouseEvents

        /// <summary>
        /// Occurs when a mouse button is pressed over the given ArcEngine application's view window.
        /// </summary>
        /// <param name="Button">Identifies which mouse button was clicked. This value is 1 for the left button, 2 for the right button, and 4 for the middle button.</param>
        /// <param name="Shift">Represents bitwise combination of shift key, ctrl key and alt key being pressed during a mouse event
        ///                     Alone, Bitwise representation of shift key (true shift = 1, false shift = 0)
        ///                     Combined with shift key, Bitwise representation of ctrl key  (true ctrl = 10 (binary)/ 2 (decimal), false ctrl = 00 (binary)/ 0  (decimal))
        ///                     Combined with shift and ctrl keys, Bitwise representation of alt key (true alt = 100 (binary) / 4 (decimal), false alt = 000 (binary)/ 0  (decimal))
        /// </param>
        /// <param name="X">Current X location of cursor during mouse event.</param>
        /// <param name="Y">Current Y location of cursor during mouse event.</param>
        public override void OnMouseDown(int Button, int Shift, int X, int Y)
		{
            switch (Button)
            {
                case 1:  //left mouse button
                    //capture mouse down point
                    _initialPoint = gINT.ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y);
                    _reference = gINT.MxDocument.FocusMap.SpatialReference;

                    _mouseDown = true;
                    break;

                case 2: //right mouse button
                    ClosestBorehole = GetClosestBorehole(X, Y);
                    break;
                default:
                    break;
            }
            // Baseline selecting?
            if (Shift == 2 && ArcGISUtilities.BaselineLayer == null)
                MessageBox.Show("No current baseline layer defined.");
        }
        /// <summary>
        /// Occurs when the mouse pointer is moved over the given ArcEngine application's view window
        /// </summary>
        /// <param name="Button">Identifies which mouse button was clicked. This value is 1 for the left button, 2 for the right button, and 4 for the middle button.</param>
        /// <param name="Shift">Represents bitwise combination of shift key, ctrl key and alt key being pressed during a mouse event:
        ///                     Alone, Bitwise representation of shift key (true shift = 1, false shift = 0)
        ///                     Combined with shift key, Bitwise representation of ctrl key  (true ctrl = 10 (binary)/ 2 (decimal), false ctrl = 00 (binary)/ 0  (decimal))
        ///                     Combined with shift and ctrl keys, Bitwise representation of alt key (true alt = 100 (binary) / 4 (decimal), false alt = 000 (binary)/ 0  (decimal))
        /// </param>
        /// <param name="X">Current X location of cursor during mouse event.</param>
        /// <param name="Y">Current Y location of cursor during mouse event.</param>
        public override void OnMouseMove(int Button, int Shift, int X, int Y)
		{
            //exit if not left mouse button
            if (Button != 1)
            {
                return;
            }
            //exit if we haven't had a mouse down yet signifying selection start
            if (!_mouseDown)
            {
                return;
            }

            //if feedback is null then create the envelope feedback
            if (_feedbackEnv == null)
            {
                _feedbackEnv = new NewEnvelopeFeedbackClass();
                _feedbackEnv.Display = gINT.ActiveView.ScreenDisplay;
                _feedbackEnv.Start(_initialPoint);
            }

            _initialPoint = gINT.ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y);
            _feedbackEnv.MoveTo(_initialPoint);
        }
        /// <summary>
        /// Occurs when a mouse button is released over the given ArcEngine application's view window.
        /// </summary>
        /// <param name="Button">Identifies which mouse button was clicked. This value is 1 for the left button, 2 for the right button, and 4 for the middle button.</param>
        /// <param name="Shift">Represents bitwise combination of shift key, ctrl key and alt key being pressed during a mouse event
        ///                     Alone, Bitwise representation of shift key (true shift = 1, false shift = 0)
        ///                     Combined with shift key, Bitwise representation of ctrl key  (true ctrl = 10 (binary)/ 2 (decimal), false ctrl = 00 (binary)/ 0  (decimal))
        ///                     Combined with shift and ctrl keys, Bitwise representation of alt key (true alt = 100 (binary) / 4 (decimal), false alt = 000 (binary)/ 0  (decimal))
        /// </param>
        /// <param name="X">Current X location of cursor during mouse event.</param>
        /// <param name="Y">Current Y location of cursor during mouse event.</param>
        public override void OnMouseUp(int Button, int Shift, int X, int Y)
		{
            // Only process left mouse button clicks.
            if (Button != 1)
            {
                return;
            }

            IEnvelope env = null;

            IMxApplication mxApp = this._application as IMxApplication;
            esriSelectionResultEnum oldSelectionResult = mxApp.SelectionEnvironment.CombinationMethod;

            IGeometry pGeo;
            switch (Shift)
            {
                case 1: // Shift
                case 3: // Shift - Ctrl
                default:
                    mxApp.SelectionEnvironment.CombinationMethod = esriSelectionResultEnum.esriSelectionResultAdd;
                    break;
                case 2: // Ctrl
                    mxApp.SelectionEnvironment.CombinationMethod = esriSelectionResultEnum.esriSelectionResultXOR;
                    break;
                case 4: // Alt
                    mxApp.SelectionEnvironment.CombinationMethod = esriSelectionResultEnum.esriSelectionResultSubtract;
                    break;
            }

            if (_feedbackEnv != null)
            {
                pGeo = _feedbackEnv.Stop();
                pGeo.SpatialReference = gINT.MxDocument.FocusMap.SpatialReference;       // Force the feedback's spatial reference to match that of the map.

                gINT.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, null, gINT.ActiveView.Extent);
                env = pGeo as IEnvelope;
            }
            //select using a single click if there wasn't a feedback 
            else
            {
                gINT.MxDocument.SearchTolerancePixels = 8;
                gINT.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, null, gINT.ActiveView.Extent);
                env = gINT.MxDocument.CurrentLocation.Envelope;
                env.Expand(gINT.MxDocument.SearchTolerance, gINT.MxDocument.SearchTolerance, false);
                gINT.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, null, gINT.ActiveView.Extent);
            }

            if (Shift == 1 || Shift == 4)
                this._oldSelectionBehavior = true;
            else
                this._oldSelectionBehavior = false;

            // Force redraw to get rid of rectangle
            gINT.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, null, gINT.ActiveView.Extent);

            // Baseline selecting?
            if (Shift == 2)
                GetBaselineInEnvelope(env, Shift == 1);
            else
                GetAllFeaturesInEnvelope(env, Shift != 4);

            mxApp.SelectionEnvironment.CombinationMethod = oldSelectionResult;

            // Make sure the symbology is correct.
            ArcGISUtilities.EnsureProperRendererOnGINTLayer(gINT.ActiveView, gINT.MxDocument.FocusMap);

            _feedbackEnv = null;
            this._oldSelectionBehavior = true;
        }
		#endregion
        #region MouseEvent Helpers
        // Returns the ObjectID of the closest borehole in the layer, to the specified screen point.
        public static int ClosestBorehole = -1;

        public int GetClosestBorehole(int x, int y)
        {
            double search = 100000;

            IPoint p = gINT.ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(x, y);

            IFeatureLayer layer = GetgINTLayer();
            if (layer == null)
                return 0;

            IFeatureClass fc = layer.FeatureClass;

            IFeatureCache cache = new FeatureCacheClass();
            cache.Initialize(p, search);
            cache.AddFeatures(fc);

            int ret = 0;

            double nearDistance = 10000000000.0;

            IProximityOperator view = p as IProximityOperator;

            int index = 0;
            IFeature pfeature = cache.get_Feature(0);
            if (pfeature != null)
                index = pfeature.Fields.FindField("ObjectID");

            for (int i = 0; i < cache.Count; i++)
            {
                pfeature = cache.get_Feature(i);

                IPoint point = pfeature.Shape as IPoint;

                double distance = view.ReturnDistance(point);
                if (distance < nearDistance)
                {
                    ret = (int)pfeature.get_Value(index);
                    nearDistance = distance;
                }
            }

            return ret;
        }

        // Used when using the Baseline layer, which requires the more complicated setting of layer selection
        public void GetBaselineInEnvelope(IEnvelope env, bool shift)
        {
            // Bail if this is, for some reason, called when there is not a baseline layer.
            IFeatureLayer layer = ArcGISUtilities.BaselineLayer;
            if (layer == null)
                return;

            IFeatureSelection featureSelect = layer as IFeatureSelection;

            ISpatialFilter spatialFilter = new SpatialFilterClass();
            spatialFilter.Geometry = env;
            spatialFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects;

            // Toggle the selection, or add to it when shift is set. Note that we
            // have to bypass the setting in the SelectionEnvironment for this in order to make
            // it work when using the baseline line.
            if (!shift)
                featureSelect.SelectFeatures(spatialFilter, esriSelectionResultEnum.esriSelectionResultXOR, true);
            else
                featureSelect.SelectFeatures(spatialFilter, esriSelectionResultEnum.esriSelectionResultAdd, true);
        }
        // Used when not using the Baseline layer.
        public void GetAllFeaturesInEnvelope(IEnvelope env, bool add)
        {
            IFeatureLayer layer = GetgINTLayer();
            if (layer == null)
                return;

            // Copy the existing selection and clear it.
            Hashtable oldSelectedFeatures = new Hashtable(ArcGISUtilities.SelectedFeatures);

            if (!_oldSelectionBehavior)
                ArcGISUtilities.SelectedFeatures.Clear();

            // Clear the selection for the layer.
            IFeatureSelection featureSelect = layer as IFeatureSelection;
            if (featureSelect != null)
                featureSelect.Clear();

            IFeatureClass fc = layer.FeatureClass;

            IQueryFilter query = new QueryFilterClass();

            double top = env.LowerLeft.Y;
            double left = env.LowerLeft.X;
            double bottom = env.UpperRight.Y;
            double right = env.UpperRight.X;

            string where = "(Y >= " + top.ToString(CultureInfo.InvariantCulture) + " AND Y <= " + bottom.ToString(CultureInfo.InvariantCulture) + ") AND (X >= " + left.ToString(CultureInfo.InvariantCulture) + " AND X <= " + right.ToString(CultureInfo.InvariantCulture) + ")";

            query.WhereClause = where;

            try
            {
                IFeatureCursor cursor = fc.Search(query, false);

                IFeature pfeature = cursor.NextFeature();
                int index = 0;
                if (pfeature != null)
                    index = pfeature.Fields.FindField("ObjectID");

                while (pfeature != null)
                {
                    if (pfeature.Shape.GeometryType == esriGeometryType.esriGeometryPoint)
                    {
                        IFeature inspected = pfeature;

                        // If not using the old selection, this block of code must be done before the new(or removed) borehole is
                        // added (containskey)
                        if (_oldSelectionBehavior)
                        {
                            if (add)
                            {
                                if (!oldSelectedFeatures.ContainsKey(inspected.get_Value(index)))
                                    ArcGISUtilities.SelectedFeatures.Add(inspected.get_Value(index), inspected);
                            }
                            else
                            {
                                if (oldSelectedFeatures.ContainsKey(inspected.get_Value(index)))
                                    ArcGISUtilities.SelectedFeatures.Remove(inspected.get_Value(index));
                            }
                        }
                        else
                        {
                            if (add)
                                ArcGISUtilities.SelectedFeatures.Add(inspected.get_Value(index), inspected);
                            else
                                ArcGISUtilities.SelectedFeatures.Remove(inspected.get_Value(index));
                        }
                    }

                    pfeature = cursor.NextFeature();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Selection - " + ex.Message);
            }

            oldSelectedFeatures = null;
        }

        public IFeatureLayer GetgINTLayer()
        {
            IMap map = gINT.MxDocument.FocusMap;
            if (map.LayerCount > 0)
            {
                for (int i = 0; i < map.LayerCount; i++)
                {
                    ILayer layer = map.get_Layer(i);

                    if (ArcGISUtilities.IsGintLayerFnB(layer))
                        if (layer is IFeatureLayer)
                            return layer as IFeatureLayer;
                }
            }
            return null;
        }

        protected void AddOutputBoreholeLogsMenu(ICommandBar ctxMenu)
        {
            object Missing = Type.Missing;
            ICommandBar subMenu = ctxMenu.CreateMenu("Output Borehole Logs", ref Missing);

            // Selected boreholes
            UID ss10UID = new UIDClass();
            ss10UID.Value = this.bracketedGUID("gINTArcGISToolbar.OutputSelectedBoreholesCommand");
            subMenu.Add(ss10UID, ref Missing);

            // All boreholes
            UID ss11UID = new UIDClass();
            ss11UID.Value = this.bracketedGUID("gINTArcGISToolbar.OutputAllBoreholesCommand");
            subMenu.Add(ss11UID, ref Missing);
        }

        protected void AddOutputFenceReportMenu(ICommandBar ctxMenu)
        {
            object Missing = Type.Missing;
            ICommandBar subMenu = ctxMenu.CreateMenu("Output Fence Reports", ref Missing);

            // Selected boreholes
            UID ss10UID = new UIDClass();
            ss10UID.Value = this.bracketedGUID("gINTArcGISToolbar.OutputFenceSelectedBoreholesCommand");
            subMenu.Add(ss10UID, ref Missing);

            // All boreholes
            UID ss11UID = new UIDClass();
            ss11UID.Value = this.bracketedGUID("gINTArcGISToolbar.OutputFenceAllBoreholesCommand");
            subMenu.Add(ss11UID, ref Missing);
        }

        protected void AddGraphsMenu(ICommandBar ctxMenu)
        {
            object Missing = Type.Missing;
            ICommandBar subMenu = ctxMenu.CreateMenu("Output Graphs", ref Missing);

            // Selected boreholes
            UID ss12UID = new UIDClass();
            ss12UID.Value = this.bracketedGUID("gINTArcGISToolbar.GraphSelectedBoreholesCommand");
            subMenu.Add(ss12UID, ref Missing);

            // All boreholes
            UID ss13UID = new UIDClass();
            ss13UID.Value = this.bracketedGUID("gINTArcGISToolbar.GraphAllBoreholesCommand");
            subMenu.Add(ss13UID, ref Missing);
        }

        protected void AddHistogramMenu(ICommandBar ctxMenu)
        {
            object Missing = Type.Missing;
            ICommandBar subMenu = ctxMenu.CreateMenu("Output Histograms", ref Missing);

            // Selected boreholes
            UID ss14UID = new UIDClass();
            ss14UID.Value = this.bracketedGUID("gINTArcGISToolbar.HistogramSelectedBoreholesCommand");
            subMenu.Add(ss14UID, ref Missing);

            // All boreholes
            UID ss15UID = new UIDClass();
            ss15UID.Value = this.bracketedGUID("gINTArcGISToolbar.HistogramAllBoreholesCommand");
            subMenu.Add(ss15UID, ref Missing);
        }

        protected void AddGraphicTablesMenu(ICommandBar ctxMenu)
        {
            object Missing = Type.Missing;
            ICommandBar subMenu = ctxMenu.CreateMenu("Output Graphic Tables", ref Missing);

            // Selected boreholes
            UID ss16UID = new UIDClass();
            ss16UID.Value = this.bracketedGUID("gINTArcGISToolbar.GraphicTableSelectedBoreholesCommand");
            subMenu.Add(ss16UID, ref Missing);

            // All boreholes
            UID ss17UID = new UIDClass();
            ss17UID.Value = this.bracketedGUID("gINTArcGISToolbar.GraphicTableAllBoreholesCommand");
            subMenu.Add(ss17UID, ref Missing);
        }

        protected void AddTextTablesMenu(ICommandBar ctxMenu)
        {
            object Missing = Type.Missing;
            ICommandBar subMenu = ctxMenu.CreateMenu("Output Text Tables", ref Missing);

            // Selected boreholes
            UID ss18UID = new UIDClass();
            ss18UID.Value = this.bracketedGUID("gINTArcGISToolbar.TextTableSelectedBoreholesCommand");
            subMenu.Add(ss18UID, ref Missing);

            // All boreholes
            UID ss19UID = new UIDClass();
            ss19UID.Value = this.bracketedGUID("gINTArcGISToolbar.TextTableAllBoreholesCommand");
            subMenu.Add(ss19UID, ref Missing);
        }

        protected void AddGraphicTextMenu(ICommandBar ctxMenu)
        {
            object Missing = Type.Missing;
            ICommandBar subMenu = ctxMenu.CreateMenu("Output Graphic Text Docs", ref Missing);

            // Selected boreholes
            UID ss22UID = new UIDClass();
            ss22UID.Value = this.bracketedGUID("gINTArcGISToolbar.GraphicTextSelectedBoreholesCommand");
            subMenu.Add(ss22UID, ref Missing);

            // All boreholes
            UID ss23UID = new UIDClass();
            ss23UID.Value = this.bracketedGUID("gINTArcGISToolbar.GraphicTextAllBoreholesCommand");
            subMenu.Add(ss23UID, ref Missing);
        }

        protected void AddTextDocsMenu(ICommandBar ctxMenu)
        {
            object Missing = Type.Missing;
            ICommandBar subMenu = ctxMenu.CreateMenu("Output Text Docs", ref Missing);

            // Selected boreholes
            UID ss24UID = new UIDClass();
            ss24UID.Value = this.bracketedGUID("gINTArcGISToolbar.TextDocsSelectedBoreholesCommand");
            subMenu.Add(ss24UID, ref Missing);

            // All boreholes
            UID ss25UID = new UIDClass();
            ss25UID.Value = this.bracketedGUID("gINTArcGISToolbar.TextDocsAllBoreholesCommand");
            subMenu.Add(ss25UID, ref Missing);
        }

        protected void AddSiteMapMenu(ICommandBar ctxMenu)
        {
            object Missing = Type.Missing;
            ICommandBar subMenu = ctxMenu.CreateMenu("Output Site Maps", ref Missing);

            // Selected boreholes
            UID ss20UID = new UIDClass();
            ss20UID.Value = this.bracketedGUID("gINTArcGISToolbar.SiteMapSelectedBoreholesCommand");
            subMenu.Add(ss20UID, ref Missing);

            // All boreholes
            UID ss21UID = new UIDClass();
            ss21UID.Value = this.bracketedGUID("gINTArcGISToolbar.SiteMapAllBoreholesCommand");
            subMenu.Add(ss21UID, ref Missing);
        }
        #endregion


    }
}
