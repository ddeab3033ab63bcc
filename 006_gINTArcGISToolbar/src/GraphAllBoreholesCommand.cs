namespace gINTArcGISToolbar
{
  using System;

  using System.Runtime.InteropServices;

  using ESRI.ArcGIS.ADF.CATIDs;
  using ESRI.ArcGIS.Controls;
  using ESRI.ArcGIS.ArcMapUI;

  /// <summary>
  /// Outputs a graphs report for all boreholes.
  /// </summary>
  [ComVisible(true)]
  [Guid("6BEA87F5-CE28-4421-9298-A69CABB66A67")]
  [ProgId("gINTArcGISToolbar.GraphAllBoreholesCommand")]
  public class GraphAllBoreholesCommand : GraphsBaseCommand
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

    #region class GraphAllBoreholesCommand
    public GraphAllBoreholesCommand()
    {
      m_caption = "All Boreholes";
      m_message = "All Boreholes";
      m_toolTip = "All Boreholes";
      m_name = m_category + "_" + m_caption;
      
    }

    public override void OnCreate(object hook)
    {
      base.OnCreate(hook);
    }

    public override void OnClick()
    {
      base.OnClick();
      gINT.Instance().OutputGraphs_AllBoreholes();
    }
    #endregion
  }
}
