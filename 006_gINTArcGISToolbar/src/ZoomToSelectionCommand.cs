namespace gINTArcGISToolbar
{
  using System;

  using System.Runtime.InteropServices;

  using ESRI.ArcGIS.ADF.CATIDs;
  using ESRI.ArcGIS.Controls;
  using ESRI.ArcGIS.ArcMapUI;

  /// <summary>
  /// Zooms the map to the selected boreholes.
  /// </summary>
  [ComVisible(true)]
  [Guid("9B5B32B6-AB98-4D4E-8208-EE78C8AE0C66")]
  [ProgId("gINTArcGISToolbar.ZoomToSelectionCommand")]
  public class ZoomToSelectionCommand : SelectionContextBaseCommand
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

    #region class ZoomToSelectionCommand
    public ZoomToSelectionCommand()
    {
      m_caption = "Zoom To Selection";
      m_message = "Zoom To Selection";
      m_toolTip = "Zoom To Selection";
      m_name = m_category + "_" + m_caption;
      
    }

    public override void OnCreate(object hook)
    {
      base.OnCreate(hook);
    }

    public override void OnClick()
    {
      base.OnClick();
      ArcGISUtilities.ZoomSelection();
    }
    #endregion
  }
}
