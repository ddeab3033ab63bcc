namespace gINTArcGISToolbar
{
  using System;

  using System.Runtime.InteropServices;

  using ESRI.ArcGIS.ADF.BaseClasses;
  using ESRI.ArcGIS.ADF.CATIDs;
  using ESRI.ArcGIS.Carto;

  /// <summary>
  /// Imports the boreholes of the gINT projects the user selects: gINT exports them to its geodatabase,
  /// and the gINT layer is replaced by one over that database.
  /// </summary>
  [ComVisible(true)]
  [Guid("EB4D0249-D902-4E2D-9C3C-31C100D56369")]
  [ProgId("gINTArcGISToolbar.ImportPrjCmd")]
  public class ImportPrjCmd : BaseCommand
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

    #region class ImportPrjCmd
    public ImportPrjCmd()
    {
      m_category = "gINT ArcGIS Tools";
      m_caption = "Import gINT Projects";
      m_message = "Import gINT Projects";
      m_toolTip = "Import gINT Projects";
      m_name = m_category + "_" + m_caption;
      try
      {
        m_bitmap = global::gINTArcGISToolbar.gINTArcGISToolbarResources.ImportPrjCmd;
      }
      catch (Exception ex)
      {
        System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap");
      }
    }

    public override void OnCreate(object hook)
    {
    }

    public override void OnClick()
    {
      if (!gINT.Instance().SelectProjectsFnB(ref gINT.GPJList, ref gINT.CoordTable, ref gINT.EastField, ref gINT.NorthField))
        return;

      IGeoFeatureLayer gintLayer = ArcGISUtilities.GetGINTGeoFeatureLayer();
      if (gintLayer != null)
        gINT.MxDocument.FocusMap.DeleteLayer(gintLayer);
      ArcGISUtilities.ImportProjects();
    }
    #endregion
  }
}
