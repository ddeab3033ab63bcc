namespace gINTArcGISToolbar
{
  using System;

  using ESRI.ArcGIS.ADF.BaseClasses;
  using ESRI.ArcGIS.Framework;

  /// <summary>
  /// Base of the commands that output graphs reports.
  /// </summary>
  public abstract class GraphsBaseCommand : BaseCommand
  {
    protected IApplication m_application;

    #region class GraphsBaseCommand
    public GraphsBaseCommand()
    {
      m_category = "gINT Graphs";
    }

    public override void OnCreate(object hook)
    {
      m_application = hook as IApplication;
    }
    #endregion
  }
}
