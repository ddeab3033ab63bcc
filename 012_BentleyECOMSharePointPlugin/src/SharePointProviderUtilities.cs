using System;
using System.Resources;
using System.Collections.Generic;

using Bentley.Collections;

using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Persistence.Operations;

using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects;

using Bentley.ECSystem;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;
using Bentley.Exceptions;


using Bentley.SharePoint.WebServices;
using System.Xml.Schema;

using System.Web.Services.Protocols;

namespace Bentley.ECOM.SharePointPlugin
{
    using ECObjects = Bentley.ECObjects.ECObjects;
    public abstract class SPConstants
    {
        /// <summary>Class name for a SharePoint site.</summary>
        public const string CLASS_SITE = "Web";
        /// <summary>Class name for a document library.</summary>
        public const string CLASS_DOCLIB = "DocumentLibrary";
        /// <summary>Class name for a document library's extended column set.</summary>
        public const string CLASS_EXTENDED_COLUMNS = "ExtendedListProperties";
        /// <summary>Class name for a document library folder.</summary>
        public const string CLASS_FOLDER = "Folder";
        /// <summary>Class name for a document library document.</summary>
        public const string CLASS_DOCUMENT = "Document";
        /// <summary>Class name for a document library picture.</summary>
        public const string CLASS_PICTURE = "Picture";
        /// <summary>Class name for a custom title block field.</summary>
        public const string CLASS_TITLEBLOCK_FIELD = "TitleBlockField";
        /// <summary>Class name for the custom title block list.</summary>
        public const string CLASS_TITLEBLOCK_LIST = "TitleBlockList";
        /// <summary>Class name for a SharePoint user.</summary>
        public const string CLASS_USER = "User";
        /// <summary>Class name for a document library view.</summary>
        public const string CLASS_VIEW = "View";
        /// <summary>Class name for a SharePoint list/library.</summary>
        public const string CLASS_LIST = "List";

        /// <summary>Class name for a template file in a list.</summary>
        public const string CLASS_TEMPLATE_FILE = "TemplateFile";
        public static readonly string CONTENT_TYPE_DESIGN_DOCUMENT = "0x0101D0D1";
        public static readonly string CONTENT_TYPE_AUTOCAD_DOC  = "0x0101D0D2";

        // %DataSource_RPC_Type%
        public static readonly string IMAGE_TYPE = "SPImageType";
        // %DataSource_RPC_ClassName%
        public static readonly string IMAGE_CLASS_TYPE = "SPImageClassType";
        public static readonly string IMAGE_EMBEDDED_TYPE = "SPImageEmbeddedType";

        public static readonly string SCHEMA_NAME = "Bentley_SP";
        public static readonly string SCHEMA_DYNAMIC_NAME = "Bentley_SP_Dynamic";
        public static readonly int SCHEMA_MAJOR_VERSION = 1;
        public static readonly int SCHEMA_MINOR_VERSION = 0;

        public static readonly string MONIKER = "moniker";

        public static readonly string REL_CLASS_DOCUMENT_CHECKED_OUT_BY = "DocumentCheckedOutBy";
        public static readonly string REL_CLASS_DOCUMENT_CREATOR = "DocumentCreator";
        public static readonly string REL_CLASS_DOCUMENT_PARENT = "DocumentParent";
        public static readonly string REL_CLASS_DOCUMENT_MODIFIER = "DocumentModifier";
        public static readonly string REL_CLASS_XPO_LIST_ITEM = "CustomColumnsForListItem";
        public static readonly string REL_CLASS_FOLDER_PARENT = "FolderParent";
        public static readonly string REL_CLASS_FOLDER_EDITOR = "FolderEditor";
        public static readonly string REL_CLASS_TEMPLATE_FILE_IN_LIST = "TemplateFileInList";
        public static readonly string REL_CLASS_ITEM_IN_LIST = "ItemInList";
        public static readonly string REL_CLASS_FOLDER_IN_LIST = "FolderInList";
        public static readonly string REL_CLASS_LIST_VIEW = "ListView";
        public static readonly string REL_CLASS_FIELD_IN_VIEW = "FieldInView";

