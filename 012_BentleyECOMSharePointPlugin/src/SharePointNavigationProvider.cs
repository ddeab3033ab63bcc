using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.Collections;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Plugin;
using Bentley.EC.Presentation.Image;
using Bentley.EC.Presentation.Navigation;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.Repository;
using Bentley.Exceptions;
using System.Globalization;

namespace Bentley.ECOM.SharePointPlugin
{
    /// <summary>
    /// Implements the SharePoint navigation service provider.
    /// </summary>
    [ECExtension]
    public class SharePointNavigationProvider : NavigationProvider
    {
        #region Private Constants

        private const string ICON_FOLDER = "FolderClosed";
        private const string ICON_FOLDER_SELECT = "FolderOpen";
        private const string ICON_DOCLIB = "doclib";
        private const string ICON_DOCLIB_SELECT = "doclib";
        private const string ICON_SITE = "spsite";
        private const string ICON_SITE_SELECT = "spsite";
        private const string ICON_DOC = "GenericDocument";
        #endregion

        private class LastNodeHolder
        {
            public string m_moniker;
            public NavNode m_node;
        }

        #region Private Members

        private Bentley.EC.Persistence.PersistenceService m_persistenceService ;
        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        public SharePointNavigationProvider()
        {
            m_persistenceService = Bentley.EC.Persistence.PersistenceServiceFactory.GetService();
        }

        #region NavigationProvider Members

        /// <summary>
        /// Get a collection of child nodes given a root node
        /// </summary>
        /// <param name="connection">A connection to the repository in use</param>
        /// <param name="ecNavNode">Root NavNode from which to get the child nodes</param>
        /// <param name="pageSize">Size of the page to get (-1 means all)</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        /// <returns>Collection of child NavNodes</returns>
        public override PageableContainer<NavNode> GetChildren(RepositoryConnection connection, NavNode ecNavNode, int pageSize, IExtendedParameters extendedParameters)
        {
            Logger.Instance.trace("ENTER: SPNavProvider - GetChildNodeEnum");

            if (connection == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("connection"));

            if (ecNavNode == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("ecNavNode"));

            if (ecNavNode.Key == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("ecNavNode.Key"));

            // Check to make sure this provider can support this connection
            SharePointRepositoryProvider nativeQueryProvider = new SharePointRepositoryProvider();
            if (!nativeQueryProvider.SupportsConnection(connection))
                return null;

            if (nativeQueryProvider.CheckSessionState(connection) != ConnectionState.Available)
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));

            // Check to see if the requested child classes are in the SharePoint type system
            if (ecNavNode.Key.TypeSystem != Utility.TYPESYSTEM_ECOBJECTS)
                return null;

            List<NavNode> childNodes = new List<NavNode>();
            Logger.Instance.trace("ENTER: SPNavProvider - GetChildren");

            //Create a stop watch
            QueryPerfCounter qpc = null;
            
