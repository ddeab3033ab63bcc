/*
 * Creates one plug-in logger in the static constructor and hands it out through Instance.
 */
namespace Bentley.ECOM.SharePointPlugin
  {
  using Bentley.Logging;

  internal class Logger
    {
    private static ILogger m_logInstance;

    static Logger()
      {
      m_logInstance = LoggerManager.CreateLogger("Bentley.ECOM.SharePointPlugin");
      }

    /// <summary>
    /// Private, so the class is never instantiated.
    /// </summary>
    private Logger()
      {
      }
    
    internal static ILogger Instance 
      { 
      get { return m_logInstance; } 
      }
    }
  }
