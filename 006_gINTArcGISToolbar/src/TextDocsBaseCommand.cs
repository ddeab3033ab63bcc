namespace gINTArcGISToolbar
{
  using System;

  using ESRI.ArcGIS.ADF.BaseClasses;
  using ESRI.ArcGIS.Framework;

  /// <summary>
  /// Base of the commands that output text docs reports.
  /// </summary>
  public abstract class TextDocsBaseCommand : BaseCommand
  {
    protected IApplication m_application;

    #region class TextDocsBaseCommand
    public TextDocsBaseCommand()
    {
      m_category = "gINT Text Docs";
    }

    public override void OnCreate(object hook)
    {
      m_application = hook as IApplication;
    }
    #endregion
  }
}
