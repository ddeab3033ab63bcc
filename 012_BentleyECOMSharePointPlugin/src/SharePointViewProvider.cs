/*
 * Builds presentation views for navigation nodes of a SharePoint repository connection. GetView
 * checks its arguments, confirms the connection is handled by the SharePoint repository provider
 * and is open, then picks a view by the node's class. A null node, Web and TemplateFile get a
 * navigation-node view. Folder and List get either a flexible list of folder and document (or
 * picture) queries or a property pane. Document and Picture get a property pane. Every query is
 * built by CreateContentQuery against the schema that GetSPSchema finds through the persistence
 * service, and the policy overrides are empty.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Collections;
using System.IO;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Operations;
using Bentley.ECSystem;
using Bentley.ECSystem.Extensibility;
using Bentley.EC.Persistence.Query;
using Bentley.ECSystem.Repository;
using Bentley.EC.Plugin;
using Bentley.EC.Presentation.Navigation;
using Bentley.EC.Presentation.View;
using Bentley.ECSystem.Session;
using Bentley.ECObjects.UI;
using Bentley.EC.Presentation;
using Bentley.Exceptions;
using Bentley.Collections;

namespace Bentley.ECOM.SharePointPlugin
{
    /// <summary>
    /// Implementation of the Sharepoint view provider.
    /// </summary>
    [ECExtension]
    public class SharePointViewProvider : ViewProvider
    {
        // Value of the session state reported for an open connection.
        private const int SessionStateOpen = (int)ConnectionState.Available;

        //PersistenceService object
        private PersistenceService m_persistenceService;

        /**********************************************************************
        * Constructor
        **********************************************************************/
        /// <summary>
        /// Constructor
        /// </summary>
        public SharePointViewProvider()
        {
            // The service is fetched once here and used by GetViewFields and GetSPSchema;
            // GetFolderListView asks the factory again for its schema context.
            m_persistenceService = PersistenceServiceFactory.GetService();
        }

        #region ViewProvider members
        /// <summary>
        /// Gets the plugin identifier.
        /// </summary>
        public override ECPluginIdentifier GetECPluginIdentifier(ECSession session)
        {
            // Without a session the thread's current culture is used, so the display name is still
            // localized.
            System.Globalization.CultureInfo culture = (session == null) ?System.Globalization.CultureInfo.CurrentCulture:session.Culture;
            return new ECPluginIdentifier(SPConstants.PLUGINID, Resources.LocalizedStrings.GetString("ProviderDisplayName", culture));
        }

        /// <summary>
        /// Gets the provider policy.
        /// This will determine if the provider's capabilities.
        /// </summary>
        public override void GetProviderPolicy(ViewServicePolicy policy, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
        }

        /// <summary>
        /// Gets the repository policy.
        /// This will determine if the provider can handle the given repository.
        /// </summary>
        public override void GetRepositoryPolicy(ViewServicePolicy policy, RepositoryIdentifier repositoryIdentifier, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
        }

        /// <summary>
        /// Gets the repository connection policy.
        /// This will determine if the provider can handle the given repository connection.
        /// </summary>
        public override void GetRepositoryConnectionPolicy(ViewServicePolicy policy, RepositoryConnection repositoryConnection, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
        }

        /// <summary>
        /// Gets the class policy.
        /// This will determine if the provider can provider a particular type of node.
        /// </summary>
        public override void GetClassPolicy(ViewServicePolicy policy, RepositoryConnection repositoryConnection, IECClass ecClass, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
        }

        /// <summary>
        /// Gets the instance policy.
        /// This will determine if the provider can provider a particular type of node.
        /// </summary>
        public override void GetInstancePolicy(ViewServicePolicy policy, RepositoryConnection repositoryConnection, IECInstance instance, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
        }

        /// <summary>
        /// Gets the instance policy.
        /// This will determine if the provider can provider a particular type of node.
        /// </summary>
        public override void GetInstancePolicy(ViewServicePolicy policy, RepositoryConnection repositoryConnection, ECTypedKey typedKey, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
        }

        /// <summary>
        /// Gets an ECView for the given navigation node.
        /// </summary>
        public override void GetView(RepositoryConnection connection, ECView ecView, NavNode navNode, string[] requiredFields, IExtendedParameters extendedParameters)
        {
            // Both arguments are checked before any repository work, and the exceptions pass
            // through ThrowingPolicy.Apply before being thrown.
            if (null == connection)
                throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));
            if (null == ecView)
                throw ThrowingPolicy.Apply(new ArgumentNullException("ecView"));

            // A connection this provider does not support makes the method return without touching
            // ecView.
            SharePointRepositoryProvider repoProvider = new SharePointRepositoryProvider();
            if (!repoProvider.SupportsConnection(connection))
                return;

            // The session state is compared as an int with SessionStateOpen; any other state is
            // reported as a closed repository rather than yielding an empty view.
            if ((int)repoProvider.CheckSessionState(connection) != SessionStateOpen)
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));

            // A null node stands for the connection root and gets the navigation-node view.
            if (null == navNode)
            {
                GetNavNodeView(connection, ecView, requiredFields, extendedParameters);
                return;
            }

            
            // Keys from any type system other than ECObjects are ignored and leave ecView
            // unchanged.
            if (navNode.Key.TypeSystem != Bentley.EC.Persistence.Utility.TYPESYSTEM_ECOBJECTS)
                return;

            // Get FolderList for NavNode classes "Web" and "TemplateFile"
            if (navNode.Key.ClassName == "Web" || navNode.Key.ClassName == "TemplateFile")
            {
                GetNavNodeView(connection, ecView, requiredFields, extendedParameters);
                return;
            }

            // The ENTER trace comes after the early returns, so only the Folder, List, Document
            // and Picture paths (and unmatched classes) are traced; the finally block logs EXIT
            // even when building the view throws.
            Logger.Instance.trace("ENTER: SharePointViewProvider - GetView");
            QueryPerfCounter nPerfCounter = null;
            try
            {

                // The timer is created only when trace logging is enabled, which is why the
                // finally block tests it for null.
                if (Logger.Instance.isSeverityEnabled(Bentley.Logging.SEVERITY.LOG_TRACE))
                {
                    nPerfCounter = new QueryPerfCounter();
                    nPerfCounter.Start();
                }
                
                // Include wins over exclude: if both keys are present, the exclude list is never
                // read. A value that is not a string[] becomes null through the "as" cast.
                object classIdsIn = null;
                object classIdsEx = null;
                if (extendedParameters != null)
                {
                    if (extendedParameters.ContainsKey("ObjectClassInclude"))
                        classIdsIn = extendedParameters["ObjectClassInclude"] as string[];
                    else if (extendedParameters.ContainsKey("ObjectClassExclude"))
                        classIdsEx = extendedParameters["ObjectClassExclude"] as string[];
                }

                // Get FolderListView for Lists and Folders
                if (navNode.Key.ClassName == "Folder"
                    || navNode.Key.ClassName == "List")
                {
                    // Without a DisplayType entry the folder list is shown. A value other than
                    // "FlexibleList" or "PropertyPane", or a non-string value that "as" turns into
                    // null, matches neither branch and leaves ecView empty.
                    string displayType = "FlexibleList";
                    if (extendedParameters != null && extendedParameters.ContainsKey("DisplayType"))
                        displayType = extendedParameters["DisplayType"] as string;
                    if (displayType == "FlexibleList")
                        GetFolderListView(connection, ecView, navNode, requiredFields, classIdsIn as string[], classIdsEx as string[], extendedParameters);
                    else if (displayType == "PropertyPane")
                        GetFolderPropertiesView(connection, ecView, navNode, requiredFields);
                }
                // Get PropertyPane for Documents
                else if (navNode.Key.ClassName == "Document" 
                    || navNode.Key.ClassName == "Picture")
                {
                    // Any other class name falls through both branches and produces no content.
                    GetDocumentPropertiesView(connection, ecView, navNode, requiredFields);
                }
            }
            finally
            {
                if (nPerfCounter != null)
                {
                    nPerfCounter.Stop();
                    Logger.Instance.trace("PERF: SPViewProvider.GetView() execution time = " + nPerfCounter.Duration());
                }
                Logger.Instance.trace("EXIT: SPViewProvider.GetView");
            }
        }

        #endregion

        #region Privates

        /// <summary>
        /// Unlike GetView, this helper returns quietly instead of throwing when the connection is
        /// null or not open, so ecView stays unfilled.
        /// </summary>
        private void GetNavNodeView(RepositoryConnection connection, ECView ecView, string[] requiredFields, IExtendedParameters extendedParameters)
        {
            SharePointRepositoryProvider repoProvider = new SharePointRepositoryProvider();
            if (null == connection ||
                (int)repoProvider.CheckSessionState(connection) != SessionStateOpen)
                return;

            ECViewHelper.BuildNavNodeView(connection.Session, ecView, extendedParameters);
        }
        
        /// <summary>
        /// Prepare a view for items contained in a SharePoint list.
        /// </summary>
        /// <param name="ecView">The ECView to be populated with information for the given navNode.</param>
        private void GetFolderListView(RepositoryConnection connection, ECView ecView, NavNode navNode, string[] requiredFields, object classIdsIn, object classIdsEx, IExtendedParameters extendedParameters)
        {
            // The schema is located first because both content queries and the document class
            // lookup need it.
            IECSchema schema = GetSPSchema(connection);

            string relativePath = connection.RepositoryIdentifier.Location;
            string server = Utility.GetServerUrl(relativePath);
            if (relativePath.Length > (server.Length + 1))
            {
                relativePath = relativePath.Substring(server.Length + 1);
                if (relativePath.LastIndexOf("/") != relativePath.Length)
                {
                    relativePath += "/";
                }
            }
            else
                relativePath = "";


            // The instance id is split on ':', and the first segment is used as the list id. A
            // Folder id with no ':' (one segment, e.g. "abc") is treated as a bare list and shown
            // as the navigation-node view.
            string instanceId = navNode.Key.InstanceId;
            string[] segments = instanceId.Split(':');
            string listId = segments[0];

            if (navNode.Key.ClassName == "Folder"
                && segments.Length == 1)
            {
                GetNavNodeView(connection, ecView, requiredFields, extendedParameters);
                return;
            }

            // The view's content groups are replaced, not appended to, so anything already in
            // ecView is discarded.
            ecView.Label = Resources.LocalizedStrings.GetString("FolderListView", connection.Session.Culture);
            ecView.ContentGroups = new List<ContentGroup>();

            //
            // Is this a picture library?  If so, display documents as Picture class
            //
            bool isPictureLibrary = false;
            // The library kind comes from the node's DocLibProperties hashtable; the
            // server-template entry must hold a boxed int for the cast to succeed.
            if (navNode.ExtendedData.ContainsKey("DocLibProperties"))
            {
                Hashtable htProps = navNode.ExtendedData["DocLibProperties"] as Hashtable;
                if ((int)htProps[SPConstants.PROP_SERVER_TEMPLATE] == 109)
                    isPictureLibrary = true;
            }

            ContentGroup contentGroup = new ContentGroup();
            contentGroup.DisplayType = "FlexibleList";
            contentGroup.Label = Resources.LocalizedStrings.GetString("FolderList", connection.Session.Culture);
            contentGroup.Name = "FolderList";
            contentGroup.Queries = new List<ECQuery>();

            // With a null view name, GetViewFields reads the list's default view. The required
            // fields are added before the view fields, so they come first in the column list.
            IEnumerable viewFields = GetViewFields(connection, listId, null);
            ArrayList prDisplayInfos = new ArrayList();
            FieldDisplayInfoHelper.AddRequiredProperties(prDisplayInfos, requiredFields);
            FieldDisplayInfoHelper.ProcessViewFields(connection, viewFields, prDisplayInfos);
            contentGroup.FieldDisplayInfos = new List<FieldDisplayInfo>();
            foreach (FieldDisplayInfo fiinfo in prDisplayInfos)
            {
                contentGroup.FieldDisplayInfos.Add(fiinfo);
            }

            // The moniker is taken from the node when cached; otherwise it is resolved through the
            // navigation provider and stored back on the node so later views of the same node skip
            // the lookup. An unresolvable node becomes InstanceDoesNotExistException.
            string strMoniker = null;
            if (navNode.ExtendedData.ContainsKey(SPConstants.MONIKER))
            {
                strMoniker = navNode.ExtendedData[SPConstants.MONIKER] as string;
            }
            else
            {
                SharePointNavigationProvider nProvider = new SharePointNavigationProvider();
                strMoniker = nProvider.GetMonikerByNode(connection, navNode, null);
                if (strMoniker == null)
                    throw ThrowingPolicy.Apply(new InstanceDoesNotExistException());
                navNode.ExtendedDataValueSetter[SPConstants.MONIKER] = strMoniker;
            }
            string folderInfoRelPath = strMoniker.Substring(Utility.GetServerUrl(connection.RepositoryIdentifier.Location).Length + 1);

            // Folders are matched by the file directory property equal to this path and by their
            // relationship to the list whose id is listId.
            ECQuery folderQuery = CreateContentQuery(schema, listId, null, folderInfoRelPath, "Folder", SPConstants.REL_CLASS_FOLDER_IN_LIST);

            ECQuery documentQuery = null;
            IECClass documentClass = null;
            // Picture libraries query the Picture class, others Document; documentClass must match
            // the query class because it decides which columns are selected below.
            if (isPictureLibrary)
            {
                documentQuery = CreateContentQuery(schema, listId, null, folderInfoRelPath, "Picture", SPConstants.REL_CLASS_ITEM_IN_LIST);
                documentClass = schema.GetClass("Picture");
            }
            else
            {
                documentQuery = CreateContentQuery(schema, listId, null, folderInfoRelPath, "Document", SPConstants.REL_CLASS_ITEM_IN_LIST);
                documentClass = schema.GetClass("Document");
            }

            // Display dynamic columns?
            IECClass itemClass = Utility.GetDynamicListItemClass(connection, listId);

            // Get property names in list templates and dynamic lists
            List<string> ecclassProps = new List<string>();
            // Each column is sorted once. The dynamic list-item class takes precedence, then the
            // document class, and duplicates are skipped. A column found on neither is still
            // displayed but is not selected by either query.
            List<string> dynprops = new List<string>();
            foreach (FieldDisplayInfo fiinfo in contentGroup.FieldDisplayInfos)
            {
                if (itemClass != null && itemClass[fiinfo.PropertyAccessor] != null)
                {
                    if (!dynprops.Contains(fiinfo.PropertyAccessor))
                        dynprops.Add(fiinfo.PropertyAccessor);
                }
                else if (documentClass[fiinfo.PropertyAccessor] != null)
                {
                    if (!ecclassProps.Contains(fiinfo.PropertyAccessor))
                        ecclassProps.Add(fiinfo.PropertyAccessor);
                }
            }

            // Select properties
            documentQuery.SelectClause.SelectedProperties = null;
            // Clearing the expanded selection first leaves the document query fetching only the
            // static columns found above.
            QueryHelper.SelectProperties(documentQuery, ecclassProps.ToArray());
            //
            // Add dynamic columns related to the document
            //
            if (dynprops.Count > 0)
            {
                // Dynamic columns are read from the related dynamic list-item instance, reached
                // backward along the list-item relationship. They are added to both queries, while
                // the folder query keeps all of its own properties.
                object schemaContext = PersistenceServiceFactory.GetService().GetSchemaContext(connection);
                QueryHelper.SelectRelatedProperties(documentQuery, schemaContext, RelatedClassSpecifier.FormatString(SPConstants.SCHEMA_NAME, SPConstants.REL_CLASS_XPO_LIST_ITEM, RelatedInstanceDirection.Backward, SPConstants.SCHEMA_DYNAMIC_NAME, itemClass.Name), dynprops.ToArray());
                QueryHelper.SelectRelatedProperties(folderQuery, schemaContext, RelatedClassSpecifier.FormatString(SPConstants.SCHEMA_NAME, SPConstants.REL_CLASS_XPO_LIST_ITEM, RelatedInstanceDirection.Backward, SPConstants.SCHEMA_DYNAMIC_NAME, itemClass.Name), dynprops.ToArray());
            }

            // Add queries to display items
            contentGroup.Queries.Add(folderQuery);
            // Folders are queried before documents, which fixes the order of the two queries in
            // the group.
            contentGroup.Queries.Add(documentQuery);

            ecView.ContentGroups.Add(contentGroup);
        }

        /// <summary>
        /// The property pane holds one query for the node's own instance, related to its list
        /// through the folder-in-list relationship.
        /// </summary>
        private void GetFolderPropertiesView(RepositoryConnection connection, ECView ecView, NavNode navNode, string[] requiredFields)
        {
            ecView.Label = Resources.LocalizedStrings.GetString("FolderListView", connection.Session.Culture);
            ecView.ContentGroups = new List<ContentGroup>();

            IECSchema schema = GetSPSchema(connection);

            // The group's display type, name and label are set after creation because
            // CreatePropertiesContentGroup fills only its query and fields.
            ContentGroup propCGroup = CreatePropertiesContentGroup(connection, schema, navNode, SPConstants.REL_CLASS_FOLDER_IN_LIST);
            propCGroup.DisplayType = "PropertyPane";
            propCGroup.Name = "FolderList";
            propCGroup.Label = Resources.LocalizedStrings.GetString("FolderList", connection.Session.Culture);
            ecView.ContentGroups.Add(propCGroup);
        }

        /// <summary>
        /// Same layout as the folder pane, but it uses the item-in-list relationship and the
        /// document labels.
        /// </summary>
        private void GetDocumentPropertiesView(RepositoryConnection connection, ECView ecView, NavNode navNode, string[] requiredFields)
        {
            ecView.Label = Resources.LocalizedStrings.GetString("DocumentPropertiesView", connection.Session.Culture);
            ecView.ContentGroups = new List<ContentGroup>();

            IECSchema schema = GetSPSchema(connection);

            // Uses the item-in-list relationship, which matches the relationship GetFolderListView
            // uses for the document query.
            ContentGroup propCGroup = CreatePropertiesContentGroup(connection, schema, navNode, SPConstants.REL_CLASS_ITEM_IN_LIST);
            propCGroup.DisplayType = "PropertyPane";
            propCGroup.Name = "DocumentProperties";
            propCGroup.Label = Resources.LocalizedStrings.GetString("DocumentProperties", connection.Session.Culture);
            ecView.ContentGroups.Add(propCGroup);
        }

        private ContentGroup CreatePropertiesContentGroup(RepositoryConnection connection, IECSchema schema, NavNode navNode, string relatedClassName)
        {
            ContentGroup contentGroup = new ContentGroup();

            // The full instance id is passed, so CreateContentQuery filters by instance id alone.
            // In that branch the list id and relationship name are not used.
            string instanceId = navNode.Key.InstanceId;
            string[] segments = instanceId.Split(':');

            ECQuery propertiesQuery
                = CreateContentQuery(schema, segments[0]
                    , navNode.Key.InstanceId
                    , null, navNode.Key.ClassName, relatedClassName);
            contentGroup.Queries = new List<ECQuery>();
            contentGroup.Queries.Add(propertiesQuery);

            contentGroup.FieldDisplayInfos = new List<FieldDisplayInfo>();
            // One visible field is built per selected property. The accessor is the property name,
            // read-only follows the property, and the type is the primitive's CLR type, or string
            // for non-primitive properties.
            foreach (IECProperty prop in propertiesQuery.SelectClause.SelectedProperties)
            {
                Type nativeType = typeof(string);
                if (prop.Type is IECPrimitiveType)
                    nativeType = (prop.Type as IECPrimitiveType).NativeCLRType;
                FieldDisplayInfo prDisplayInfo
                    = new FieldDisplayInfo( prop.Name, prop.DisplayLabel, true, prop.IsReadOnly, prop.Name, PresentationConstants.ACCESSORSYNTAX_ECEXPRESSION, nativeType);

                /// For documents, "File Size" is actually the ContentLength column
                if (prop.Name == SPConstants.PROP_FILE_SIZE)
                {
                    // The file size property gets a Size extended-type custom attribute with its
                    // Standard value set to the Size enum value, so the property pane can treat
                    // the number as a size.
                    IECInstance typeExtender = ECPropertyPane.CreateExtendedType(ECPropertyPane.PropertyExtendedType.Size.ToString());
                    typeExtender["Standard"].IntValue = (int)ECPropertyPane.PropertyExtendedType.Size;
                    prDisplayInfo.CustomAttributes.Add(ECPropertyPane.PropertyExtendedType.Size.ToString(), typeExtender);
                }

                contentGroup.FieldDisplayInfos.Add(prDisplayInfo);
            }

            return contentGroup;
        }
        
        /// <summary>
        /// Builds a query on forClassName that selects every property. It filters either by
        /// instance id, or by directory path plus a forward relationship to the List whose id is
        /// listId.
        /// </summary>
        private ECQuery CreateContentQuery(IECSchema schema, string listId, string instanceId, string relativePath, string forClassName, string relationshipClassName)
        {
            IECSchema classSchema = schema;

            // Create the ECQuery
            ECQuery query = QueryHelper.CreateQuery(classSchema, forClassName);

            // Select *
            query.SelectClause.SelectAllProperties = true;
            // Expanding select-all turns it into an explicit property list that callers such as
            // GetFolderListView can clear and replace.
            QueryHelper.ExpandSelectAllCriteria(query, false);
            // This means, client provides a view that does not exist in repository.
            // (they probably just don't need it), so we have to query everything.
            // QueryExecutor calls Query.Validate(), which causes CommHelper.ValidateQuery to fail
            // if SelectAllProperties==false, and SelectedProperties.Count==0.
            if (query.SelectClause.SelectedProperties.Count == 0)
                query.SelectClause.SelectAllProperties = true;

            // A non-empty instanceId alone decides the filter; relativePath and
            // relationshipClassName matter only when it is null or empty.
            if (!String.IsNullOrEmpty(instanceId))
            {
                query.WhereClause.Add(new ECInstanceIdExpression(instanceId));
            }
            else
            {
                // Example: relativePath "sites/a/Docs" matches only items whose file directory
                // property equals that exact string, so items in subfolders are excluded.
                QueryHelper.WherePropertyExpressions(query, SPConstants.PROP_FILE_DIR_REF, RelationalOperator.EQ, relativePath);
                // Apply the QueryRelatedClassSpecifier to the context
                QueryRelatedClassSpecifier relatedClass = new QueryRelatedClassSpecifier(schema, null, relationshipClassName, RelatedInstanceDirection.Forward, "List");
                RelatedCriterion relWhereCriterion = new RelatedCriterion(relatedClass, new WhereCriteria());
                relWhereCriterion.RelatedWhereCriteria.Add(new ECInstanceIdExpression(listId));
                query.WhereClause.Add(relWhereCriterion);
            }

            return query;
        }

        /// <summary>
        /// Get the view fields of a view on the given list.  If viewName==null, 
        /// get the fields from the default view.
        /// </summary>
        private IEnumerable GetViewFields(RepositoryConnection connection, string listId, string viewName)
        {
            // A null list id yields an empty column list, so the view then has only the required
            // fields.
            if (listId == null)
                return new ArrayList();

            IECSchema schema = GetSPSchema(connection);
            ECQuery viewQuery = QueryHelper.CreateQuery(schema, "View");
            // With no view name the default view is wanted; otherwise the view is matched by name.
            if (String.IsNullOrEmpty(viewName))
                QueryHelper.WherePropertyExpressions(viewQuery, SPConstants.PROP_DEFAULT_VIEW, RelationalOperator.EQ, true);
            else
                QueryHelper.WherePropertyExpressions(viewQuery, SPConstants.PROP_NAME, RelationalOperator.EQ, viewName);

            // The view is tied to its list by going backward along the list-view relationship to
            // the List instance with the given id.
            QueryRelatedClassSpecifier relClass = new QueryRelatedClassSpecifier(schema, null, SPConstants.REL_CLASS_LIST_VIEW, RelatedInstanceDirection.Backward, "List");
            RelatedCriterion relWhereCriterion = new RelatedCriterion(relClass, new WhereCriteria());
            relWhereCriterion.RelatedWhereCriteria.Add(new ECInstanceIdExpression(listId));
            viewQuery.WhereClause.Add(relWhereCriterion);

            viewQuery.SelectClause.SelectAllProperties = true;

            // Only the first matching view is used. Its related instances are returned as the view
            // fields that FieldDisplayInfoHelper.ProcessViewFields turns into columns.
            using (QueryResults queryResults = m_persistenceService.ExecuteQuery(connection, viewQuery, -1, LoadModifiers.None))
            {
                if (queryResults.Count < 1)
                {
                    return new ArrayList();
                }
                else
                {
                    IECInstance view = queryResults[0];
                    return view.GetRelationshipInstances().GetRelatedInstances();
                }
            }
        }

        /// <summary>
        /// The SharePoint schema is located version 1.0 with SchemaMatchType.Latest inside the
        /// connection's schema context. Nothing is cached, so every caller repeats the lookup.
        /// </summary>
        private IECSchema GetSPSchema(RepositoryConnection connection)
        {
            object schemaContext = m_persistenceService.GetSchemaContext(connection);
            IECSchema ecSchema = Bentley.ECObjects.ECObjects.LocateSchema(
                SPConstants.SCHEMA_NAME, 1, 0, SchemaMatchType.Latest, null, schemaContext);

            return ecSchema;
        }

        #endregion

    }
}