        public static readonly string CA_SP_LISTDEF = "SP_LISTDEF";
        public static readonly string CA_SP_CHOICE_TYPE = "SP_CHOICE_TYPE";
        public static readonly string CA_SP_CURRENCY_TYPE = "SP_CURRENCY_TYPE";
        public static readonly string CA_SP_ARRAY_XML_DEF = "ARRAY_XML_DEF";
        public static readonly string CA_SP_LIST_SUBCLASS = "LIST_SUBCLASS";

        public static readonly string PROP_AUTHOR = "Author";
        public static readonly string PROP_BASE_TYPE = "BaseType";
        public static readonly string PROP_CHECK_OUT_USER = "CheckoutUser";
        public static readonly string PROP_CHECK_OUT_USER_ID = "CheckedOutUserId";
        public static readonly string PROP_CREATED = "Created";
        public static readonly string PROP_DEFAULT_VIEW = "DefaultView";
        public static readonly string PROP_DEFAULT_VIEW_URL = "DefaultViewUrl";
        public static readonly string PROP_DESCRIPTION = "Description";
        public static readonly string PROP_DISPLAY_NAME = "DisplayName";
        public static readonly string PROP_EDITOR = "Editor";

        public static readonly string PROP_DOC_ICON = "DocIcon";
        public static readonly string PROP_DOC_TYPE = "DocumentType";
        public static readonly string PROP_DOC_NAME = "DocumentName";
        public static readonly string PROP_DOC_MODIFIED = "DocumentModified";
        public static readonly string PROP_DOC_MODIFIEDBY = "DocumentModifiedBy";
        public static readonly string PROP_DOC_OUTTO = "DocumentCheckOutTo";
        public static readonly string PROP_DOC_TEMPLATE = "DocTemplateUrl";
        public static readonly string PROP_ENABLE_MINOR_VERSION = "EnableMinorVersion";
        public static readonly string PROP_ENABLE_VERSIONING = "EnableVersioning";

        public static readonly string PROP_FIELD_NAME = "FieldName";
        public static readonly string PROP_FIELD_TYPE = "FieldType";
        public static readonly string PROP_FIELD_VALUE = "FieldValue";
        public static readonly string PROP_FILE_REF = "FileRef";
        public static readonly string PROP_FILE_DIR_REF = "FileDirRef";
        public static readonly string PROP_FILE_LEAF_REF = "FileLeafRef";
        public static readonly string PROP_FILE_SIZE = "FileSizeDisplay";

        public static readonly string PROP_HIDDEN = "Hidden";

        public static readonly string PROP_ID = "ID";
        public static readonly string PROP_IMAGE_URL = "ImageUrl";
        public static readonly string PROP_IS_FOLDER = "IsFolder";
        public static readonly string PROP_ITEM_COUNT = "ItemCount";

        public static readonly string PROP_LINK_FILENAME = "LinkFilename";
        public static readonly string PROP_LOGIN_NAME = "LoginName";

        public static readonly string PROP_MAJOR_VERSION_LIMIT = "MajorVersionLimit";
        public static readonly string PROP_MAJOR_WITH_MINOR_VER_LIMIT = "MajorWithMinorVersionsLimit";
        public static readonly string PROP_MODIFIED = "Modified";

        public static readonly string PROP_NAME = "Name";

        public static readonly string PROP_OBJECT_TYPE = "FSObjType";

        public static readonly string PROP_REQUIRE_CHECKOUT = "RequireCheckout";

        public static readonly string PROP_SERVER_TEMPLATE = "ServerTemplate";
        public static readonly string PROP_SERVER_URL = "ServerUrl";

        public static readonly string PROP_TITLE = "Title";

        public static readonly string PROP_URL = "Url";

        public static readonly string PROP_VERSION = "_UIVersionString";

