namespace gINTArcGISToolbar
{
  using System;

  using System.Runtime.InteropServices;

  using ESRI.ArcGIS.ADF.BaseClasses;
  using ESRI.ArcGIS.ADF.CATIDs;

  /// <summary>
  /// Shows gINT's About screen of the toolbar.
  /// </summary>
  [ComVisible(true)]
  [Guid("E71A8C5F-1C52-435B-ABAB-DC13DEA8EA31")]
  [ProgId("gINTArcGISToolbar.AboutCmd")]
  public class AboutCmd : BaseCommand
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

    #region class AboutCmd
    public AboutCmd()
    {
      m_category = "gINT ArcGIS Tools";
      m_caption = "About gINT Toolbar";
      m_message = "About gINT Toolbar";
      m_toolTip = "About gINT Toolbar";
      m_name = m_category + "_" + m_caption;
      try
      {
        m_bitmap = global::gINTArcGISToolbar.gINTArcGISToolbarResources.AboutCmd;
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
      gINT.Instance().AboutArcGISToolbar();
    }
    #endregion
  }
}
