namespace Bentley.ECOM.SharePointPlugin
  {
  using System;
  using System.Collections;
  using System.Collections.Generic;
  using System.Globalization;
  using System.Xml;
  using System.Security.Principal;
  using Bentley.ECSystem;
  using Bentley.ECSystem.Repository;
  using Bentley.ECObjects.Instance;
  using Bentley.ECObjects.Schema;
  using Bentley.EC.Persistence;
  using Bentley.EC.Persistence.Query;
  using Bentley.Exceptions;
  using ECObjects = Bentley.ECObjects.ECObjects;

  /// <summary>
  /// Utility class for getting useful info from ECSchema.
  /// </summary>
  public abstract class Utility
    {
    /// <summary>The type system of the keys of this plug-in's navigation nodes.</summary>
    public const string TYPESYSTEM_ECOBJECTS = Bentley.EC.Persistence.Utility.TYPESYSTEM_ECOBJECTS;

    private Utility()
      {
      }

    /// <summary>
    /// Returns the value of the attribute of the row node, taking the part after the lookup separator if there is one.
    /// </summary>
    /// <param name="rowNode">XmlNode data</param>
    /// <param name="attribute">Owstype</param>
    /// <returns>Returns the corresponding Owstype value, or null, if the requested Owstype doesn't exist.</returns>
    public static string GetOWSValue(XmlNode rowNode, string attribute)
      {
      return GetOWSValue (rowNode, attribute, false);
      }


    /// <summary>
    /// Returns the value of the attribute associated with the leaf node
    /// </summary>
    /// <param name="rowNode"></param>
    /// <param name="attribute"></param>
    /// <param name="bGetBeforeHash"></param>           
    /// <returns> Returns the corresponding Owstype value, or null, if the requested Owstype doesn't exist. </returns>
    public static string GetOWSValue (XmlNode rowNode, string attribute, bool bGetBeforeHash)
      {
      if (rowNode.Attributes[attribute] == null)
        return null;

      string nodeValue = rowNode.Attributes[attribute].Value;

      int iPos = nodeValue.IndexOf(";#");  //separator for lookup fields, format is lookupID;#Name

      if (iPos < 0)
        return nodeValue;

      if (bGetBeforeHash == false) //normally you want the value of NAme
        return nodeValue.Substring(iPos + 2);
      else //Keep the previous behaviour of ECOM compatability
        return nodeValue.Substring(0, iPos); //to get the lookup ID
      }

    /// <summary>
    /// Trim the front and back slas of a string
    /// </summary>
    /// <param name="inString">String need to be dealt with.</param>
    /// <returns>Returned string.</returns>
    public static string TrimSlashes(string inString)
      {
      string retString = inString;

      retString = TrimLeftSlash(retString);
      retString = TrimRightSlash(retString);

      return retString;
      }

    /// <summary>
    /// Trim the front slash of a string
    /// </summary>
    /// <param name="inString">String need to be dealt with.</param>
    /// <returns>Returned string.</returns>
    public static string TrimLeftSlash(string inString)
      {
      if (null == inString)
        return null;

      return inString.TrimStart(new char[] { '/' });
      }

    /// <summary>
    /// Trim the back slash of a string
    /// </summary>
    /// <param name="inString">String need to be dealt with.</param>
    /// <returns>Returned string.</returns>
    public static string TrimRightSlash(string inString)
      {
      if (null == inString)
        return null;

      return inString.TrimEnd(new char[] { '/' });
      }

    /// <summary>
    /// Get the server url trimmed the path info from an absolute url
    /// </summary>
    /// <param name="inString">Absolute url with full path info.</param>
    /// <returns>Server url info with request version.</returns>
    public static string GetServerUrl(string inString)
      {
      if (null == inString || (false == inString.StartsWith("http://", StringComparison.OrdinalIgnoreCase) && false == inString.StartsWith("https://", StringComparison.OrdinalIgnoreCase)))
        return null;

      string serverString = inString;
      string returnString = null;

      if (inString.StartsWith("http://", StringComparison.OrdinalIgnoreCase))
        {
        serverString = serverString.Remove(0, 7);
        int sPosition = serverString.IndexOf("/");

        if (sPosition != -1)
          returnString = "http://" + serverString.Substring(0, sPosition);
        else
          returnString = inString;
        }
      else if (inString.StartsWith("https://", StringComparison.OrdinalIgnoreCase))
        {
        serverString = serverString.Remove(0, 8);
        int sPosition = serverString.IndexOf("/");

        if (sPosition != -1)
          returnString = "https://" + serverString.Substring(0, sPosition);
        else
          returnString = inString;
        }

      return returnString;
      }

    /// <summary>
    /// Get the path starting from the doc library
    /// </summary>
    /// <param name="location">Repository site URL.</param>
    /// <param name="path">the file path info on server.</param>
    /// <returns>path in doc library, for example "/DocLibrary/123/456.doc".</returns>
    public static string GetPathInDocLib(string location, string path)
      {
      string server = Utility.GetServerUrl(location).ToLowerInvariant();

      if (0 == string.Compare(location, server, true, CultureInfo.InvariantCulture))
        return path;

      string rightLocation = location.ToLowerInvariant().Replace(server + "/", "");
      string resultPath = path.Substring(rightLocation.Length + 1);

      return resultPath;
      }

    /// <summary>
    /// Get a specific attribute value for a EC instance stored in a list.
    /// </summary>
    /// <param name="connection">The connection used to execute a query.</param>
    /// <param name="list">The EC object Id of the list in which the instance is stored.</param>
    /// <param name="attr">The name associated with the attribute value.</param>
    public static string GetListAttribute(RepositoryConnection connection, string list, string attr)
      {
      object schemaContext = PersistenceServiceFactory.GetService().GetSchemaContext(connection);
      IECSchema ecSchema = ECObjects.LocateSchema(SPConstants.SCHEMA_NAME, 1, 0, SchemaMatchType.LatestWriteCompatible, null, schemaContext);
      ECQuery query = QueryHelper.CreateQuery(ecSchema, new string[] { "DocumentLibrary" });
      query.WhereClause.Add(new ECInstanceIdExpression(list));
      QueryHelper.SelectProperties(query, new string[] { attr });

      using (QueryResults results = PersistenceServiceFactory.GetService().ExecuteQuery(connection, query))
        {
        if (null != results && results.Count > 0)
          {
          return results[0][attr].StringValue;
          }
        }
      return null;
      }

    /// <summary>
    /// Get the current user from the connection info
    /// </summary>
    /// <param name="connection">Connection of current repository.</param>
    /// <returns>The current user.</returns>
    public static string GetCurrentUser(RepositoryConnection connection)
      {
      Logger.Instance.trace("BEGIN: Utility.GetCurrentUser");

      if (connection == null)
        {
        throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));
        }

      //We need to be connected to server to get user info.
      SharePointRepositoryProvider provider = new SharePointRepositoryProvider();

      if (!provider.IsAuthenticated(connection))
        {
        throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));
        }

      string userName = null;

      userName = connection.ConnectionInfo.GetFieldValue(SPConstants.CREDENTIALFIELD_USERNAME);
      // Note: This check could be removed, since SharePointConnectionInfo sets this field, and it's always provided by a SharePointCredentialProvider instance
      // We may still have to keep it if we have to support other Credential Providers
      if (null == userName)
        {
        Logger.Instance.info("userName is null in GetCurrentUser.  Setting to WindowsIdentity instead.");
        WindowsIdentity identity = WindowsIdentity.GetCurrent();
        userName = identity.Name;
        }
      else
        {
        string domain = connection.ConnectionInfo.GetFieldValue(SPConstants.CREDENTIALFIELD_DOMAIN);

        if ((domain != null) &&
            (0 < domain.Length) &&
            (false == userName.ToLower().StartsWith(domain.ToLower())))
          {
          userName = domain + "\\" + userName;
          }
        }
      Logger.Instance.debug("Current user: {0}", userName);

      Logger.Instance.trace("END: Utility.GetCurrentUser");

      return userName;
      }

    /// <summary>
    /// Create a LockDescriptor structure to mock the lock status of the file based on the info retrieved from server side
    /// </summary>
    internal static LockDescriptor CreateLockDescriptor(bool isLocked, bool holdsLock, string lockOwner)
      {
      List<string> owners = null;

      LockState lockState = isLocked ? LockState.Persistent : LockState.NotLocked;

      if (isLocked)
        {
        owners = new List<string>();
        owners.Add(lockOwner);
        }

      return new LockDescriptor(lockState, false, holdsLock, owners);
      }

    /// <summary>
    /// Get the list properties of the specified document the current user belongs to.
    /// </summary>
    public static Hashtable GetFileDocLibProperties(RepositoryConnection connection, string listID)
      {

      if (connection == null)
        {
        throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));
        }

      //We need to be connected to server to get user info.
      SharePointRepositoryProvider provider = new SharePointRepositoryProvider();
      if (!provider.IsAuthenticated(connection))
        {
        throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));
        }

      string siteUrl = connection.RepositoryIdentifier.Location;

      return GetFileDocLibProperties(connection, siteUrl, listID);
      }

    public static Hashtable GetFileDocLibProperties(RepositoryConnection connection, string siteUrl, string listID)
      {

      if (connection == null)
        {
        throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));
        }

      SharePointRepositoryProvider provider = new SharePointRepositoryProvider();
      if (!provider.IsAuthenticated(connection))
        {
        throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));
        }

      if (siteUrl == null || listID == null)
        return null;

      Hashtable listProp = null;

      string extendedDataKey = "SharePointFileDocLibProperties" + siteUrl + listID;

      if (connection.ExtendedData.ContainsKey(extendedDataKey))
        return connection.ExtendedData[extendedDataKey] as Hashtable;

      object schemaContext = PersistenceServiceFactory.GetService().GetSchemaContext(connection);
      IECSchema ecSchema = ECObjects.LocateSchema(SPConstants.SCHEMA_NAME, 1, 0, SchemaMatchType.LatestWriteCompatible, null, schemaContext);
      ECQuery query = QueryHelper.CreateQuery(ecSchema, new string[] { "DocumentLibrary" });
      query.WhereClause.Add(new ECInstanceIdExpression(listID));

      QueryHelper.SelectProperties(query, new string[] { SPConstants.PROP_TITLE, SPConstants.PROP_IMAGE_URL, SPConstants.PROP_DEFAULT_VIEW_URL });

      using (QueryResults instances = PersistenceServiceFactory.GetService().ExecuteQuery(connection, query))
        {
        if (instances == null || instances.Count != 1)
          {
          return null;
          }

        listProp = new Hashtable();

        IECInstance instance = instances[0];
        if (!instance[SPConstants.PROP_TITLE].IsNull)
          {
          listProp["Title"] = instance[SPConstants.PROP_TITLE].StringValue;
          }

        if (!instance[SPConstants.PROP_IMAGE_URL].IsNull)
          {
          listProp["ImageUrl"] = connection.RepositoryIdentifier.Location + instance[SPConstants.PROP_IMAGE_URL].StringValue;
          }

        if (!instance[SPConstants.PROP_DEFAULT_VIEW_URL].IsNull)
          {
          string defaultViewURL = instance[SPConstants.PROP_DEFAULT_VIEW_URL].StringValue;

          defaultViewURL = defaultViewURL.Substring(0, defaultViewURL.IndexOf("/Forms"));
          defaultViewURL = defaultViewURL.Substring(defaultViewURL.LastIndexOf('/') + 1);
          listProp["RootFolder"] = connection.RepositoryIdentifier.Location + "/" + defaultViewURL;

          }
        }

      connection.ExtendedDataValueSetter.Add(extendedDataKey, listProp);

      return listProp;
      }

    /// <summary>
    /// Get the list properties of the specified document the current user belongs to.
    /// </summary>
    public static Hashtable GetDocLibProperties(RepositoryConnection connection, string listID, bool forceUpdate)
      {
      if (connection == null)
        {
        throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));
        }

      //We need to be connected to server to get user info.
      SharePointRepositoryProvider provider = new SharePointRepositoryProvider();
      if (!provider.IsAuthenticated(connection))
        {
        throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));
        }

      string siteUrl = connection.RepositoryIdentifier.Location;

      return GetDocLibProperties(connection, siteUrl, listID, forceUpdate);
      }

    /// <summary>
    /// Get the list properties of the specified document the current user belongs to.
    /// </summary>
    public static Hashtable GetDocLibProperties(RepositoryConnection connection, string siteUrl, string listID, bool forceUpdate)
      {
      if (connection == null)
        {
        throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));
        }

      //We need to be connected to server to get user info.
      SharePointRepositoryProvider provider = new SharePointRepositoryProvider();
      if (!provider.IsAuthenticated(connection))
        {
        throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));
        }

      Hashtable listProp = null;

      string extendedDataKey = "SharePointDocLibProperties" + siteUrl + listID;

      if (connection.ExtendedData.ContainsKey(extendedDataKey) && !forceUpdate)
        return connection.ExtendedData[extendedDataKey] as Hashtable;

      object schemaContext = PersistenceServiceFactory.GetService().GetSchemaContext(connection);

      IECSchema ecSchema = ECObjects.LocateSchema(SPConstants.SCHEMA_NAME, 1, 0, SchemaMatchType.LatestWriteCompatible, null, schemaContext);

      ECQuery query = QueryHelper.CreateQuery(ecSchema, new string[] { "DocumentLibrary" });

      query.WhereClause.Add(new ECInstanceIdExpression(listID));

      query.SelectClause.SelectAllProperties = true;

      using (QueryResults instances = PersistenceServiceFactory.GetService().ExecuteQuery(connection, query))
        {
        if (instances != null && instances.Count == 1)
          {
          listProp = GetDocLibProperties(instances[0]);

          connection.ExtendedDataValueSetter[extendedDataKey] = listProp;
          }
        }

      return listProp;
      }

    internal static Hashtable GetDocLibProperties(IECInstance instance)
      {
      Hashtable listProps = new Hashtable();

      listProps[SPConstants.PROP_REQUIRE_CHECKOUT] = GetInstanceProperty(instance[SPConstants.PROP_REQUIRE_CHECKOUT], false);
      listProps[SPConstants.PROP_ENABLE_VERSIONING] = GetInstanceProperty(instance[SPConstants.PROP_ENABLE_VERSIONING], false);
      listProps[SPConstants.PROP_ENABLE_MINOR_VERSION] = GetInstanceProperty(instance[SPConstants.PROP_ENABLE_MINOR_VERSION], false);
      listProps[SPConstants.PROP_MAJOR_VERSION_LIMIT] = GetInstanceProperty(instance[SPConstants.PROP_MAJOR_VERSION_LIMIT], (int)0);
      listProps[SPConstants.PROP_MAJOR_WITH_MINOR_VER_LIMIT] = GetInstanceProperty(instance[SPConstants.PROP_MAJOR_WITH_MINOR_VER_LIMIT], (int)0);
      listProps[SPConstants.PROP_SERVER_TEMPLATE] = GetInstanceProperty(instance[SPConstants.PROP_SERVER_TEMPLATE], (int)-1);
      listProps[SPConstants.PROP_TITLE] = GetInstanceProperty(instance[SPConstants.PROP_TITLE], null);

      return listProps;
      }

    private static object GetInstanceProperty(IECPropertyValue propertyValue, object defaultValue)
      {
      if (propertyValue == null)
        return defaultValue;

      return propertyValue.NativeValue;
      }

    public static IECClass GetDynamicListItemClass(RepositoryConnection connection, string listName)
      {
      object schemaContext = PersistenceServiceFactory.GetService().GetSchemaContext(connection);
      IECSchema dynamicSchema = ECObjects.LocateSchema(SPConstants.SCHEMA_DYNAMIC_NAME, 1, 0, SchemaMatchType.LatestWriteCompatible, null, schemaContext);

      foreach (IECClass ecClass in dynamicSchema)
        {
        // get dynamic list def.
        IECInstance listDef = ecClass.GetCustomAttributes(SPConstants.CA_SP_LISTDEF);

        if (listDef != null && listDef[SPConstants.PROP_NAME].StringValue == listName)
          {
          return ecClass;
          }
        }

      return null;
      }

    public static string GetDocumentTemplate(RepositoryConnection connection, string listID)
      {
      if (connection == null)
        {
        throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));
        }

      //We need to be connected to server to get user info.
      SharePointRepositoryProvider provider = new SharePointRepositoryProvider();
      if (!provider.IsAuthenticated(connection))
        {
        throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));
        }

      string siteUrl = connection.RepositoryIdentifier.Location;

      return GetDocumentTemplate(connection, siteUrl, listID);
      }

    public static string GetDocumentTemplate(RepositoryConnection connection, string siteUrl, string listID)
      {
      if (connection == null)
        {
        throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));
        }

      //We need to be connected to server to get user info.
      SharePointRepositoryProvider provider = new SharePointRepositoryProvider();
      if (!provider.IsAuthenticated(connection))
        {
        throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));
        }

      string documentTemplate = null;

      string extendedDataKey = "SharePointDocLibDocumentTemplate" + siteUrl + listID;

      if (!connection.ExtendedData.ContainsKey(extendedDataKey))
        {
        string relativeURL = GetListAttribute(connection, listID, SPConstants.PROP_DOC_TEMPLATE);

        documentTemplate = SetDocumentTemplate(connection, siteUrl, listID, relativeURL);
        }
      else
        {
        documentTemplate = connection.ExtendedData[extendedDataKey].ToString();
        }

      if (string.IsNullOrEmpty(documentTemplate))
        {
        Logger.Instance.info("The DocumentTemplateUrl is missing for site {0}, list {1}", siteUrl, listID);
        }

      return documentTemplate;
      }

    public static string SetDocumentTemplate(RepositoryConnection connection, string siteUrl, string listID, string documentTemplate)
      {
      string tempDocTemplate = null;

      if (documentTemplate != null && documentTemplate.Length > 0)
        {
        if (connection.ExtendedData.ContainsKey("ServerVersion") && connection.ExtendedData["ServerVersion"].ToString() == "3") //SP Server 2003
          {
          bool bIsSSL = false;

          if (siteUrl.StartsWith("http://"))
            tempDocTemplate = siteUrl.Remove(0, 7);
          else if (siteUrl.StartsWith("https://"))
            {
            tempDocTemplate = siteUrl.Remove(0, 8);
            bIsSSL = true;
            }

          if (-1 != tempDocTemplate.IndexOf("/"))
            tempDocTemplate = tempDocTemplate.Substring(0, tempDocTemplate.IndexOf("/"));

          if (!bIsSSL)
            tempDocTemplate = "http://" + tempDocTemplate + documentTemplate;
          else
            tempDocTemplate = "https://" + tempDocTemplate + documentTemplate;

          }
        else         //MOSS or later
          tempDocTemplate = siteUrl + documentTemplate;

        string extendedDataKey = "SharePointDocLibDocumentTemplate" + siteUrl + listID;

        if (tempDocTemplate != null && tempDocTemplate.Length > 0)
          connection.ExtendedDataValueSetter[extendedDataKey] = tempDocTemplate;
        }

      return tempDocTemplate;
      }

    }
  }// End of namespace Bentley.ECOM.SharePointPlugin
