namespace gINTArcGISToolbar
{
  using System;

  using ESRI.ArcGIS.ADF.BaseClasses;
  using ESRI.ArcGIS.Framework;

  /// <summary>
  /// Base of the commands of the selection tool's context menu.
  /// </summary>
  public abstract class SelectionContextBaseCommand : BaseCommand
  {
    protected IApplication m_application;

    #region class SelectionContextBaseCommand
    public SelectionContextBaseCommand()
    {
      m_category = "gINT ArcGIS Tools";
    }

    public override void OnCreate(object hook)
    {
      m_application = hook as IApplication;
    }
    #endregion
  }
}
