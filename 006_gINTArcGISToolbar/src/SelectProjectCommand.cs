namespace gINTArcGISToolbar
{
  using System;

  using System.Runtime.InteropServices;

  using ESRI.ArcGIS.ADF.CATIDs;
  using ESRI.ArcGIS.Controls;
  using ESRI.ArcGIS.ArcMapUI;

  /// <summary>
  /// Selects the boreholes of the current project.
  /// </summary>
  [ComVisible(true)]
  [Guid("486DC1B0-CC42-4E58-BF5E-0CA4D4ADCBBA")]
  [ProgId("gINTArcGISToolbar.SelectProjectCommand")]
  public class SelectProjectCommand : SelectionContextBaseCommand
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

    #region class SelectProjectCommand
    public SelectProjectCommand()
    {
      m_caption = "Select Project";
      m_message = "Select Project";
      m_toolTip = "Select Project";
      m_name = m_category + "_" + m_caption;
      
    }

    public override void OnCreate(object hook)
    {
      base.OnCreate(hook);
    }

    public override void OnClick()
    {
      base.OnClick();
      ArcGISUtilities.SelectCurrentProject();
    }
    #endregion
  }
}
