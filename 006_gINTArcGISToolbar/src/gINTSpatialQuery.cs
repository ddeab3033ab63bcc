namespace gINTArcGISToolbar
{
  /// <summary>
  /// gINT API: spatial queries.
  /// </summary>
  public partial class gINT
  {
    /// <summary>
    /// Tells gINT whether its queries act as spatial queries on the map's boreholes.
    /// </summary>
    public bool SpatialQueryActivate
    {
      set
      {
        m_gINT.SpatialQueryActivate = value;
      }
    }
  }
}
