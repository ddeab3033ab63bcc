namespace gINTArcGISToolbar
{
	using ESRI.ArcGIS.ArcMapUI;
	using ESRI.ArcGIS.Carto;

	public partial class gINTExtension
	{
		#region Setup the map events and activeview events
		/// <summary>
		/// Listens to the document's open, new and active view changes, and to the drawing of its active view.
		/// </summary>
		private void SetupEvents()
		{
			_docEvents = _application.Document as IDocumentEvents_Event;
			_docEvents.OpenDocument += new IDocumentEvents_OpenDocumentEventHandler(OnOpenDocument);
			_docEvents.NewDocument += new IDocumentEvents_NewDocumentEventHandler(OnNewDocument);
			_docEvents.ActiveViewChanged += new IDocumentEvents_ActiveViewChangedEventHandler(OnActiveViewChanged);

			SetupViewEvents();
		}

		/// <summary>
		/// Moves the after-draw handler to the document's current active view, which gINT then works in.
		/// </summary>
		private void SetupViewEvents()
		{
			if (_viewEvents != null)
			{
				_viewEvents.AfterDraw -= new IActiveViewEvents_AfterDrawEventHandler(OnAfterDrawHandler);
			}

			gINT.ActiveView = ((IMxDocument)_application.Document).ActiveView;
			_viewEvents = gINT.ActiveView as IActiveViewEvents_Event;
			_viewEvents.AfterDraw += new IActiveViewEvents_AfterDrawEventHandler(OnAfterDrawHandler);
		}
		#endregion
	}
}
