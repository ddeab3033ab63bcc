namespace gINTArcGISToolbar
{
  using System;

  using ESRI.ArcGIS.ADF.BaseClasses;
  using ESRI.ArcGIS.Framework;

  /// <summary>
  /// Base of the commands that output graphic text docs reports.
  /// </summary>
  public abstract class GraphicTextDocsBaseCommand : BaseCommand
  {
    protected IApplication m_application;

    #region class GraphicTextDocsBaseCommand
    public GraphicTextDocsBaseCommand()
    {
      m_category = "gINT Graphic Text Docs";
    }

    public override void OnCreate(object hook)
    {
      m_application = hook as IApplication;
    }
    #endregion
  }
}
