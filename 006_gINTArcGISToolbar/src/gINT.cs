namespace gINTArcGISToolbar
{
  using System;
  using System.IO;
  using System.Collections.Generic;
  using System.Diagnostics.CodeAnalysis;
  using System.Reflection;
  using System.Security.Cryptography;
  using System.Windows.Forms;

  using ESRI.ArcGIS.ADF;
  using ESRI.ArcGIS.Carto;
  using ESRI.ArcGIS.Geodatabase;
  using ESRI.ArcGIS.Geometry;
  using ESRI.ArcGIS.Controls;
  using ESRI.ArcGIS.ArcMapUI;

  using gINT8;

  /// <summary>
  /// Miscellaneous gINT API.
  /// </summary>   
  public partial class gINT
  {
    
    #region static members and accessors
    public static string ModelType = "";
    public static string GPJList = "";
    public static string CoordTable = "";
    public static string EastField = "";
    public static string NorthField = "";
    public static string GeoDatabasePath = "";

    //Enterprise Stuff
    public static bool isEnterpriseDatabase=false;

    public static string sEntServer="";
    public static string sEntDatabase="";
    public static string sEntAuthenticationType="";
    public static string sEntUserName="";
    public static string sEntPassword="";
    public static string sEntProviderType="";
    public static string sEntConnStr="";
    public static string sOLEDBConnStr="";
    private static gINT m_Instance = null;

    private static string sEncryptionKey = "ENCRYPTION_KEY";
    private static string sEncryptionIV = "ENC_IV__";
    
    /// <summary>
    /// Gets ParentWnd.
    /// </summary>
    public static IntPtr ParentWnd
    {
        get { return m_ParentWnd; }
    }
    private static IntPtr m_ParentWnd;
    public static void SetParentWindowLong(Int32 value)
    {
      m_ParentWnd = new IntPtr(value);
    }

    private static IMxDocument _document = null;
    private static IActiveView _activeView = null;
    
    /// <summary>
    /// Gets or sets the active view.
    /// </summary>
    public static IActiveView ActiveView
    {
        set
        {
            _activeView = value;
        }

        get {return _activeView; }
    }
    /// <summary>
    /// Gets or sets the ArcMap document.
    /// </summary>
    public static IMxDocument MxDocument
    {
      set
      {
        _document = value;
      }

      get
      {
        return _document;
      }
    }
    #endregion

    #region Members
    protected gINT8.clsGintActiveX m_gINT;
    protected string m_sAppPath = Assembly.GetExecutingAssembly().Location;
    protected string sAppVersion = "08.30.04.260";
    protected string m_sProgramInfo = "gINT Toolbar for ArcGIS";
    protected string m_sCopyright = "";
    #endregion

    #region Singleton
    /// <summary>
    /// Access the 'singleton' instance of this class.
    /// </summary>
    public static gINT Instance()
    {
      if (m_Instance == null)
      {
        m_Instance = new gINT();
      }

      return m_Instance;
    }
    #endregion
    public gINT()
    {
      //instantiate the gINT ActiveX wrapper class
      m_gINT = new clsGintActiveX();
      m_Instance = this;
    }

    public static string EncryptString(string openText)
    {
      if (openText == null) { return null; }
      if (openText == "") { return ""; }
      try
      {
        System.Text.UTF8Encoding encoding = new System.Text.UTF8Encoding();
        RC2CryptoServiceProvider rc2 = new RC2CryptoServiceProvider();
        ICryptoTransform encryptor = rc2.CreateEncryptor(encoding.GetBytes(sEncryptionKey), encoding.GetBytes(sEncryptionIV));
        using (MemoryStream msEncrypt = new MemoryStream())
        {
          using (CryptoStream csEncrypt = new CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write))
          {
            byte[] toEncrypt = System.Text.Encoding.Unicode.GetBytes(openText);
            csEncrypt.Write(toEncrypt, 0, toEncrypt.Length);
            csEncrypt.FlushFinalBlock();
            byte[] encrypted = msEncrypt.ToArray();
            return System.Convert.ToBase64String(encrypted);
          }
        }
      }
      catch
      {
        return null;
      }
    }
    /// <summary>
    /// Decrypts a string encrypted with the EncryptString function.
    /// </summary>
    public static string DecryptString(string encryptedText)
    {
      if (encryptedText == null) { return null; }
      if (encryptedText == "") { return ""; }
      try
      {
        System.Text.UTF8Encoding encoding = new System.Text.UTF8Encoding();
        RC2CryptoServiceProvider rc2 = new RC2CryptoServiceProvider();
        ICryptoTransform decryptor = rc2.CreateDecryptor(encoding.GetBytes(sEncryptionKey), encoding.GetBytes(sEncryptionIV));
        using (MemoryStream msDecrypt = new MemoryStream(Convert.FromBase64String(encryptedText)))
        {
          using (CryptoStream csDecrypt = new CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read))
          {
            List<byte> temp = new List<byte>();
            int value;
            do
            {
              value = csDecrypt.ReadByte();
              if (value != -1)
              {
                temp.Add(Convert.ToByte(value));
              }
            }
            while (value != -1);
            return System.Text.Encoding.Unicode.GetString(temp.ToArray());
          }
        }
      }
      catch
      {
        return null;
      }
    }
    public bool PromptUserForEnterpriseDBFnB(ref string sEntServer, ref string sEntDatabase, ref string sEntAuthenticationType, ref string sEntUserName, ref string sEntPassword, ref string sEntProviderType, ref string sEntConnStr)
    {
      return m_gINT.PromptUserForEnterpriseDBFnB(ParentWnd.ToInt32(), ref sEntServer, ref sEntDatabase, ref sEntAuthenticationType, ref sEntUserName, ref sEntPassword, ref sEntProviderType, ref sEntConnStr);
    }
    /// <summary>
    /// Launches the Arc-gINT-About screen if
    /// not yet open, otherwise brings current
    /// window in focus.
    /// </summary>
    public void AboutArcGISToolbar()
    {
      m_gINT.AboutArcGISToolbar(m_sAppPath, sAppVersion, m_sProgramInfo, m_sCopyright);
    }

    /// <summary>
    /// Opens the dialog for gINT projects selection.
    /// </summary>
    /// <param name="gsGPJList"> The list of GPJ filenames.</param>
    /// <param name="gsCoordTable"> The selected coordinates table.</param>
    /// <param name="gsEastField"> The selected coordinates East Field.</param>
    /// <param name="gsNorthField"> The selected coordinates North Field.</param>
    public bool SelectProjectsFnB(ref string gsGPJList, ref string gsCoordTable, ref string gsEastField, ref string gsNorthField)
    {
      return m_gINT.SelectProjectsFnB(ref gsGPJList, ref gsCoordTable, ref gsEastField, ref gsNorthField);
    }

    /// <summary>
    /// Transfers coordinates from the chosen gINT projects to the geodatabase.
    /// </summary>
    /// <param name="gsGPJList"> The list of GPJ filenames.</param>
    /// <param name="gsCoordTable"> The selected coordinates table.</param>
    /// <param name="gsEastField"> The selected coordinates East Field.</param>
    /// <param name="gsNorthField"> The selected coordinates North Field.</param>
    public string IntegrateProjectsGeoDataFnS(ref string gsGPJList, string gsCoordTable, string gsEastField, string gsNorthField)
    {
      return m_gINT.IntegrateProjectsGeoDataFnS(ref gsGPJList, gsCoordTable, gsEastField, gsNorthField);
    }

    /// <summary>
    /// Get Library
    /// </summary>
    public string Library
    {
      get
      {
        try
        {
          return m_gINT.Library;
        }
        catch (Exception)
        {
          return "";
        }
      }
    }

    /// <summary>
    /// Displays a library selection dialog, prompt user to select a library.  Sets the library that gINT uses.  
    /// </summary>
    public string PromptForLibrary()
    {
      string library = "";
      m_gINT.ExecuteDialog(DLGS_Main, ref library);
      return library;
    }

    private const short DLGS_Main = 105;

    #region Output

    /// <summary>
    /// Makes an output string in the format expected by gINT for a literal text string
    /// </summary>
    /// <param name="source">The string to attach the length to</param>
    /// <returns>A new string that has the original string attached to the string length</returns>
    private static string MakeDataClipField(string source)
    {
      return (EncodeLength(source.Length) + source);
    }

    /// <summary>
    /// Converts a baseline string to the separator format expected by gINT
    /// </summary>
    /// <param name="baseline">The baseline with points separated by commas and segments by |</param>
    private static string EncodeBaseline(string baseline)
    {
      string baselineString = baseline;
      //replace | with two null characters
      baselineString = baselineString.Replace("|", "\0\0");
      //replace , with a null character
      baselineString = baselineString.Replace(",", "\0");
      return baselineString;
    }
    private static string EncodeLength(int length)
    {
      //split encoded length into two bytes, one that represents the total length size and one that represents the length of the total string
      string str = "";
      int num2 = 0;
      int num3 = 0;
      byte[] buffer = new byte[6];
      short num4 = 0;
      if (length > 0xFFFE)
      {
        buffer[0] = 0xff;
        buffer[1] = 0xff;
        num3 = 2;
        num2 = 6;
      }
      else
      {
        num3 = 0;
        num2 = 2;
      }
      for (int i = num3; (i < buffer.Length) && (num4 >= 0); i++)
      {
        buffer[i] = (byte)(length >> (num4 * 8));
        num4 = (short)((int)num4 + 1);
      }
      num3 = 0;
      while (num3 < num2)
      {
        str = str + (char)buffer[num3];
        num3++;
      }
      return str;
    }

    private string TokenizeParamater(string psData)
    {
      if (psData.Length > 0)
      {
        if (!psData.StartsWith("<<"))
        {
          return "<<" + psData.Trim () + ">>";
        }
      }
      return "";
    }

    public string GetEnterpriseConnectionString()
    {
      string entString = ArcGISUtilities.GetGINTGeoFeatureLayer().Name;
      string[] temp = null;
      string newString = "";

      if (entString.Contains(":"))
      {
        //TrustConnection
        newString = "Driver={SQL Server};Server=<<SERVER>>;Database=<<DATABASE>>;Integrated Security=SSPI;";
        temp = entString.Split(":".ToCharArray());
      }
      else if (entString.Contains(";"))
      {
        //User name and password connection
        newString = "Driver={SQL Server};Server=<<SERVER>>;Database=<<DATABASE>>;UID=<<USERID>>;PWD=<<PASSWORD>>;";
        temp = entString.Split(";".ToCharArray());
      }

      if (temp != null)
      {
        newString = newString.Replace("<<SERVER>>", temp[1]);
        newString = newString.Replace("<<DATABASE>>", temp[2]);

        if (entString.Contains(";"))
        {
          newString = newString.Replace("<<USERID>>", temp[3]);
          newString = newString.Replace("<<PASSWORD>>", DecryptString(temp[4]));
        }
      }

      return newString;
    }

    private string GetAccessDatabasePath()
    {
      return GeoDatabasePath;
    }

    private string GetDatabase()
    {
      if (ArcGISUtilities.IsGintEnterpriseDatabase())
      {
        return GetEnterpriseConnectionString();
      }
      else
      {
        return GPJList.Replace("\r\n", ","); 
      }
    }

    private string ExecuteDialogIndirect(short DialogID, string sDatabase, string sProjectList, string sReportType, string sBuffer)
    {
      //gINT requests input for gINT from the GIS using a tagged string that includes always the GIS projectlist, and .mdb path
      //desired tables or report and some possible selection subset such as borehole/points
      //the tagged string is returned to gINT by reference in the same function parameter.
      string TransferString = "";

      TransferString += TokenizeParamater("GIS");
      TransferString += TokenizeParamater(sDatabase);
      TransferString += TokenizeParamater(sProjectList);
      TransferString += TokenizeParamater(sReportType);
      TransferString += TokenizeParamater(sBuffer);

      m_gINT.ExecuteDialog(DialogID, ref TransferString);

      return TransferString;
    }
    #region Output Actions

    /// <summary>
    /// Output a bore log for all boreholes
    /// </summary>
    public void OutputBoreholeLog_AllBoreholes()
    {
      int BLOG_MNU = 280;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "Log", ArcGISUtilities.GetAllBoreholesList());
    }

    /// <summary>
    /// Output a bore log for all selected boreholes
    /// </summary>
    public void OutputBoreholeLog_SelectedBoreholes()
    {
      int BLOG_MNU = 280;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "Log", ArcGISUtilities.GetSelectedBoreholesList());
    }

    /// <summary>
    /// Output a bore log for the current borehole
    /// </summary>
    public void OutputBoreholeLog_CurrentBorehole()
    {
      int BLOG_MNU = 280;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "Log", ArcGISUtilities.GetCurrentProjectName() + "|" + ArcGISUtilities.GetCurrentBorehole());
    }

    /// <summary>
    /// Output a text table for all of the boreholes
    /// </summary>
    public void OutputTextTables_AllBoreholes()
    {
      int BLOG_MNU = 94;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "TextTbl", ArcGISUtilities.GetAllBoreholesList());
    }

    /// <summary>
    /// Output a text table for all of the selected boreholes
    /// </summary>
    public void OutputTextTables_SelectedBoreholes()
    {
      int BLOG_MNU = 94;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "TextTbl", ArcGISUtilities.GetSelectedBoreholesList());
    }

    /// <summary>
    /// Output a text table for the current borehole
    /// </summary>
    public void OutputTextTables_CurrentBorehole()
    {
      int BLOG_MNU = 94;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "TextTbl", ArcGISUtilities.GetCurrentProjectName() + "|" + ArcGISUtilities.GetCurrentBorehole());
    }

    /// <summary>
    /// Output a text report into MS Word for all of the boreholes
    /// </summary>
    public void OutputTextDocs_AllBoreholes()
    {
      int BLOG_MNU = 154;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "TextDoc", ArcGISUtilities.GetAllBoreholesList());
    }

    /// <summary>
    /// Output a text report into MS Word for all of the selected boreholes
    /// </summary>
    public void OutputTextDocs_SelectedBoreholes()
    {
      int BLOG_MNU = 154;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "TextDoc", ArcGISUtilities.GetSelectedBoreholesList());
    }

    /// <summary>
    /// Output a text report into MS Word for the current borehole
    /// </summary>
    public void OutputTextDocs_CurrentBorehole()
    {
      int BLOG_MNU = 154;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "TextDoc", ArcGISUtilities.GetCurrentProjectName() + "|" + ArcGISUtilities.GetCurrentBorehole());
    }

    /// <summary>
    /// Output a site map report
    /// </summary>
    public void OutputSiteMap_AllBoreholes()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "SiteMapReport", ArcGISUtilities.GetAllBoreholesList());
    }

    /// <summary>
    /// Output a site map report for selected boreholes
    /// </summary>
    public void OutputSiteMap_SelectedBoreholes()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "SiteMapReport", ArcGISUtilities.GetSelectedBoreholesList());
    }

    /// <summary>
    /// Output a site map report for the current borehole
    /// </summary>
    public void OutputSiteMap_CurrentBorehole()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "SiteMapReport", ArcGISUtilities.GetCurrentProjectName() + "|" + ArcGISUtilities.GetCurrentBorehole());
    }

    /// <summary>
    /// Output a histogram report
    /// </summary>
    public void OutputHistogram_AllBoreholes()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "Hist", ArcGISUtilities.GetAllBoreholesList());
    }

    /// <summary>
    /// Output a histogram report for selected boreholes
    /// </summary>
    public void OutputHistogram_SelectedBoreholes()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "Hist", ArcGISUtilities.GetSelectedBoreholesList());
    }

    /// <summary>
    /// Output a histogram report for the current borehole
    /// </summary>
    public void OutputHistogram_CurrentBorehole()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "Hist", ArcGISUtilities.GetCurrentProjectName() + "|" + ArcGISUtilities.GetCurrentBorehole());
    }

    /// <summary>
    /// Output a graphs report for all boreholes
    /// </summary>
    public void OutputGraphs_AllBoreholes()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "Graph", ArcGISUtilities.GetAllBoreholesList());
    }

    /// <summary>
    /// Output a graphs report for selected boreholes
    /// </summary>
    public void OutputGraphs_SelectedBoreholes()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "Graph", ArcGISUtilities.GetSelectedBoreholesList());
    }

    /// <summary>
    /// Output a graphs report for current borehole
    /// </summary>
    public void OutputGraphs_CurrentBorehole()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "Graph", ArcGISUtilities.GetCurrentProjectName() + "|" + ArcGISUtilities.GetCurrentBorehole());
    }

    /// <summary>
    /// Output a graphic text docs report for all boreholes
    /// </summary>
    public void OutputGraphicTextDocs_AllBoreholes()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "GrfcText", ArcGISUtilities.GetAllBoreholesList());
    }

    /// <summary>
    /// Output a graphic text docs report for selected boreholes
    /// </summary>
    public void OutputGraphicTextDocs_SelectedBoreholes()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "GrfcText", ArcGISUtilities.GetSelectedBoreholesList());
    }

    /// <summary>
    /// Output a graphic text docs report for the current borehole
    /// </summary>
    public void OutputGraphicTextDocs_CurrentBorehole()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "GrfcText", ArcGISUtilities.GetCurrentProjectName() + "|" + ArcGISUtilities.GetCurrentBorehole());
    }

    /// <summary>
    /// Output a graphic table report for all boreholes
    /// </summary>
    public void OutputGraphicTable_AllBoreholes()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "GrfcTbl", ArcGISUtilities.GetAllBoreholesList());
    }

    /// <summary>
    /// Output a graphic table report for selected boreholes
    /// </summary>
    public void OutputGraphicTable_SelectedBoreholes()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "GrfcTbl", ArcGISUtilities.GetSelectedBoreholesList());
    }

    /// <summary>
    /// Output a graphic table report for the current borehole
    /// </summary>
    public void OutputGraphicTable_CurrentBorehole()
    {
      int BLOG_MNU = 93;
      ExecuteDialogIndirect((short)BLOG_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "GrfcTbl", ArcGISUtilities.GetCurrentProjectName() + "|" + ArcGISUtilities.GetCurrentBorehole());
    }

    /// <summary>
    /// Invoke the Borehole Details dialog
    /// </summary>
    public void BoreholeDetails()
    {
      int BHDETAILS_MNU = 281;
      string sBuffer = "";
      sBuffer += MakeDataClipField(GetDatabase());
      sBuffer += MakeDataClipField("POINT");
      sBuffer += MakeDataClipField(ArcGISUtilities.GetCurrentBorehole());
      
      if (ArcGISUtilities.IsGintEnterpriseDatabase())
      {
        sBuffer += MakeDataClipField(ArcGISUtilities.GetEnterpriseProjectId().ToString());
        sBuffer += MakeDataClipField(ArcGISUtilities.GetCurrentProjectName());
      }
      
      ExecuteDialogIndirect((short)BHDETAILS_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "BH Details", sBuffer);
    }

    /// <summary>
    /// Invoke the Borehole Details dialog - Any Table
    /// </summary>
    public void BoreholeDetailsAnyTable()
    {
      int BHDETAILS_MNU = 287;

      string sBuffer = "";
      sBuffer += MakeDataClipField(GetDatabase());
      sBuffer += MakeDataClipField("POINT");
      sBuffer += MakeDataClipField(ArcGISUtilities.GetCurrentBorehole());
      sBuffer += MakeDataClipField(ArcGISUtilities.GetCurrentBorehole());
      
      if (ArcGISUtilities.IsGintEnterpriseDatabase())
      {
        sBuffer += MakeDataClipField(ArcGISUtilities.GetEnterpriseProjectId().ToString());
        sBuffer += MakeDataClipField(ArcGISUtilities.GetCurrentProjectName());
      }

      ExecuteDialogIndirect((short)BHDETAILS_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "Project Table", sBuffer);
    }

    /// <summary>
    /// Invoke the Project Details dialog
    /// </summary>
    public void ProjectDetails()
    {
      int PROJDETAILS_MNU = 281;

      string sBuffer = "";
      sBuffer += MakeDataClipField(GetDatabase());
      sBuffer += MakeDataClipField("PROJECT");

      if (ArcGISUtilities.IsGintEnterpriseDatabase())
      {
        sBuffer += MakeDataClipField(ArcGISUtilities.GetEnterpriseProjectId().ToString());
        sBuffer += MakeDataClipField(ArcGISUtilities.GetCurrentProjectName());
      }

      ExecuteDialogIndirect((short)PROJDETAILS_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "PROJECT DETAILS", sBuffer);
    }

    public void BoreholeAssociatedFiles()
    {
      int ASSOCFILES_MNU = 440;
      string sBuffer = "";
      sBuffer += MakeDataClipField(GetDatabase());
      sBuffer += MakeDataClipField("POINT");
      sBuffer += MakeDataClipField(ArcGISUtilities.GetCurrentBorehole());

      if (ArcGISUtilities.IsGintEnterpriseDatabase())
      {
        sBuffer += MakeDataClipField(ArcGISUtilities.GetEnterpriseProjectId().ToString());
        sBuffer += MakeDataClipField(ArcGISUtilities.GetCurrentProjectName());
      }

      ExecuteDialogIndirect((short)ASSOCFILES_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "BH Assoc Files", sBuffer);
    }

    /// <summary>
    /// Invokes the query dialog in gINT
    /// </summary>
    public void Queries()
    {
      SpatialQueryActivate = false;
      if (ArcGISUtilities.IsGintEnterpriseDatabase())
      {
        SpatialQueryActivate = true;
      }
      int QUERIES_MNU = 255;
      ExecuteDialogIndirect((short)QUERIES_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "Queries", ArcGISUtilities.GetAllBoreholesList());
    }

    public void OutputFence_AllBoreholes()
    {
      int FENCEREPORT_MNU = 286;

      string sBuffer = "";
      try
      {
        sBuffer = ExecuteDialogIndirect(160, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "NONE", MakeDataClipField(EncodeBaseline(BaselineLayerMenu.GetCurrentBaseline())));
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message, "Unable to output fence report...", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        return;
      }

      if (sBuffer.CompareTo("") == 0)
      {
        sBuffer = MakeDataClipField(EncodeBaseline(BaselineLayerMenu.GetCurrentBaseline()));
      }

      //remove front area code
      sBuffer = sBuffer.Substring(2);
      sBuffer = sBuffer.Replace('\0', '|');
      sBuffer = sBuffer.Replace("||", "\r");
      sBuffer += "|\r";

      ExecuteDialogIndirect((short)FENCEREPORT_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "Fence", ArcGISUtilities.GetAllBoreholesList() + "\t" + sBuffer);
    }

    public void OutputFence_SelectedBoreholes()
    {
      int FENCEREPORT_MNU = 286;

      string sBuffer = "";
      try
      {
        sBuffer = ExecuteDialogIndirect(160, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "NONE", MakeDataClipField(EncodeBaseline(BaselineLayerMenu.GetCurrentBaseline())));
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message, "Unable to output fence report...", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        return;
      }

      if (sBuffer.CompareTo("") == 0)
      {
        sBuffer = MakeDataClipField(EncodeBaseline(BaselineLayerMenu.GetCurrentBaseline()));
      }

      //remove front area code
      sBuffer = sBuffer.Substring(2);
      sBuffer = sBuffer.Replace('\0', '|');
      sBuffer = sBuffer.Replace("||", "\r");
      sBuffer += "|\r";

      ExecuteDialogIndirect((short)FENCEREPORT_MNU, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "Fence", ArcGISUtilities.GetSelectedBoreholesList() + "\t" + sBuffer);
    }

    public void OutputFence_CurrentBorehole()
    {
      int FENCEREPORT_MNU = 286;
      string sBuffer = "";
      try
      {
        sBuffer = ExecuteDialogIndirect(160, GetDatabase(), ArcGISUtilities.GetSelectedProjectList(), "NONE", MakeDataClipField(EncodeBaseline(BaselineLayerMenu.GetCurrentBaseline())));
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message, "Unable to output fence report...", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        return;
      }

      if (sBuffer.CompareTo("") == 0)
      {
        sBuffer = MakeDataClipField(EncodeBaseline(BaselineLayerMenu.GetCurrentBaseline()));
      }

      //remove front area code
      sBuffer = sBuffer.Substring(2);
      sBuffer = sBuffer.Replace('\0', '|');
      sBuffer = sBuffer.Replace("||", "\r");
      sBuffer += "|\r";

      ExecuteDialogIndirect((short)FENCEREPORT_MNU, GetDatabase(), ArcGISUtilities.GetAllProjectList(), "Fence", ArcGISUtilities.GetCurrentProjectName() + "|" + ArcGISUtilities.GetCurrentBorehole() + "\t" + sBuffer);
    }

    #endregion
    
    #endregion
  }

}