            try
            {
                if (Logger.Instance.isSeverityEnabled(Bentley.Logging.SEVERITY.TRACE))
                {
                    qpc = new QueryPerfCounter();
                    qpc.Start();
                }
                // Fill the node collection with NavNodes
                AddNodes(connection, childNodes, ecNavNode, extendedParameters);

                return new PageableContainer<NavNode>(connection.Session, childNodes.Count, -1,
                    new ForwardCursorDataSupplier<NavNode>(childNodes));
            }
            finally
            {
                if (qpc != null)
                {
                    qpc.Stop();
                    Logger.Instance.trace("PERF: SPNavigationProvider.GetChildren() execution time = " + qpc.Duration());
                }

                Logger.Instance.trace("EXIT: SharePointNavigationProvider - GetChildren");
            }
        }

        /// <summary>
        /// Gets the moniker for an existing node.
        /// </summary>
        /// <param name="connection">A connection to the repository in use</param>
        /// <param name="navNode">The NavNode to get the moniker for</param>
        /// <param name="extendedParameters">The user-specified extended parameters</param>
        /// <returns></returns>
        public override string GetMonikerByNode(RepositoryConnection connection, NavNode navNode, IExtendedParameters extendedParameters)
        {
            if (connection == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("connection"));

            if (navNode == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("navNode"));

            if (navNode.Key == null)
                throw ThrowingPolicy.Apply(new System.ArgumentException("Null key for navNode"));

            // Check to make sure this provider can support this connection
            SharePointRepositoryProvider nativeQueryProvider = new SharePointRepositoryProvider();
            if (!nativeQueryProvider.SupportsConnection(connection))
                return null;

            if (nativeQueryProvider.CheckSessionState(connection) != ConnectionState.Available)
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));

            // Check to see if the requested child classes are in the SharePoint type system
            if (navNode.Key.TypeSystem != Utility.TYPESYSTEM_ECOBJECTS)
                return null; // ignore other namespaces

            if (((ECKey)navNode.Key).InstanceId == null)
            {
                throw ThrowingPolicy.Apply(new System.ArgumentException("Invalid key for " + ((ECKey)navNode.Key).ClassName, "key"));
            }

            Logger.Instance.trace("ENTER: SPNavProvider - GetMonikerByNode");

            //Create a stop watch
            QueryPerfCounter qpc = null;
            try
            {
                if (Logger.Instance.isSeverityEnabled(Bentley.Logging.SEVERITY.TRACE))
                {
                    qpc = new QueryPerfCounter();
                    qpc.Start();
                }
                if (navNode.ExtendedData.ContainsKey(SPConstants.MONIKER))
                {
                    return navNode.ExtendedData[SPConstants.MONIKER] as string;
                }

                IECSchema schema = GetSPSchema(connection);

                // Create a query to get the information we need
                ECQuery query = QueryHelper.CreateQuery(schema, ((ECKey)navNode.Key).ClassName);
                QueryHelper.WherePropertyExpressions(query, new ECInstanceIdExpression(((ECKey)navNode.Key).InstanceId));
                query.SelectClause.SelectAllProperties = true;

                using (QueryResults informationResults = m_persistenceService.ExecuteQuery(connection, query, -1, LoadModifiers.GetRelatedInstance))
                {
                    if (informationResults.Count == 0)
                        return null;

                    IECInstance instance = informationResults[0];
                    if (instance.ExtendedData.IsContainedIn<LocationMonikerDescriptorAccessor, MonikerDescriptor>())
                    {
                        MonikerDescriptor monikerDesc = instance.ExtendedData.GetFrom<LocationMonikerDescriptorAccessor, MonikerDescriptor>();
                        navNode.ExtendedDataValueSetter[SPConstants.MONIKER] = monikerDesc.Moniker;
                        return monikerDesc.Moniker;
                    }

                    return null;
                }
            }
            finally
            {
                if (qpc != null)
                {
                    qpc.Stop();
                    Logger.Instance.trace("PERF: SPNavigationProvider.GetMonikerByNode() execution time = " + qpc.Duration());
                }

                Logger.Instance.trace("EXIT: SharePointNavigationProvider - GetMonikerByNode");
            }
        }

        /// <summary>
        /// Gets a NavNode based on a given moniker.
        /// </summary>
        /// <param name="connection">A connection to the repository in use</param>
        /// <param name="moniker">The moniker identifying the NavNode</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        /// <returns></returns>
        public override NavNode GetNodeByMoniker(RepositoryConnection connection, string moniker, IExtendedParameters extendedParameters)
        {
            if (connection == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("connection"));

            if (moniker == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("moniker"));

            // Check to make sure this provider can support this connection
            SharePointRepositoryProvider nativeQueryProvider = new SharePointRepositoryProvider();
            if (!nativeQueryProvider.SupportsConnection(connection))
                return null;

            if (nativeQueryProvider.CheckSessionState(connection) != ConnectionState.Available)
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));

            // Check the last node stored in the storage to see if we need to hit the server
            LastNodeHolder holder = null;
            if (connection.ExtendedData.ContainsKey(SPConstants.ECSESSION_LASTNODE))
            {
                holder = connection.ExtendedData[SPConstants.ECSESSION_LASTNODE] as LastNodeHolder;
            }

            // Our monikers are never ending in a '/', so this acts as a workaround
            string monikerCopy = moniker.Replace("\\", "/");
            if (holder != null && holder.m_moniker == monikerCopy && holder.m_node != null)
            {
                // This is a workaround since we currently don't have an event-triggered mechanism that
                // will notify the SPnavigation provider if checkin status of a file has changed
                if (((ECKey)holder.m_node.Key).ClassName == "Document")
                {
                    return UpdateDocumentVersion(connection, holder.m_node, null, null);
                }
                return holder.m_node;
            }
            
            holder = new LastNodeHolder();
            holder.m_moniker = monikerCopy;

            Moniker reqMoniker = new Moniker(monikerCopy, connection);
            if (reqMoniker.IsSite())
            {
                // The user is at the SharePoint site node. Not showing the site node
                return null;
            }

            Logger.Instance.trace("ENTER: SPNavProvider - GetNodeByMoniker");

            // Create a stop watch
            QueryPerfCounter qpc = null;

            try
            {
                if (Logger.Instance.isSeverityEnabled(Bentley.Logging.SEVERITY.TRACE))
                {
                    qpc = new QueryPerfCounter();
                    qpc.Start();
                }
                if (reqMoniker.IsDocumentLibrary())
                {
                    List<NavNode> docLibNodes = new List<NavNode>();

                    AddDocLibNodes(connection, docLibNodes, null);
                    foreach (NavNode node in docLibNodes)
                    {
                        if (node.ExtendedData.ContainsKey(SPConstants.MONIKER))
                        {
                            string libMoniker = node.ExtendedData[SPConstants.MONIKER] as string;
                            libMoniker = libMoniker.Substring(libMoniker.LastIndexOf("/") + 1);

                            if (string.Compare(reqMoniker.RelativeUrl, libMoniker, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
                            {
                                holder.m_node = node;
                                connection.ExtendedDataValueSetter[SPConstants.ECSESSION_LASTNODE] = holder;
                                // Found the node
                                return node;
                            }
                        }
                    }

                    return null;
                }

                if (!reqMoniker.DoesMonikerExistInDocLib())
                    return null;

                string listId = reqMoniker.ListId;
                IECSchema spSchema = GetSPSchema(connection);
                string serverUrl = Utility.GetServerUrl(connection.RepositoryIdentifier.Location);
                string relativeUrl = monikerCopy.Substring(serverUrl.Length);
                relativeUrl = relativeUrl.Trim(new char[] {'/'});
                string docLib = Utility.GetPathInDocLib(connection.RepositoryIdentifier.Location, relativeUrl);
                bool isFolder = reqMoniker.IsFolder();
                if (reqMoniker.IsDocumentTemplate())
                {
                    holder.m_node = CreateDocumentTemplateNode(connection, spSchema.Name, docLib, isFolder);
                    connection.ExtendedDataValueSetter[SPConstants.ECSESSION_LASTNODE] = holder;
                    return holder.m_node;
                }
                else
                {
                    ECQuery query;
                    // Create a query to get the information we need.  First look for a document having this DocRef
                    if (!isFolder)
                    {
                        query = QueryHelper.CreateQuery(spSchema, "Document");
                        QueryHelper.SelectProperties(query, SPConstants.PROP_FILE_LEAF_REF, SPConstants.PROP_TITLE, SPConstants.PROP_FILE_REF, SPConstants.PROP_VERSION);
                        QueryHelper.WherePropertyExpressions(query, new object[] { SPConstants.PROP_FILE_REF, RelationalOperator.Equal, relativeUrl });
                        QueryHelper.WhereRelatedAccessorPropertyExpressions(query, spSchema, RelatedClassSpecifier.FormatString(SPConstants.REL_CLASS_ITEM_IN_LIST, RelatedInstanceDirection.Backward, "List"), new object[] { SPConstants.PROP_NAME, RelationalOperator.Equal, listId });

                        using (QueryResults informationResults = m_persistenceService.ExecuteQuery(connection, query, -1, LoadModifiers.AssumeInstanceOnly))
                        {
                            if (informationResults.Count == 1)
                            {
                                IECInstance instance = informationResults[0];
                                holder.m_node = CreateDocumentNodeFromInstance(instance, connection);
                                connection.ExtendedDataValueSetter[SPConstants.ECSESSION_LASTNODE] = holder;
                                return holder.m_node;
                            }

                            if (informationResults.Count > 1)
                            {
                                throw ThrowingPolicy.Apply(new Exception("Multiple results returned"));
                            }
                        }
                    }

                    // Create a query to get the information we need.  Now look for a folder having this FileRef
                    query = QueryHelper.CreateQuery(spSchema, "Folder");
                    QueryHelper.SelectProperties(query, SPConstants.PROP_FILE_LEAF_REF, SPConstants.PROP_TITLE, SPConstants.PROP_FILE_REF);
                    QueryHelper.WherePropertyExpressions(query, new object[] { SPConstants.PROP_FILE_REF, RelationalOperator.Equal, relativeUrl });
                    QueryHelper.WhereRelatedAccessorPropertyExpressions(query, spSchema, RelatedClassSpecifier.FormatString(SPConstants.REL_CLASS_FOLDER_IN_LIST, RelatedInstanceDirection.Backward, "List"), new object[] { SPConstants.PROP_NAME, RelationalOperator.Equal, listId });

                    using (QueryResults informationResults = m_persistenceService.ExecuteQuery(connection, query, -1, LoadModifiers.AssumeInstanceOnly))
                    {
                        if (informationResults.Count == 1)
                        {
                            IECInstance instance = informationResults[0];

                            holder.m_node = CreateFolderNodeFromInstance(instance, connection);
                            connection.ExtendedDataValueSetter[SPConstants.ECSESSION_LASTNODE] = holder;
                            return holder.m_node;
                        }
                        
                        if (informationResults.Count > 1)
                        {
                            throw ThrowingPolicy.Apply(new Exception("Multiple results returned"));
                        }
                    }
                }

            }
            finally
            {
                if (qpc != null)
                {
                    qpc.Stop();
                    Logger.Instance.trace("PERF: SPNavigationProvider.GetNodeByMoniker() execution time = " + qpc.Duration());
                }

                Logger.Instance.trace("EXIT: SharePointNavigationProvider - GetNodeByMoniker");
            }


            return null;
        }

        /// <summary>
        /// Gets a NavNode based on a given key
        /// </summary>
        /// <param name="connection">A connection to the repository in use</param>
        /// <param name="key">The key identifying the NavNode</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        /// <returns></returns>
        public override NavNode GetNodeFromKey(RepositoryConnection connection, ECTypedKey key, IExtendedParameters extendedParameters)
        {
            if (connection == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("connection"));

            if (key == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("moniker"));

            // Check to make sure this provider can support this connection
            SharePointRepositoryProvider nativeQueryProvider = new SharePointRepositoryProvider();
            if (!nativeQueryProvider.SupportsConnection(connection))
                return null;

            if (nativeQueryProvider.CheckSessionState(connection) != ConnectionState.Available)
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));

            // Check to see if the requested child classes are in the Documents type system
            if (key.TypeSystem != Utility.TYPESYSTEM_ECOBJECTS)
                return null;

            if (((ECKey)key).InstanceId == null)
            {
                throw ThrowingPolicy.Apply(new System.ArgumentException("Invalid key for " + ((ECKey)key).ClassName, "key"));
            }

            Logger.Instance.trace("ENTER: SPNavProvider - GetNodeFromKey");

            //Create a stop watch
            QueryPerfCounter qpc = null;

            try
            {
                if (Logger.Instance.isSeverityEnabled(Bentley.Logging.SEVERITY.TRACE))
                {
                    qpc = new QueryPerfCounter();
                    qpc.Start();
                }
                // Check the last node stored in the storage to see if we need to hit the server
                LastNodeHolder holder = null;
                if (connection.ExtendedData.ContainsKey(SPConstants.ECSESSION_LASTNODE))
                {
                    holder = connection.ExtendedData[SPConstants.ECSESSION_LASTNODE] as LastNodeHolder;
                }

                if (holder != null && holder.m_node != null && holder.m_node.Key != null && holder.m_node.Key.Equals(key))
                {
                    // This is a workaround since we currently don't have an event-triggered mechanism that
                    // will notify the SPnavigation provider if checkin status of a file has changed
                    if (((ECKey)holder.m_node.Key).ClassName == "Document")
                    {
                        return UpdateDocumentVersion(connection, holder.m_node, null, null);
                    }
                    return holder.m_node;
                }

                holder = new LastNodeHolder();

                NavNode node = null;
                if (((ECKey) key).ClassName == "Web")
                {
                    node = CreateSiteNode(connection);
                }
                else if (((ECKey) key).ClassName == "List")
                {
                    node = CreateListNode(connection, key);
                }
                else if (((ECKey) key).ClassName == "Folder")
                {
                    node = CreateFolderNode(connection, key);
                }
                else if (((ECKey) key).ClassName == "Document")
                {
                    node = CreateDocumentNode(connection, key);
                }
                else if (((ECKey) key).ClassName == "TemplateFile")
                {
                    node = CreateDocumentTemplateNode(connection, ((ECKey) key).SchemaName, ((ECKey) key).InstanceId, false);
                }

                if (node != null)
                {
                    holder.m_node = node;
                    connection.ExtendedDataValueSetter[SPConstants.ECSESSION_LASTNODE] = holder;
                }

                return node;
            }
            finally
            {
                if (qpc != null)
                {
                    qpc.Stop();
                    Logger.Instance.trace("PERF: SPNavigationProvider.GetNodeFromKey() execution time = " + qpc.Duration());
                }

                Logger.Instance.trace("EXIT: SharePointNavigationProvider - GetNodeFromKey");
            }
        }

        /// <summary>
        /// Gets the parent for a given node
        /// </summary>
        /// <param name="connection">A connection to the repository in use</param>
        /// <param name="ecNavNode">The node to get the parent for</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        /// <returns>The parent of the navNode specified</returns>
        public override NavNode GetParent(RepositoryConnection connection, NavNode ecNavNode, IExtendedParameters extendedParameters)
        {
            if (connection == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("connection"));

            if (ecNavNode == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("ecNavNode"));

            if (ecNavNode.Key == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("ecNavNode"));

            // Check to make sure this provider can support this connection
            SharePointRepositoryProvider nativeQueryProvider = new SharePointRepositoryProvider();
            if (!nativeQueryProvider.SupportsConnection(connection))
                return null;

            if (nativeQueryProvider.CheckSessionState(connection) != ConnectionState.Available)
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));

            Logger.Instance.trace("ENTER: SPNavProvider - GetParent for " + ((ECKey) ecNavNode.Key).InstanceId);

            //Create a stop watch
            QueryPerfCounter qpc = null;

            try
            {
                if (Logger.Instance.isSeverityEnabled(Bentley.Logging.SEVERITY.TRACE))
                {
                    qpc = new QueryPerfCounter();
                    qpc.Start();
                }
                if (ecNavNode.ExtendedData.ContainsKey(SPConstants.PARENT_NODE))
                {
                    return ecNavNode.ExtendedData[SPConstants.PARENT_NODE] as NavNode;
                }

                NavNode parentNode = null;
                if (((ECKey) ecNavNode.Key).ClassName == "List")
                {
                    // A root docLib node gets the parent as site node
                    parentNode = GetNodeByMoniker(connection, connection.RepositoryIdentifier.Location, extendedParameters);
                }
                else if (ecNavNode.ExtendedData.ContainsKey(SPConstants.MONIKER))
                {
                    string moniker = ecNavNode.ExtendedData[SPConstants.MONIKER] as string;
                    int lastOccurence = moniker.LastIndexOf('/');
                    string parentNodeMoniker = moniker.Substring(0, lastOccurence);

                    parentNode = GetNodeByMoniker(connection, parentNodeMoniker, extendedParameters);
                }

                if (parentNode != null)
                {
                    ecNavNode.ExtendedDataValueSetter[SPConstants.PARENT_NODE] = parentNode;
                }

                return parentNode;
            }
            finally
            {
                if (qpc != null)
                {
                    qpc.Stop();
                    Logger.Instance.trace("PERF: SPNavigationProvider.GetParent() execution time = " + qpc.Duration());
                }

                Logger.Instance.trace("EXIT: SharePointNavigationProvider - GetParent");
            }
        }

        /// <summary>
        /// Gets the root node collection
        /// </summary>
        /// <param name="connection">A connection to the repository in use</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        /// <returns>Root node collection</returns>
        public override PageableContainer<NavNode> GetRootNodes(RepositoryConnection connection, IExtendedParameters extendedParameters)
        {
            Logger.Instance.trace("ENTER: SPNavProvider - GetRootNodes");
            if (connection == null)
                throw ThrowingPolicy.Apply(new System.ArgumentNullException("connection"));

            // Check to make sure this provider can support this connection
            SharePointRepositoryProvider nativeQueryProvider = new SharePointRepositoryProvider();
            if (!nativeQueryProvider.SupportsConnection(connection))
                return null;

            if (nativeQueryProvider.CheckSessionState(connection) != ConnectionState.Available)
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));

            List<NavNode> childNodes = new List<NavNode>();

            //Create a stop watch
            QueryPerfCounter qpc = null;

            try
            {
                if (Logger.Instance.isSeverityEnabled(Bentley.Logging.SEVERITY.TRACE))
                {
                    qpc = new QueryPerfCounter();
                    qpc.Start();
                }
                AddNodes(connection, childNodes, null, extendedParameters);
            }
            finally
            {
                if (qpc != null)
                {
                    qpc.Stop();
                    Logger.Instance.trace("PERF: SPNavigationProvider.GetRootNodes() execution time = " + qpc.Duration());
                }

                Logger.Instance.trace("EXIT: SharePointNavigationProvider - GetRootNodes");
            }

            return new PageableContainer<NavNode>(connection.Session, childNodes.Count, -1,
                    new ForwardCursorDataSupplier<NavNode>(childNodes));
        }

        /// <summary>
        /// Gets the identifier for the SharePoint provider
        /// </summary>
        /// <param name="session">Allow read of resource string</param>
        /// <returns>Provider identifier</returns>
        public override ECPluginIdentifier GetECPluginIdentifier(Bentley.ECSystem.Session.ECSession session)
        {
            System.Globalization.CultureInfo culture;
            if (session != null)
            {
                culture = session.Culture;
            }
            else
            {
                culture = System.Globalization.CultureInfo.CurrentCulture;
            }
            return new ECPluginIdentifier(SPConstants.PLUGINID, Resources.LocalizedStrings.GetString("ProviderDisplayName", culture));
        }

        /// <summary>
        /// Provides scoping of a plugin to a particular repository
        /// </summary>
        /// <param name="policy">Policy created by composite provider</param>
        /// <param name="policyAssertions">Reserved for future use</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        public override void GetProviderPolicy(NavigationServicePolicy policy, System.Collections.Generic.ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            return;
        }

        /// <summary>
        /// Provides scoping of a plugin to a particular repository
        /// </summary>
        /// <param name="policy">Policy created by composite provider</param>
        /// <param name="repositoryIdentifier">The identifier of the repository\server to provide the policy for</param>
        /// <param name="policyAssertions">Reserved for future use</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        public override void GetRepositoryPolicy(NavigationServicePolicy policy, RepositoryIdentifier repositoryIdentifier, System.Collections.Generic.ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            return;
        }

        /// <summary>
        /// Provides scoping of a plugin to a particular repository connection
        /// </summary>
        /// <param name="policy">Policy created by composite provider</param>
        /// <param name="repositoryConnection">The connection to the repository to provide the policy for</param>
        /// <param name="policyAssertions">Reserved for future use</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        public override void GetRepositoryConnectionPolicy(NavigationServicePolicy policy, RepositoryConnection repositoryConnection, System.Collections.Generic.ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            return;
        }

        /// <summary>
        /// Provides scoping of a plugin to a particular class on a repository
        /// </summary>
        /// <param name="policy">Policy created by composite provider</param>
        /// <param name="repositoryConnection">The connection to the repository to provide the policy for</param>
        /// <param name="ecClass">The class to provide the policy for</param>
        /// <param name="policyAssertions">Reserved for future use</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        public override void GetClassPolicy(NavigationServicePolicy policy, RepositoryConnection repositoryConnection, IECClass ecClass, System.Collections.Generic.ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            return;
        }

        /// <summary>
        /// Provides scoping of a plugin to particular instances on a repository
        /// </summary>
        /// <param name="policy">Policy created by composite provider</param>
        /// <param name="repositoryConnection">The connection to the repository to provide the policy for</param>
        /// <param name="instance">Instance to provide the policy for</param>
        /// <param name="policyAssertions">Reserved for future use</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        public override void GetInstancePolicy(NavigationServicePolicy policy, RepositoryConnection repositoryConnection, IECInstance instance, System.Collections.Generic.ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            return;
        }

        /// <summary>
        /// Provides scoping of a plugin to particular instances on a repository
        /// </summary>
        /// <param name="policy">Policy created by composite provider</param>
        /// <param name="repositoryConnection">The connection to the repository to provide the policy for</param>
        /// <param name="typedKey">Key to the instance</param>
        /// <param name="policyAssertions">Reserved for future use</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        public override void GetInstancePolicy(NavigationServicePolicy policy, RepositoryConnection repositoryConnection, ECTypedKey typedKey, System.Collections.Generic.ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            return;
        }
        #endregion
        
        #region Private Methods

        /// <summary>
        /// Add child nodes to an existing node
        /// </summary>
        /// <param name="connection">A connection to the repository in use</param>
        /// <param name="nodes">The node collection to which to add child nodes</param>
        /// <param name="ecNavNode">The parent node to use to add nodes with</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        private void AddNodes(RepositoryConnection connection, List<NavNode> nodes, NavNode ecNavNode, IExtendedParameters extendedParameters)
        {
            if (ecNavNode == null || ((ECKey) ecNavNode.Key).ClassName == "Web")
            {
                AddDocLibNodes(connection, nodes, extendedParameters);
            }
            else if (((ECKey) ecNavNode.Key).ClassName == "List" || ((ECKey) ecNavNode.Key).ClassName == "Folder")
            {
                AddFolderNodes(connection, nodes, ecNavNode, extendedParameters);
                if (extendedParameters == null || !extendedParameters.ContainsKey("NonContainerNodesExclude"))
                {
                    AddDocumentNodes(connection, nodes, ecNavNode, extendedParameters);
                }
            }
        }

        /// <summary>
        /// Add DocLib nodes
        /// </summary>
        /// <param name="connection">A connection to the repository in use</param>
        /// <param name="nodes">The list of nodes to add to</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        private void AddDocLibNodes(RepositoryConnection connection, List<NavNode> nodes, IExtendedParameters extendedParameters)
        {
            IECSchema spSchema = GetSPSchema(connection);

            ECQuery listQuery = QueryHelper.CreateQuery(spSchema, "List");
            QueryHelper.WherePropertyExpressions(listQuery, new object[] { SPConstants.PROP_BASE_TYPE, RelationalOperator.Equal, 1, LogicalOperator.And, SPConstants.PROP_HIDDEN, RelationalOperator.Equal, false });
            listQuery.SelectClause.SelectAllProperties = true;

            using (QueryResults informationResults = m_persistenceService.ExecuteQuery(connection, listQuery, -1, LoadModifiers.GetRelatedInstance))
            {
                foreach (IECInstance instance in informationResults.ElementsInAllPages)
                {
                    NavNode node = CreateDocLibNodeFromInstance(connection, instance);
                    nodes.Add(node);
                }
            }
        }

        /// <summary>
        /// Add folder nodes
        /// </summary>
        /// <param name="connection">A connection to the repository in use</param>
        /// <param name="nodes">The list of nodes to add to</param>
        /// <param name="ecNavNode">The node to use as the parent node</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        private void AddFolderNodes(RepositoryConnection connection, List<NavNode> nodes, NavNode ecNavNode, IExtendedParameters extendedParameters)
        {
            string listId;
            ECQuery folderQuery = CreateListItemQuery(connection, ecNavNode, "Folder", SPConstants.REL_CLASS_FOLDER_IN_LIST, out listId);

            using (QueryResults informationResults = m_persistenceService.ExecuteQuery(connection, folderQuery, -1, LoadModifiers.GetRelatedInstance))
            {
                foreach (IECInstance instance in informationResults.ElementsInAllPages)
                {
                    NavNode node = CreateFolderNodeFromInstance(instance, connection);
                    node.ExtendedDataValueSetter[SPConstants.PARENT_NODE] = ecNavNode;
                    nodes.Add(node);
                }
            }
        }

        /// <summary>
        /// Add document nodes
        /// </summary>
        /// <param name="connection">A connection to the repository in use</param>
        /// <param name="nodes">The list of nodes to add to</param>
        /// <param name="ecNavNode">The node to use as the parent node</param>
        /// <param name="extendedParameters">User-supplied extended parameters</param>
        private void AddDocumentNodes(RepositoryConnection connection, List<NavNode> nodes, NavNode ecNavNode, IExtendedParameters extendedParameters)
        {
            string listId;
            ECQuery docsQuery = CreateListItemQuery(connection, ecNavNode, "Document", SPConstants.REL_CLASS_ITEM_IN_LIST, out listId);
            using (QueryResults informationResults = m_persistenceService.ExecuteQuery(connection, docsQuery, -1, LoadModifiers.GetRelatedInstance | LoadModifiers.LoadLockDescriptors))
            {
                foreach (IECInstance instance in informationResults.ElementsInAllPages)
                {
                    NavNode node = CreateDocumentNodeFromInstance(instance, connection);
                    node.ExtendedDataValueSetter[SPConstants.PARENT_NODE] = ecNavNode;
                    nodes.Add(node);
                }
            }
        }

        /// <summary>
        /// Creates the site node.
        /// </summary>
        /// <param name="connection">Connection.</param>
        /// <returns></returns>
        private NavNode CreateSiteNode(RepositoryConnection connection)
        {
            // Create site node
            NavNode node = null;
            IECSchema spSchema = GetSPSchema(connection);

            ECQuery webQuery = QueryHelper.CreateQuery(spSchema, "Web");
            webQuery.SelectClause.SelectAllProperties = true;

            using (QueryResults informationResults = m_persistenceService.ExecuteQuery(connection, webQuery, -1, LoadModifiers.AssumeInstanceOnly))
            {
                if (informationResults.Count != 1)
                    throw ThrowingPolicy.Apply(new Exception("Unexpected error retrieving information about open repository"));

                IECInstance siteInstance = informationResults[0];
                node = new NavNode(Utility.TYPESYSTEM_ECOBJECTS, siteInstance.ClassDefinition.Schema.Name, siteInstance.ClassDefinition.Name, connection.RepositoryIdentifier.Location);
                string siteUrl = siteInstance[SPConstants.PROP_URL].StringValue;
                string subsite = null;

                int index = connection.RepositoryIdentifier.Location.IndexOf("://");
                if (index > -1)
                    siteUrl = siteUrl.Substring(index + 3);
                index = siteUrl.LastIndexOf("/");
                if (index > -1 && index < siteUrl.Length - 1)
                {
                    subsite = siteUrl.Substring(index + 1);
                    siteUrl = siteUrl.Substring(0, siteUrl.IndexOf("/"));
                }

                SetNavNodeImages(node, connection, null, false);
                if (subsite == null)
                    node.Label = siteUrl;
                else
                    node.Label = string.Format(Resources.LocalizedStrings.GetString("SiteLabel", connection.Session.Culture), subsite, siteUrl);

                node.Description = siteInstance[SPConstants.PROP_TITLE].StringValue;
                node.HasChildren = true;

                return node;
            }

        }

        /// <summary>
        /// Creates the list node.
        /// </summary>
        /// <param name="connection">Connection.</param>
        /// <param name="key">Key.</param>
        /// <returns></returns>
        private NavNode CreateListNode(RepositoryConnection connection, ECTypedKey key)
        {
            IECSchema spSchema = GetSPSchema(connection);

            ECQuery listQuery = QueryHelper.CreateQuery(spSchema, "List");
            listQuery.WhereClause.Add(new ECInstanceIdExpression(((ECKey) key).InstanceId));
            listQuery.SelectClause.SelectAllProperties = true;

            using (QueryResults informationResults = m_persistenceService.ExecuteQuery(connection, listQuery, -1, LoadModifiers.GetRelatedInstance))
            {
                if (informationResults.Count > 0)
                {
                    NavNode node = CreateDocLibNodeFromInstance(connection, informationResults[0]);
                    return node;
                }
            }

            return null;
        }

        /// <summary>
        /// Creates the folder node.
        /// </summary>
        /// <param name="connection">Connection.</param>
        /// <param name="key">Key.</param>
        /// <returns></returns>
        private NavNode CreateFolderNode(RepositoryConnection connection, ECTypedKey key)
        {
            IECSchema spSchema = GetSPSchema(connection);

            ECQuery folderQuery = QueryHelper.CreateQuery(spSchema, "Folder");
            folderQuery.WhereClause.Add(new ECInstanceIdExpression(((ECKey)key).InstanceId));
            folderQuery.SelectClause.SelectAllProperties = true;

            using (QueryResults informationResults = m_persistenceService.ExecuteQuery(connection, folderQuery, -1, LoadModifiers.GetRelatedInstance))
            {
                if (informationResults.Count > 0)
                {
                    NavNode node = CreateFolderNodeFromInstance(informationResults[0], connection);
                    return node;
                }
            }

            return null;
        }

        /// <summary>
        /// Creates the document node.
        /// </summary>
        /// <param name="connection">Connection.</param>
        /// <param name="key">Key.</param>
        /// <returns></returns>
        private NavNode CreateDocumentNode(RepositoryConnection connection, ECTypedKey key)
        {
            IECSchema spSchema = GetSPSchema(connection);

            ECQuery docQuery = QueryHelper.CreateQuery(spSchema, "Document");
            docQuery.WhereClause.Add(new ECInstanceIdExpression(((ECKey) key).InstanceId));
            docQuery.SelectClause.SelectAllProperties = true;

            using (QueryResults informationResults = m_persistenceService.ExecuteQuery(connection, docQuery, -1, LoadModifiers.GetRelatedInstance | LoadModifiers.LoadLockDescriptors))
            {
                if (informationResults.Count > 0)
                {
                    NavNode node = CreateDocumentNodeFromInstance(informationResults[0], connection);
                    return node;
                }
            }

            return null;
        }

        /// <summary>
        /// Creates the document template node.
        /// </summary>
        /// <param name="connection">Connection.</param>
        /// <param name="schema">Schema.</param>
        /// <param name="fileRef">File reference.</param>
        /// <returns></returns>
        internal NavNode CreateDocumentTemplateNode(RepositoryConnection connection, string schema, string fileRef, bool isFolder)
        {
            NavNode node = new NavNode(Utility.TYPESYSTEM_ECOBJECTS, schema, isFolder ? "Folder" : "TemplateFile", fileRef);
            node.ExtendedDataValueSetter[SPConstants.MONIKER] = connection.RepositoryIdentifier.Location + "/" + fileRef;

            SetNavNodeImages(node, connection, null, false);

            node.Description = connection.RepositoryIdentifier.Location + "/" + fileRef;
            node.Label = System.IO.Path.GetFileName(fileRef);

            node.HasChildren = false;
            node.IsFileBacked = !isFolder;
            return node;
        }

        /// <summary>
        /// Creates the node from instance.
        /// </summary>
        /// <param name="connection">Connection.</param>
        /// <param name="instance">Instance.</param>
        /// <returns></returns>
        private NavNode CreateDocLibNodeFromInstance(RepositoryConnection connection, IECInstance instance)
        {
            // Figure out the document library instance 
            string docLib = instance[SPConstants.PROP_DEFAULT_VIEW_URL].StringValue;
            docLib = docLib.Substring(0, docLib.IndexOf("/Forms"));
            docLib = docLib.Substring(docLib.LastIndexOf('/') + 1);

            NavNode node = new NavNode(Utility.TYPESYSTEM_ECOBJECTS, instance.ClassDefinition.Schema.Name, instance.ClassDefinition.Name, instance.InstanceId);
            if (instance.ExtendedData.IsContainedIn<LocationMonikerDescriptorAccessor, MonikerDescriptor>())
            {
                MonikerDescriptor monikerDesc = instance.ExtendedData.GetFrom<LocationMonikerDescriptorAccessor, MonikerDescriptor>();
                node.ExtendedDataValueSetter[SPConstants.MONIKER] = monikerDesc.Moniker;
            }
            else
            {
                node.ExtendedDataValueSetter[SPConstants.MONIKER] = connection.RepositoryIdentifier.Location + "/" + docLib;
            }
            SetNavNodeImages(node, connection, instance[SPConstants.PROP_IMAGE_URL].StringValue, false);

            node.Description = instance[SPConstants.PROP_DESCRIPTION].StringValue;
            node.Label = instance[SPConstants.PROP_TITLE].StringValue;
            node.HasChildren = instance[SPConstants.PROP_ITEM_COUNT].IntValue > 0;

            // Add the relative document template for create new document flows
            string docTemplateUrl = Utility.SetDocumentTemplate(connection, connection.RepositoryIdentifier.Location,
                instance.InstanceId, instance[SPConstants.PROP_DOC_TEMPLATE].StringValue);
            if (docTemplateUrl != null)
            {
                node.ExtendedDataValueSetter["DocumentTemplate"] = docTemplateUrl;
            }

            // Add the <ContentType, relativeTemplateUrl > pairs for doc libs used in create new document flows
            // model and plugin don't support relative uris in the extendeddata - fully resolve it and add it as a string
            if (connection.ExtendedData.ContainsKey("ContentTypeTemplates"))
            {
                Dictionary<string /*ect name*/, string /*full uri*/> contentTypeVsTemplateMap =
                    connection.ExtendedData["ContentTypeTemplates"] as Dictionary<string, string>;
                string pathToForms = connection.RepositoryIdentifier.Location + "/" + docLib + "/Forms/";
                if (contentTypeVsTemplateMap.ContainsKey("DesignDocument"))
                {
                    node.ExtendedDataValueSetter["DesignDocumentTemplate"] = pathToForms + contentTypeVsTemplateMap["DesignDocument"];
                }

                if (contentTypeVsTemplateMap.ContainsKey("AutoCAD"))
                {
                    node.ExtendedDataValueSetter["AutoCADTemplate"] = pathToForms + contentTypeVsTemplateMap["AutoCAD"];
                }
            }

            Hashtable properties = Utility.GetDocLibProperties(instance);
            node.ExtendedDataValueSetter["DocLibProperties"] = properties;

            string extendedDataKey = "SharePointDocLibProperties" + connection.RepositoryIdentifier.Location + instance.InstanceId;
            connection.ExtendedDataValueSetter[extendedDataKey] = properties;

            return node;
        }

        /// <summary>
        /// Creates the folder node from an ECInstance
        /// </summary>
        /// <param name="instance">The ECInstance</param>
        /// <param name="connection">The repository connection</param>
        /// <returns>The folder node of the item.</returns>
        internal NavNode CreateFolderNodeFromInstance(IECInstance instance, RepositoryConnection connection)
        {
            NavNode node = new NavNode(Utility.TYPESYSTEM_ECOBJECTS, instance.ClassDefinition.Schema.Name, instance.ClassDefinition.Name, instance.InstanceId);
            if (instance.ExtendedData.IsContainedIn<LocationMonikerDescriptorAccessor, MonikerDescriptor>())
            {
                MonikerDescriptor monikerDesc = instance.ExtendedData.GetFrom<LocationMonikerDescriptorAccessor, MonikerDescriptor>();
                node.ExtendedDataValueSetter[SPConstants.MONIKER] = monikerDesc.Moniker;
            }
            else if (!instance[SPConstants.PROP_FILE_REF].IsNull)
            {
                node.ExtendedDataValueSetter[SPConstants.MONIKER] = Utility.GetServerUrl(connection.RepositoryIdentifier.Location) + "/" +
                    instance[SPConstants.PROP_FILE_REF].StringValue;
            }
            SetNavNodeImages(node, connection, null, false);

            node.Label = instance[SPConstants.PROP_FILE_LEAF_REF].StringValue;
            if (!instance[SPConstants.PROP_TITLE].IsNull)
            {
                node.Description = instance[SPConstants.PROP_TITLE].StringValue;
            }
            node.IsFileBacked = false;
            node.HasChildren = true;

            string instanceId = instance.InstanceId;
            string itemId = instanceId.Split(new char[] {':'})[0];
            string templateRef = Utility.GetDocumentTemplate(connection, connection.RepositoryIdentifier.Location, itemId);
            if (templateRef != null)
            {
                node.ExtendedDataValueSetter["DocumentTemplate"] = templateRef;
            }

            // If the connection was opened for the content type based create new document flow then we would have a
            // predefined map for <the doclib, map of content types of interest vs. their template urls>
            // From the navnode of the doclib let us index into the map and populate the template with it.
            if (connection.ExtendedData.ContainsKey("ContentTypeTemplates"))
            {
                Dictionary<string, string> templatesMap =
                    connection.ExtendedData["ContentTypeTemplates"] as Dictionary<string, string>;
                string pathToDocLibformsFolder = (string) node.ExtendedData[SPConstants.MONIKER];
                pathToDocLibformsFolder = pathToDocLibformsFolder.Substring(0,
                                                                            pathToDocLibformsFolder.IndexOf("/",
                                                                                                            connection.
                                                                                                                RepositoryIdentifier.
                                                                                                                Location
                                                                                                                .Length + 1)) +
                                          "/Forms/";
                if (templatesMap.ContainsKey("DesignDocument"))
                {
                    node.ExtendedDataValueSetter["DesignDocumentTemplate"] = pathToDocLibformsFolder +
                                                                              templatesMap["DesignDocument"];
                }
                if (templatesMap.ContainsKey("AutoCAD"))
                {
                    node.ExtendedDataValueSetter["AutoCADTemplate"] = pathToDocLibformsFolder +
                                                                             templatesMap["AutoCAD"];
                }
            }

            node.ExtendedDataValueSetter["DocLibProperties"] = Utility.GetDocLibProperties(connection, connection.RepositoryIdentifier.Location,
                                                                                     itemId, false);

            return node;
        }

        /// <summary>
        /// Creates the document node from an ECInstance
        /// </summary>
        /// <param name="instance">The ECInstance</param>
        /// <param name="connection">The repository connection</param>
        /// <returns>The document node of the item.</returns>
        internal NavNode CreateDocumentNodeFromInstance(IECInstance instance, RepositoryConnection connection)
        {
            NavNode node = new NavNode(Utility.TYPESYSTEM_ECOBJECTS, instance.ClassDefinition.Schema.Name, instance.ClassDefinition.Name, instance.InstanceId);
            if (instance.ExtendedData.IsContainedIn<LocationMonikerDescriptorAccessor, MonikerDescriptor>())
            {
                MonikerDescriptor monikerDesc = instance.ExtendedData.GetFrom<LocationMonikerDescriptorAccessor, MonikerDescriptor>();
                node.ExtendedDataValueSetter[SPConstants.MONIKER] = monikerDesc.Moniker;
            }
            else if (!instance[SPConstants.PROP_FILE_REF].IsNull)
            {
                node.ExtendedDataValueSetter[SPConstants.MONIKER] = Utility.GetServerUrl(connection.RepositoryIdentifier.Location) + "/" +
                    instance[SPConstants.PROP_FILE_REF].StringValue;
            }

            bool isCheckedOut = false;
            if (instance.ExtendedData.IsContainedIn<LockDescriptor, LockDescriptor>())
            {
                isCheckedOut = instance.ExtendedData.GetFrom<LockDescriptor, LockDescriptor>().CurrentState == LockState.Permanent;
            }
            SetNavNodeImages(node, connection, null, isCheckedOut);

            node.Label = instance[SPConstants.PROP_FILE_LEAF_REF].StringValue;
            if (!instance[SPConstants.PROP_TITLE].IsNull)
            {
                node.Description = instance[SPConstants.PROP_TITLE].StringValue;
            }
            node.IsFileBacked = true;

            node.HasChildren = false;

            string id = instance.InstanceId.Split(new char[] { ':' })[0];
            UpdateDocumentVersion(connection, node, instance, connection.RepositoryIdentifier.Location, id);

            return node;
        }

        /// <summary>
        /// Get the SharePoint schema.
        /// </summary>
        /// <param name="connection">A connection to the repository in use</param>
        /// <returns>The SharePoint schema</returns>
        private IECSchema GetSPSchema(RepositoryConnection connection)
        {
            object schemaContextObj = m_persistenceService.GetSchemaContext(connection);
            IECSchema schema = Bentley.ECObjects.ECObjects.LocateSchema(SPConstants.SCHEMA_NAME, 1, 0, SchemaMatchType.LatestReadCompatible, null, schemaContextObj);
            return schema;
        }

        /// <summary>
        /// Sets node images for display.
        /// </summary>
        /// <param name="ecNavNode">The NavNode.</param>
        /// <param name="connection">Connection.</param>
        /// <param name="imageUrl"></param>
        /// <returns></returns>
        internal static NavNode SetNavNodeImages(NavNode ecNavNode, RepositoryConnection connection, string imageUrl, bool isCheckedOut)
        {
            if (ecNavNode == null)
                return null;

            if (((ECKey) ecNavNode.Key).ClassName == "Web")
            {
                ecNavNode.CollapsedImageID = CreateImageKey("spicon", ICON_SITE);
                ecNavNode.ExpandedImageID =
                    CreateImageKey("spicon", ICON_SITE_SELECT);
            }
            else if (((ECKey) ecNavNode.Key).ClassName == "List")
            {
                string serverVer = "1";
                if (connection.ExtendedData.ContainsKey("ServerVersion"))
                {
                    serverVer = connection.ExtendedData["ServerVersion"].ToString();
                }
                
                bool setSpecificIcon = false;
                if (serverVer == "3" && imageUrl != null)
                {
                    ecNavNode.CollapsedImageID = CreateImageKey("customicon", imageUrl);
                    ecNavNode.ExpandedImageID =
                        CreateImageKey("customicon", imageUrl);
                        setSpecificIcon = true;
                }

                if (serverVer == "2" || !setSpecificIcon)
                {
                    ecNavNode.CollapsedImageID = CreateImageKey("spicon", ICON_DOCLIB);
                    ecNavNode.ExpandedImageID =
                        CreateImageKey("spicon", ICON_DOCLIB_SELECT);
                }
            }
            else if (((ECKey) ecNavNode.Key).ClassName == "Folder")
            {
                ecNavNode.CollapsedImageID = CreateImageKey("spicon", ICON_FOLDER);
                ecNavNode.ExpandedImageID =
                    CreateImageKey("spicon", ICON_FOLDER_SELECT);
            }
            else if (((ECKey)ecNavNode.Key).ClassName == "Document" ||
                     ((ECKey)ecNavNode.Key).ClassName == "TemplateFile" ||
                     ((ECKey)ecNavNode.Key).ClassName == "Picture")
            {
                string moniker = null;
                if (ecNavNode.ExtendedData.ContainsKey(SPConstants.MONIKER))
                {
                    moniker = ecNavNode.ExtendedData[SPConstants.MONIKER] as string;
                }
                string fileExtension = null;
                if (moniker != null && moniker.LastIndexOf(".") != -1)
                {
                    fileExtension =  moniker.Substring(moniker.LastIndexOf(".")+1);
                }

                if (fileExtension != null)
                {
                    ecNavNode.CollapsedImageID = CreateImageKey("docicon", fileExtension + "|" + (isCheckedOut ? "1" : "0"));
                    ecNavNode.ExpandedImageID =
                        CreateImageKey("docicon", fileExtension + "|" + (isCheckedOut ? "1" : "0"));
                }
                else
                {
                    ecNavNode.CollapsedImageID = CreateImageKey("docicon", ICON_DOC + "|" + (isCheckedOut ? "1" : "0"));
                    ecNavNode.ExpandedImageID =
                        CreateImageKey("docicon", ICON_DOC + "|" + (isCheckedOut ? "1" : "0"));
                }
            }

            return ecNavNode;
        }

        /// <summary>
        /// Creates an image key.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="icon">The icon.</param>
        /// <returns></returns>
        private static string CreateImageKey(string type, string icon)
        {
            return new ImageKey(type, icon).ToString();
        }

        /// <summary>
        /// Update document node with document specific information
        /// </summary>
        /// <param name="connection">Session and Server information.</param>
        /// <param name="returnNode">NavNode corresponding to the document that needs to attach specific information</param>
        /// <param name="docInstance">InstanceCache instance for efficiency</param>
        /// <param name="siteUrl">Url of site that holds return Node</param>
        /// <param name="docLib">Name of docLib that holds returnNode</param>
        /// <returns>a document node with any document specific information attached</returns>
        private NavNode UpdateDocumentVersion(RepositoryConnection connection, NavNode returnNode, IECInstance docInstance, string siteUrl, string docLib)
        {
            if (docInstance != null)
            {
                try
                {
                    //Document properties - we already have the latest version
                    // must check that value exists. Some client plugins
                    // instances can have null version (Team Collaboration List)
                    if (docInstance.GetPropertyValue(SPConstants.PROP_VERSION) != null)
                    {
                        string version = docInstance[SPConstants.PROP_VERSION].StringValue;
                        returnNode.ExtendedDataValueSetter["DocumentVersion"] = version;

                        double majorPart = Math.Floor(Double.Parse(version, CultureInfo.InvariantCulture)) + 1;
                        string majorVersion = majorPart.ToString("N1", CultureInfo.InvariantCulture);
                        returnNode.ExtendedDataValueSetter["MajorDocumentVersion"] = majorVersion;

                        //The sub string after the point - eg. "2.34" -> "34"
                        string subPart = version.Substring(version.IndexOf(".") + 1);
                        double minorPart = Double.Parse(version, CultureInfo.InvariantCulture) + Math.Pow(0.1, subPart.Length);
                        string minorVersion = minorPart.ToString("N" + subPart.Length, CultureInfo.InvariantCulture);
                        returnNode.ExtendedDataValueSetter["MinorDocumentVersion"] = minorVersion;
                    }

                    if (!returnNode.ExtendedData.ContainsKey("FileDocLibProperties"))
                    {
                        returnNode.ExtendedDataValueSetter.Add("FileDocLibProperties", Utility.GetFileDocLibProperties(connection,
                                                                                                                 siteUrl, docLib));
                    }
                }
                catch (Exception e)
                {
                    Logger.Instance.error("Failed to find a document version for " + returnNode.Key + " & Exception = " + e.Message);
                }
            }

            return returnNode;
        }

        /// <summary>
        /// Checks if the document or folder is in a library. If it is, runs the specified ECSQL against the cache
        /// </summary>
        /// <param name="connection">Session and Server information.</param>
        /// <param name="ecNavNode">NavNode corresponding to the document or folder that needs to be checked</param>
        /// <param name="className">"Document" or "Folder" should be passed in</param>
        /// <param name="relationshipClass">that governs the document or folder's placement within a list</param>
        /// <param name="listId">used to return the listId</param>
        /// <returns>an ECQuery object of the desired class</returns>
        private ECQuery CreateListItemQuery(RepositoryConnection connection, NavNode ecNavNode, string className, string relationshipClass, out string listId)
        {
            IECSchema schema = GetSPSchema(connection);
            ECQuery query = QueryHelper.CreateQuery(schema, className);
            query.SelectClause.SelectAllProperties = true;

            listId = ((ECKey) ecNavNode.Key).InstanceId.Split(new char[] {':'})[0];

            string moniker = ecNavNode.ExtendedData[SPConstants.MONIKER] as string;
            string relURLToTheNode = moniker.Substring(Utility.GetServerUrl(connection.RepositoryIdentifier.Location).Length + 1);

            QueryHelper.WherePropertyExpressions(query, new object[] { SPConstants.PROP_FILE_DIR_REF, RelationalOperator.Equal, relURLToTheNode });
            QueryHelper.WhereRelatedAccessorPropertyExpressions(query, schema, RelatedClassSpecifier.FormatString(relationshipClass, RelatedInstanceDirection.Backward, "List"), new object[] { SPConstants.PROP_NAME, RelationalOperator.Equal, listId });

            return query;
        }

        /// <summary>
        /// Update a document node with document specific information taken from the instance cache
        /// </summary>
        /// <param name="connection">Session and Server information.</param>
        /// <param name="returnNode">NavNode that needs to attach specific information</param>
        /// <param name="siteUrl">Url of site that holds return Node</param>
        /// <param name="docLib">Name of docLib that holds returnNode</param>
        /// <returns>the node with any document specific information attached</returns>
        private NavNode UpdateDocumentVersion(RepositoryConnection connection, NavNode returnNode, string siteUrl, string docLib)
        {
            if (((ECKey)returnNode.Key).ClassName != "Document")
                return returnNode;

            InstanceCache cache = InstanceCache.GetInstance(connection);
            IECInstance docInstance = cache.Get(((ECKey)returnNode.Key).ClassName, ((ECKey)returnNode.Key).InstanceId);
            return UpdateDocumentVersion(connection, returnNode, docInstance, siteUrl, docLib);
        }
        #endregion
    }
}