        public static readonly string PARENT_NODE = "ParentNode";

        public static readonly string PROVIDER_NAMESPACE = "Bentley.ECOM.SharePointPlugin";

        public static readonly string PLUGINID = "Bentley.ECOM.SharePointProvider";

        // note: all of the items in this list are string serializations
        // of IECContentGroup.GetKey()

        public static readonly string CONTENTGROUP_DEFAULT = PROVIDER_NAMESPACE + ".DefaultContentGroup";    // any and all non-extracted content

        public static readonly string ROOT_PATH_SP_FOLDERS = PROVIDER_NAMESPACE + ".SPFolder";

        public static readonly string EXT_DATA_DOCLIB_LIST = "SPExtendedDataDocLibList";

        internal static readonly string ECSESSION_CURRENTCREDENTIALS = PROVIDER_NAMESPACE + ".Credentials";
        internal static readonly string ECSESSION_CREDENTIALHASH = PROVIDER_NAMESPACE + ".CredentialHash";
        public static readonly string ECSESSION_PROVIDERVERSION = PROVIDER_NAMESPACE + ".ProviderVersion";
        public static readonly string ECSESSION_SPLOGINNAME = PROVIDER_NAMESPACE + ".SPLoginName";
        public static readonly string ECSESSION_LASTNODE = PROVIDER_NAMESPACE + ".SPLastNode";
        public static readonly string ECSESSION_VALIDDIRECTORY = "SessionValidDirectory"; //must match the value in Properties\product.provider.xsl

        public static readonly string CREDENTIALFIELD_SITE = @"site";
        public static readonly string CREDENTIALFIELD_USERNAME = @"username";
        public static readonly string CREDENTIALFIELD_PASSWORD = @"password";
        public static readonly string CREDENTIALFIELD_DOMAIN = @"domain";

        internal const string LSID_DOCUMENTLIBRARIES = @"DocumentLibraries";

        internal const string LSID_PLUGINDISPLAYNAME = @"ProviderDisplayName";

        internal const string SP_CUSTOM_COL_SINGLE_LINE = @"Text";
        internal const string SP_CUSTOM_COL_MULTI_LINE = @"Note";
        internal const string SP_CUSTOM_COL_MULTICHOICE = @"MultiChoice";
        internal const string SP_CUSTOM_COL_CHOICE = @"Choice";
        internal const string SP_CUSTOM_COL_NUMBER = @"Number";
        internal const string SP_CUSTOM_COL_CURRENCY = @"Currency";
        internal const string SP_CUSTOM_COL_DATETIME = @"DateTime";
        internal const string SP_CUSTOM_COL_LOOKUP = @"Lookup";
        internal const string SP_CUSTOM_COL_BOOLEAN = @"Boolean";
        internal const string SP_CUSTOM_COL_USER = @"User";
        internal const string SP_CUSTOM_COL_URL = @"URL";
        internal const string SP_CUSTOM_COL_CALCULATED = @"Calculated";

        internal const string LSID_SITE_LABEL = @"SiteLabel";

        internal const string LSID_CREDENTIALSFIELD_SITE = @"CredentialsSite";
        internal const string LSID_CREDENTIALSFIELD_USERNAME = @"CredentialsUsername";
        internal const string LSID_CREDENTIALSFIELD_PASSWORD = @"CredentialsPassword";
        internal const string LSID_CREDENTIALSFIELD_DOMAIN = @"CredentialsDomain";

        internal const string LSID_INVALID_CONNECTION_INFO = @"MissingConnectionInfo";

        internal const string LSID_UNDOINGCHECKOUT = @"UndoingCheckout";
        internal const string LSID_CHECKINGIN = @"CheckingIn";
        internal const string LSID_CHECKINFAILED = @"CheckinFailed";
        internal const string LSID_CHECKINFAILED_SESSIONTIMEOUT = @"CheckinFailedSessionTimeout";
        internal const string LSID_ALREADYCHECKEDOUT = @"AlreadyCheckedOutError";
        internal const string LSID_CONNECTIONCLOSED = @"NetworkConnectionClosedError";
        internal const string LSID_BADCREATELOCATION = @"BadCreateLocationError";
        internal const string LSID_BADKEY = @"BadKeyError";
        internal const string LSID_SESSION_TIMEOUT = @"SessionTimeoutError";

