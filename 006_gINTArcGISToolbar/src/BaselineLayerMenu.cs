namespace gINTArcGISToolbar
{
  using System.Globalization;
  using System.Text;

  using ESRI.ArcGIS.Carto;
  using ESRI.ArcGIS.Geodatabase;
  using ESRI.ArcGIS.Geometry;

  /// <summary>
  /// The baseline layer the fence reports are drawn along.
  /// </summary>
  public class BaselineLayerMenu
  {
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
