namespace gINTArcGISToolbar
{
  using ESRI.ArcGIS.Carto;
  using ESRI.ArcGIS.Display;
  using ESRI.ArcGIS.esriSystem;
  using ESRI.ArcGIS.Geodatabase;

  /// <summary>
  /// Draws the gINT boreholes, the ones in the gINT selection highlighted.
  /// </summary>
  public class gINTRenderer : IFeatureRenderer
  {
    /// <summary>
    /// The renderer the gINT layer had before this one was set on it.
    /// </summary>
    public static IFeatureRenderer cachedRenderer = null;

    private readonly ISimpleMarkerSymbol m_boreholeSymbol = new SimpleMarkerSymbolClass();
    private readonly ISimpleMarkerSymbol m_selectedSymbol = new SimpleMarkerSymbolClass();

    public gINTRenderer()
    {
      IRgbColor black = new RgbColorClass();
      m_boreholeSymbol.Color = black;
      m_boreholeSymbol.Size = 6;

      IRgbColor cyan = new RgbColorClass();
      cyan.Red = 0;
      cyan.Green = 255;
      cyan.Blue = 255;
      m_selectedSymbol.Color = cyan;
      m_selectedSymbol.Size = 10;
    }

    /// <summary>
    /// The highlight symbol of the selected boreholes.
    /// </summary>
    public ISymbol SelectedSymbol
    {
      get { return m_selectedSymbol; }
    }

    public bool CanRender(IFeatureClass featClass, IDisplay Display)
    {
      return featClass != null;
    }

    public void Draw(IFeatureCursor Cursor, esriDrawPhase DrawPhase, IDisplay Display, ITrackCancel TrackCancel)
    {
      if (DrawPhase != esriDrawPhase.esriDPGeography)
        return;

      for (IFeature feature = Cursor.NextFeature(); feature != null; feature = Cursor.NextFeature())
      {
        Display.SetSymbol(ArcGISUtilities.SelectedFeatures.ContainsKey(feature.OID) ? m_selectedSymbol : m_boreholeSymbol);
        Display.DrawPoint(feature.Shape);
      }
    }
  }
}
