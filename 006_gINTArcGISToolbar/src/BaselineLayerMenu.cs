namespace gINTArcGISToolbar
{
  using System;
  using System.Collections.Generic;
  using System.Globalization;
  using System.Runtime.InteropServices;
  using System.Text;

  using ESRI.ArcGIS.ADF.CATIDs;
  using ESRI.ArcGIS.ArcMapUI;
  using ESRI.ArcGIS.Carto;
  using ESRI.ArcGIS.Framework;
  using ESRI.ArcGIS.Geodatabase;
  using ESRI.ArcGIS.Geometry;
  using ESRI.ArcGIS.SystemUI;

  /// <summary>
  /// The baseline layer the fence reports are drawn along: a menu of the map's polyline layers, of which the
  /// one the user picks becomes the baseline layer.
  /// </summary>
  [ComVisible(true)]
  [Guid("1001A800-1DFA-4B1A-8CBA-B98DC855B198")]
  [ProgId("gINTArcGISToolbar.BaselineLayerMenu")]
  public class BaselineLayerMenu : IMultiItem
  {
    #region COM Registration Function(s)
    [ComRegisterFunction()]
    [ComVisible(false)]
    static void RegisterFunction(Type registerType)
    {
      // Required for ArcGIS Component Category Registrar support
      string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
      ControlsCommands.Register(regKey);
    }

    [ComUnregisterFunction()]
    [ComVisible(false)]
    static void UnregisterFunction(Type registerType)
    {
      // Required for ArcGIS Component Category Registrar support
      string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
      ControlsCommands.Unregister(regKey);
    }
    #endregion

    private readonly List<IFeatureLayer> m_layers = new List<IFeatureLayer>();

    public string Caption
    {
      get { return "Baseline Layer"; }
    }

    /// <summary>
    /// Lists the polyline feature layers of the focus map, one menu item each.
    /// </summary>
    public int OnPopup(object hook)
    {
      m_layers.Clear();
      IMap map = ((IMxDocument)((IApplication)hook).Document).FocusMap;
      for (int i = 0; i < map.LayerCount; i++)
      {
        IFeatureLayer layer = map.get_Layer(i) as IFeatureLayer;
        if (layer != null && layer.FeatureClass != null && layer.FeatureClass.ShapeType == esriGeometryType.esriGeometryPolyline)
          m_layers.Add(layer);
      }
      return m_layers.Count;
    }

    public string get_ItemCaption(int index)
    {
      return m_layers[index].Name;
    }

    public void OnItemClick(int index)
    {
      ArcGISUtilities.BaselineLayer = m_layers[index];
    }

    /// <summary>
    /// Gets the selected baseline of the baseline layer: the coordinates of each vertex separated by commas,
    /// the vertices by |. Empty when there is no baseline layer or nothing of it is selected.
    /// </summary>
    public static string GetCurrentBaseline()
    {
      IFeatureSelection selection = ArcGISUtilities.BaselineLayer as IFeatureSelection;
      if (selection == null || selection.SelectionSet == null)
        return "";

      ICursor cursor;
      selection.SelectionSet.Search(null, false, out cursor);
      IFeatureCursor features = (IFeatureCursor)cursor;

      StringBuilder baseline = new StringBuilder();
      for (IFeature feature = features.NextFeature(); feature != null; feature = features.NextFeature())
      {
        IPointCollection points = feature.Shape as IPointCollection;
        if (points == null)
          continue;
        for (int i = 0; i < points.PointCount; i++)
        {
          IPoint point = points.get_Point(i);
          if (baseline.Length > 0)
            baseline.Append("|");
          baseline.Append(point.X.ToString(CultureInfo.InvariantCulture)).Append(",").Append(point.Y.ToString(CultureInfo.InvariantCulture));
        }
      }
      return baseline.ToString();
    }
  }
}