        internal const string LSID_FAILED_TO_SAVE_DOCUMENT = @"DocumentSaveError";
        internal const string LSID_LOCAL_FILE_NOT_FOUND = @"LocalFileNotFound";
        internal const string LSID_DEST_PATH_NOT_FOUND = @"DestinationPathNotFound";
        internal const string LSID_FOLDER_LOCATION_NOT_SPECIFIED = @"FolderLocationNotSpecified";
        internal const string LSID_DUPLICATE_FOLDER = @"DuplicateFolder";

        internal const string LSID_EXCEEDED_QUOTA = @"ExceededQuota";
        internal const string LSID_INSUFFICIENT_PRIV = @"InsufficientPrivilegesError";
        internal const string LSID_INSERT = @"insert";
        internal const string LSID_DELETE = @"delete";
        internal const string LSID_ANOTHER_USER = @"AnotherUser";
        internal const string LSID_CHECKOUT_FAILED = @"CheckOutFailed";

        internal const string LSID_INSUFFICIENT_ACCESS = @"InsufficientAccess";
        internal const string LSID_WORKINGIDRECTORY_FILE_NOT_FOUND = @"WorkingDirectoryFileNotFound";

        // error messages we get from fprpc
        // note: These are numbers because fprpc was returning error
        // codes rather than localized error messages
        // (using 587 instead of \x3 etc.)

        public static string FPRPC_ERR_ALREADY_CHECKED_OUT = "589838";
        public static string FPRPC_ERR_ACCESS_DENIED = "1966082";
        public static string FPRPC_ERR_ALREADY_EXISTS = "589826";
        public static string FPRPC_ERR_BAD_ARGUMENT = "589936";
        public static string FPRPC_ERR_INVALID_URL = "589829";

        /// <summary>Error message we get back if we're exceeding our quota when hitting WSS.</summary>
        public static int WSS_ERR_QUOTA_EXCEEDED = -2130575282;

        /// <summary>Error message we get back from WSS if we're denied access.</summary>
        public static int WSS_ERR_ACCESS_DENIED = -2147024891;

        /// <summary>Error message we get back from WSS if the folder already exists.</summary>
        public static int WSS_ERR_DUPLICATE_FOLDER = -2130245363;

        /// <summary> WSS_ERR error code we return when access is denied. </summary>
        public static int DWSERROR_NO_ACCESS = 3;
        /// <summary> WSS_ERR error code we return when doc library isn't found. </summary>
        public static int DWSERROR_LIST_NOT_FOUND = 7;
        /// <summary> WSS_ERR error code we return when doc library has too many items. </summary>
        public static int DWSERROR_TOO_MANY_ITEMS = 8;

        private SPConstants() { }   // everything here is a constant, so don't allow instantiation
    }

    /// <summary>
    /// Represents a parsed moniker and information retrieved from the moniker.
    /// </summary>
    public class Moniker
    {
        private string m_moniker;
        private string m_relativeUrl;
        private bool m_isFolder;
        private string m_listId;
        private string m_pathInLib;
        private RepositoryConnection m_connection;
        private int m_doesExistInLib = -1;

