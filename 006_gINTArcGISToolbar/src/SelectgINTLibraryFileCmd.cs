namespace gINTArcGISToolbar
{
  using System;

  using System.Runtime.InteropServices;

  using ESRI.ArcGIS.ADF.CATIDs;
  using ESRI.ArcGIS.Controls;
  using ESRI.ArcGIS.ArcMapUI;

  /// <summary>
  /// Prompts for the gINT library file to use.
  /// </summary>
  [ComVisible(true)]
  [Guid("9C3D5D97-4534-46AE-97D6-408586F78185")]
  [ProgId("gINTArcGISToolbar.SelectgINTLibraryFileCmd")]
  public class SelectgINTLibraryFileCmd : SelectionContextBaseCommand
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

    #region class SelectgINTLibraryFileCmd
    public SelectgINTLibraryFileCmd()
    {
      m_caption = "Select gINT Library File";
      m_message = "Select gINT Library File";
      m_toolTip = "Select gINT Library File";
      m_name = m_category + "_" + m_caption;
      
    }

    public override void OnCreate(object hook)
    {
      base.OnCreate(hook);
    }

    public override void OnClick()
    {
      base.OnClick();
      gINT.Instance().PromptForLibrary();
    }
    #endregion
  }
}
