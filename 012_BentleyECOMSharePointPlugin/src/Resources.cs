namespace Bentley.ECOM.SharePointPlugin
  {
  using System.Resources;

  /// <summary>Defines methods to access localized strings.
  /// This file was generated based on ParserGen.Net definition file "SharePointPlugin.pdef".</summary>
  /// <remarks>Do not modify this file as any changes will be overwritten the next time this file is generated.</remarks>
  internal class Resources
    {
    // Resources constructor is only declared to avoid default constructor compile error. Class only have static method.
    public Resources()
      {
      }
    
    public static ResourceManager LocalizedStrings
      {
      get { return s_localizedStrings; }
      }

    private static ResourceManager s_localizedStrings;
    static Resources()
      {
      s_localizedStrings = new ResourceManager("LocalizedStrings", System.Reflection.Assembly.GetExecutingAssembly());
      }
    }
  }