        public Moniker(string moniker, RepositoryConnection connection)
        {
            this.m_moniker = moniker.TrimEnd('/');
            this.m_connection = connection;

            if (m_moniker.StartsWith(connection.RepositoryIdentifier.Location, StringComparison.InvariantCultureIgnoreCase))
            {
                // moniker has site stripped off
                if (String.Compare(m_moniker, connection.RepositoryIdentifier.Location, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
                {
                    m_relativeUrl = m_moniker;
                }
                else
                {
                    m_relativeUrl = m_moniker.Substring(connection.RepositoryIdentifier.Location.Length + 1);
                }

                // strip off starting / from url, if any
                if (m_relativeUrl.IndexOf('/') == 0)
                {
                    m_relativeUrl = m_relativeUrl.Substring(1);
                }

                // strip off trailing / from url, if any
                if (m_relativeUrl.LastIndexOf('/') == m_relativeUrl.Length - 1 && m_relativeUrl.Length != 0)
                {
                    m_relativeUrl = m_relativeUrl.Substring(0, m_relativeUrl.Length - 1);
                }
            }
        }

        public override string ToString()
        {
            return m_moniker;
        }

        /// <summary>
        /// Returns the ID of the list that this moniker resides in, if any.
        /// </summary>
        public string ListId
        {
            get
            {
                if (m_listId != null)
                {
                    return m_listId;
                }
                if (!DoesMonikerExistInDocLib())
                {
                    return null;
                }
                m_listId = GetListId();
                return m_listId;
            }
        }

        public string RelativeUrl
        {
            get { return m_relativeUrl; }
        }

        /// <summary>
        /// Returns True if the moniker represents a SharePoint site.
        /// </summary>
        public bool IsSite()
        {
            if (String.IsNullOrEmpty(m_relativeUrl))
            {
                return false;
            }
            return String.Compare(m_moniker, m_connection.RepositoryIdentifier.Location, true, System.Globalization.CultureInfo.InvariantCulture) == 0;
        }

        /// <summary>
        /// Returns True if the moniker represents a SharePoint document library.
        /// </summary>
        public bool IsDocumentLibrary()
        {
            if (String.IsNullOrEmpty(m_relativeUrl))
            {
                return false;
            }
            return m_relativeUrl.IndexOf('/') == -1 && !String.IsNullOrEmpty(m_relativeUrl);
        }

        /// <summary>
        /// Returns True if the moniker represents a template file in a document library.
        /// </summary>
        public bool IsDocumentTemplate()
        {
            if (!DoesMonikerExistInDocLib())
            {
                return false;
            }
            string[] parts = m_pathInLib.Split('/');
            if (parts.Length > 1 && String.Compare(parts[1], "forms", true, System.Globalization.CultureInfo.InvariantCulture) == 0)
            {
                m_listId = GetListId();
                return true;
            }
            m_listId = null;
            return false;
        }

        /// <summary>
        /// Returns True if the moniker represents a folder in a document library.
        /// </summary>
        public bool IsFolder()
        {
            if (!DoesMonikerExistInDocLib())
            {
                return false;
            }
            if (m_isFolder)
            {
                m_listId = GetListId();
            }
            return m_isFolder;
        }

        /// <summary>
        /// Returns True if the moniker represents a file in a document library.
        /// </summary>
        public bool IsDocument()
        {
            if (!DoesMonikerExistInDocLib())
            {
                return false;
            }
            string[] parts = m_pathInLib.Split('/');
            if (parts.Length > 1 && String.Compare(parts[1], "forms", true, System.Globalization.CultureInfo.InvariantCulture) == 0)
            {
                return false;
            }
            if (!m_isFolder)
            {
                m_listId = GetListId();
            }
            return !m_isFolder;
        }

        /// <summary>
        /// Checks doclib to see if moniker exists and if it is a folder.
        /// </summary>
        public bool DoesMonikerExistInDocLib()
        {
            if (String.IsNullOrEmpty(m_relativeUrl))
            {
                m_pathInLib = null;
                m_isFolder = false;
                return false;
            }
            if (m_doesExistInLib != -1)
            {
                return m_doesExistInLib == 1;
            }
            m_pathInLib = null;
            m_isFolder = false;
            if (String.Compare(m_moniker, m_connection.RepositoryIdentifier.Location, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
            {
                m_doesExistInLib = 0;
                return false;
            }
            string serverUrl = Utility.GetServerUrl(m_connection.RepositoryIdentifier.Location);
            string urlPath = m_moniker.Substring(serverUrl.Length).TrimStart('/');
            m_pathInLib = Utility.GetPathInDocLib(m_connection.RepositoryIdentifier.Location, urlPath);
            SPSiteData siteData = new SPSiteData(m_connection);
            bool exists = siteData.DoesMonikerExistInDocLib(m_pathInLib, out m_isFolder);

            m_doesExistInLib = exists ? 1 : 0;
            return exists;
        }

        private string GetListId()
        {
            if (String.IsNullOrEmpty(m_relativeUrl))
            {
                return null;
            }
            string siteUrl = m_connection.RepositoryIdentifier.Location + "/" + m_relativeUrl.Substring(0, m_relativeUrl.IndexOf('/'));
            // get the list of all document libraries and find the GUID for the one we're interested in
            PersistenceService service = PersistenceServiceFactory.GetService();
            object context = service.GetSchemaContext(m_connection);
            IECSchema schema = ECObjects.LocateSchema(SPConstants.SCHEMA_NAME, SPConstants.SCHEMA_MAJOR_VERSION, SPConstants.SCHEMA_MINOR_VERSION, SchemaMatchType.Latest, null, context);
            ECQuery query = QueryHelper.CreateQuery(schema, SPConstants.CLASS_LIST);
            QueryHelper.WherePropertyExpressions(query, SPConstants.PROP_BASE_TYPE, RelationalOperator.Equal, ((int)SPBaseType.DocumentLibrary), LogicalOperator.And, SPConstants.PROP_HIDDEN, RelationalOperator.Equal, false);
            query.SelectClause.SelectAllProperties = true;
            using (QueryResults results = service.ExecuteQuery(m_connection, query, -1, LoadModifiers.LoadWithDescription))
            {
                foreach (IECInstance instance in results.ElementsInAllPages)
                {
                    MonikerDescriptor desc = LocationMonikerDescriptorAccessor.GetFrom(instance.ExtendedData);
                    if (String.Compare(siteUrl, desc.Moniker, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
                    {
                        return instance.InstanceId;
                    }
                }
            }
            return null;
        }
    }

    /// <summary>
    /// Caches instances retrieved from the DB, so that we don't have to keep doing
    /// queries.  In a little bit of a hacky way, we pull an inner class,
    /// InstanceInfo, from the cache that contains the instance we're interested in
    /// and the time at which the instance was loaded.  We do not allow caching of
    /// an instance more than 10 seconds, and we throw away the instance after a
    /// certain amount of time since we don't want to deal with expirations.  10
    /// seconds should be long enough that if the user repeatedly hits the PC (like
    /// if they're rotating a model in the render pane) that they don't cause
    /// additional queries to the DB, but it should be short enough so that we
    /// don't mask information that we got back from a GetMonikerInfo call.
    /// </summary>
    class InstanceCache : NamedValueAccessor<InstanceCache, InstanceCache>
    {
        private class InstanceInfo
        {
            public DateTime LoadTime;
            public IECInstance Instance;
        }

        private RepositoryConnection m_connection;
        private Dictionary<string, Dictionary<string, InstanceInfo>> m_cache;
        private TimeSpan m_expirationSpan = new TimeSpan(0, 0, 10);

        private InstanceCache(RepositoryConnection connection)
        {
            m_cache = new Dictionary<string, Dictionary<string, InstanceInfo>>();
            m_connection = connection;
        }

        public static InstanceCache GetInstance(RepositoryConnection connection)
        {
            if (connection == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));
            }
            SharePointRepositoryProvider sp = new SharePointRepositoryProvider();
            if (sp.GetState(connection, null) != ConnectionState.Available)
            {
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));
            }
            if (!IsContainedIn(connection.ExtendedData))
            {
                InstanceCache cache = new InstanceCache(connection);
                SetIn(connection, cache);
            }
            return GetFrom(connection.ExtendedData);
        }

        public IECInstance Get(string className, string instanceId)
        {
            Dictionary<string, InstanceInfo> cacheClass = null;
            InstanceInfo entry = null;
            // see if the instance is in the cache
            if (m_cache.ContainsKey(className))
            {
                cacheClass = m_cache[className];
                if (cacheClass.ContainsKey(instanceId))
                {
                    entry = cacheClass[instanceId];
                    if (entry.LoadTime + m_expirationSpan > System.DateTime.Now)
                    {
                        return entry.Instance;
                    }
                }
            }
            else
            {
                cacheClass = new Dictionary<string, InstanceInfo>();
                m_cache[className] = cacheClass;
            }
            // the instance isn't in the cache or it's expired,
            // pull it from the db
            {
                object context = PersistenceServiceFactory.GetService().GetSchemaContext(m_connection);
                IECSchema schema = ECObjects.LocateSchema(SPConstants.SCHEMA_NAME, SPConstants.SCHEMA_MAJOR_VERSION, SPConstants.SCHEMA_MINOR_VERSION, SchemaMatchType.Latest, null, context);
                ECQuery query = QueryHelper.CreateQuery(schema, className);
                query.WhereClause.Add(new ECInstanceIdExpression(new string[] { instanceId }));
                query.SelectClause.SelectAllProperties = true;
                if (className == SPConstants.CLASS_DOCUMENT)
                {
                    // for documents we need to traverse into the back end storage to pull the custom columns
                    string[] idParts = instanceId.Split(':');
                    if (idParts.Length != 2)
                    {
                        throw ThrowingPolicy.Apply(new ArgumentException("Invalid format for instance ID"));
                    }
                    IECClass listItemClass = Utility.GetDynamicListItemClass(m_connection, idParts[0]);
                    if (listItemClass != null)
                    {
                        IECSchema finalSchema = ECObjects.LocateSchema(SPConstants.SCHEMA_DYNAMIC_NAME, SPConstants.SCHEMA_MAJOR_VERSION, SPConstants.SCHEMA_MINOR_VERSION, SchemaMatchType.Latest, null, context);
                        IECRelationshipClass rel = schema.GetClass(SPConstants.REL_CLASS_XPO_LIST_ITEM) as IECRelationshipClass;
                        QueryHelper.SelectRelatedProperties(query, context, RelatedClassSpecifier.FormatString(SPConstants.SCHEMA_NAME, SPConstants.REL_CLASS_XPO_LIST_ITEM, RelatedInstanceDirection.Forward, SPConstants.SCHEMA_DYNAMIC_NAME, listItemClass.Name), true);
                    }
                }
                entry = new InstanceInfo();
                using (QueryResults results = PersistenceServiceFactory.GetService().ExecuteQuery(m_connection, query, -1, LoadModifiers.NoDescriptors | LoadModifiers.OmitFileInfo))
                {
                    if (results.Count == 0)
                    {
                        throw ThrowingPolicy.Apply(new InstanceDoesNotExistException());
                    }
                    entry.Instance = results[0];
                    entry.LoadTime = DateTime.Now;
                    cacheClass[instanceId] = entry;
                }
            }
            return entry.Instance;
        }

        public void Set(IECInstance instance)
        {
            Dictionary<string, InstanceInfo> cacheClass = null;
            if (m_cache.ContainsKey(instance.ClassDefinition.Name))
            {
                cacheClass = m_cache[instance.ClassDefinition.Name];
            }
            else
            {
                cacheClass = new Dictionary<string, InstanceInfo>();
                m_cache[instance.ClassDefinition.Name] = cacheClass;
            }
            InstanceInfo entry = new InstanceInfo();
            entry.Instance = instance;
            entry.LoadTime = DateTime.Now;
            cacheClass[instance.InstanceId] = entry;
        }

        public void Remove(string className, string instanceId)
        {
            if (!m_cache.ContainsKey(className))
            {
                return;
            }
            m_cache[className].Remove(instanceId);
        }
    }
}
