namespace gINTArcGISToolbar
{
  using System;

  using System.Runtime.InteropServices;

  using ESRI.ArcGIS.ADF.BaseClasses;
  using ESRI.ArcGIS.ADF.CATIDs;

  /// <summary>
  /// Imports the boreholes of a gINT enterprise database, which gINT prompts the user for.
  /// </summary>
  [ComVisible(true)]
  [Guid("560AE5C4-A0DA-4F74-B71E-E0D094A26E3E")]
  [ProgId("gINTArcGISToolbar.ImportEntPrjCmd")]
  public class ImportEntPrjCmd : BaseCommand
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

    #region class ImportEntPrjCmd
    public ImportEntPrjCmd()
    {
      m_category = "gINT ArcGIS Tools";
      m_caption = "Import gINT Enterprise Projects";
      m_message = "Import gINT Enterprise Projects";
      m_toolTip = "Import gINT Enterprise Projects";
      m_name = m_category + "_" + m_caption;
      try
      {
        m_bitmap = global::gINTArcGISToolbar.gINTArcGISToolbarResources.ImportEntPrjCmd;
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
      ArcGISUtilities.AddXYEventLayer(gINT.ActiveView, gINT.MxDocument.FocusMap, "");
      ArcGISUtilities.EnsureProperRendererOnGINTLayer(gINT.ActiveView, gINT.MxDocument.FocusMap);
    }
    #endregion
  }
}
