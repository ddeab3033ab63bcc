/*
 * Supplies content rows for SharePoint repositories to the EC presentation layer. GetContents
 * checks the connection and session, then routes by navigation node and content group. Root
 * requests get the root navigation nodes, and navigation-node groups under a folder get
 * document-template nodes built from that folder's contents. All other groups run each of their
 * queries through the persistence service. Every result set is wrapped in a pageable container
 * that names a mapper by assembly and type. For query results that mapper is
 * SPElementToDatasetMapper, which writes each instance as a row of one results table. It fills the
 * row from the instance's navigation node, its own properties, or related extended-list instances.
 * The policy methods add no assertions.
 */
using System;
using System.Xml.Serialization;
using System.Text;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Data;
using System.Reflection;
using Bentley.Logging;
using Bentley.Collections;

using Bentley.Exceptions;
using Bentley.ECSystem;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.Session;
using Bentley.ECSystem.Repository;

using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using Bentley.ECObjects.XML;
using Bentley.ECObjects.Instance;

using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;

using Bentley.EC.Plugin;


using Bentley.EC.Presentation;
using Bentley.EC.Presentation.Content;
using Bentley.EC.Presentation.Navigation;
using Bentley.EC.Presentation.View;

namespace Bentley.ECOM.SharePointPlugin
{
	/// <summary>
	/// Implements the ContentProvider interface for SharePoint repositories.
	/// </summary>
    [ECExtension]
	public class SharePointContentProvider : ContentProvider
    {
        /// <summary>
        /// Name of the DataTable that the mapper creates on first use and then reuses, so all
        /// instances mapped into one DataSet land in a single table.
        /// </summary>
        internal const string SP_RESULTS_TABLENAME = "SPQueryResults";

        /// <summary>
        /// Gets the plugin identifier.
        /// </summary>
        /// <param name="session">The session.</param>
        /// <returns></returns>
        public override ECPluginIdentifier GetECPluginIdentifier (ECSession session)
        {
            // Falls back to the current culture when no session is given, so the display name is
            // still localized.
            CultureInfo culture = (null == session) ? CultureInfo.CurrentCulture : session.Culture;
            return new ECPluginIdentifier (SPConstants.PLUGINID,
                Resources.LocalizedStrings.GetString ("ProviderDisplayName", culture));
        }

		/// <summary>
		/// Gets the provider policy.
		/// </summary>
		/// <param name="policy">ContentServicePolicy instance</param>
		/// <param name="policyAssertions">The policy assertions.</param>
		/// <param name="extendedParameters">Extended parameters</param>
		public override void GetProviderPolicy( ContentServicePolicy policy,
            ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            // No provider-level assertions are added; the policy and the assertion collection are
            // left as passed.
            return;
        }

		/// <summary>
		/// Gets the repository policy.
		/// </summary>
		/// <param name="policy">The policy.</param>
		/// <param name="repositoryIdentifier">The repository identifier.</param>
		/// <param name="policyAssertions">The policy assertions.</param>
		/// <param name="extendedParameters">The extended parameters.</param>
		public override void GetRepositoryPolicy ( ContentServicePolicy policy, RepositoryIdentifier repositoryIdentifier,
            ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            return;
        }

        /// <summary>
        /// Gets the repository connection policy.
        /// </summary>
        /// <param name="policy">ContentServicePolicy instance</param>
        /// <param name="repositoryConnection">RepositoryConnection instance</param>
        /// <param name="policyAssertions">The policy assertions.</param>
        /// <param name="extendedParameters">Extended parameters</param>
        public override void GetRepositoryConnectionPolicy (
            ContentServicePolicy policy,
            RepositoryConnection repositoryConnection,
            ICollection<string> policyAssertions,
            IExtendedParameters extendedParameters)
        {
            return;
        }

        /// <summary>
        /// Gets the class policy.
        /// </summary>
        /// <param name="policy">The policy.</param>
        /// <param name="repositoryConnection">The repository connection.</param>
        /// <param name="ecClass">The EC class.</param>
        /// <param name="policyAssertions">The policy assertions.</param>
        /// <param name="extendedParameters">The extended parameters.</param>
        public override void GetClassPolicy (
            ContentServicePolicy policy,
            RepositoryConnection repositoryConnection,
            IECClass ecClass,
            ICollection<string> policyAssertions,
            IExtendedParameters extendedParameters)
        {
            return;
        }

        /// <summary>
        /// Gets the instance policy.
        /// </summary>
        /// <param name="policy">ContentServicePolicy instance</param>
        /// <param name="repositoryConnection">RepositoryConnection instance</param>
        /// <param name="instance">IECInstance instance</param>
        /// <param name="policyAssertions">The policy assertions.</param>
        /// <param name="extendedParameters">Extended parameters</param>
        public override void GetInstancePolicy (
            ContentServicePolicy policy,
            RepositoryConnection repositoryConnection,
            IECInstance instance,
            ICollection<string> policyAssertions,
            IExtendedParameters extendedParameters)
        {
            return;
        }

        /// <summary>
        /// Overload for a typed key rather than a loaded instance; like the other policy methods,
        /// it adds no assertions.
        /// </summary>
        public override void GetInstancePolicy (
            ContentServicePolicy policy,
            RepositoryConnection repositoryConnection,
            ECTypedKey typedKey,
            ICollection<string>policyAssertions,
            IExtendedParameters extendedParameters)
        {
            return;
        }

        /// <summary>
        /// Gets the navigation node contents.
        /// </summary>
        /// <param name="connection">The repository connection.</param>
        /// <param name="contentProviderPageableContainers">PageableContainers to be populated by the providers.</param>
        /// <param name="contentGroup">The content group.</param>
        /// <param name="navNode">Node to query related objects, null to query root objects.</param>
        /// <param name="pageSize">Size of the page.</param>
        /// <param name="extendedParameters">The extended parameters.</param>
        /// <returns>count of contents</returns>
        public override int GetContents (
            RepositoryConnection connection,
            IList<ContentProviderPageableContainer> contentProviderPageableContainers,
            ContentGroup contentGroup,
            NavNode navNode,
            int pageSize,
            IExtendedParameters extendedParameters)
        {
            // A null connection or group throws, while an unsupported connection or an unnamed
            // group returns zero. These checks run before any tracing, so such calls log no ENTER
            // or EXIT line.
            if (null == connection)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("connection"));

            if (null == contentGroup)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("contentGroup"));

            SharePointRepositoryProvider repositoryProvider = new SharePointRepositoryProvider ();

            // Parameter check.
            // Throw if the connection is now closed or broken.
            if (!repositoryProvider.SupportsConnection (connection))
                return 0;

            if (null == contentGroup.Name)
                return 0;

            // A supported connection whose session is not Available is reported as a closed
            // repository instead of returning zero.
            if (Bentley.ECSystem.Repository.ConnectionState.Available != repositoryProvider.CheckSessionState (connection))
                throw ThrowingPolicy.Apply (new ClosedRepositoryException (connection.Session, connection.RepositoryIdentifier));

            Logger.Instance.trace("ENTER: SharePointContentProvider - GetContents");
            // The timer is created only when trace logging is on. The finally block stops it and
            // logs the exit on every path out of the try, including the early returns and any
            // thrown exception.
            QueryPerfCounter perfCounter = null;
            try
            {
                if(Logger.Instance.isSeverityEnabled(SEVERITY.TRACE))
                {
                    perfCounter = new QueryPerfCounter();
                    perfCounter.Start();
                }

                // if not looking under a parent node then return web contents 
                if (null == navNode || navNode.Key.ClassName == "Web")
                {
                    return GetRootContents (connection, contentProviderPageableContainers, contentGroup, pageSize, extendedParameters);
                }

                int totalCount = 0;
                QueryResults results = null;
                PersistenceService persistenceService = PersistenceServiceFactory.GetService ();

                // folder for a web folder
                if (contentGroup.Name == "Bentley.EC.Presentation:NavNodeContentGroup")
                {
                    // Navigation-node groups below the root list the node's folder contents as
                    // template nodes. navNode is non-null here because a null node was already
                    // routed to the root case.
                    return GetFormsContents (connection, contentProviderPageableContainers, contentGroup, pageSize, navNode);
                }

                // A group without queries yields zero and adds no containers.
                if (contentGroup.Queries == null)
                    return totalCount;

                foreach (ECQuery ecQuery in contentGroup.Queries)
                {
                    // Each query runs with the caller's page size and without events. A null
                    // result is skipped and the counts add up: two queries returning 5 and 3
                    // instances give 8 and two containers.
                    results = persistenceService.ExecuteQuery (connection, ecQuery, pageSize, LoadModifiersUtility.LoadModifiers_NoEvents, null);
                    if (results != null)
                    {
                        totalCount += results.Count;
                        // Each container pages over the instances from all pages of the result,
                        // viewed as objects. It names its mapper by assembly-name and
                        // full-type-name strings rather than by an instance.
                        ContentProviderPageableContainer contentProviderPageableContainer = new ContentProviderPageableContainer (contentGroup, connection, results.Count, pageSize, new ForwardCursorDataSupplier<object> (
                            EnumerableAdapter.Create<object, IECInstance> (results.ElementsInAllPages), results), typeof(SPElementToDatasetMapper).Assembly.GetName().Name, 
                            typeof(SPElementToDatasetMapper).FullName);
                        contentProviderPageableContainers.Add (contentProviderPageableContainer);
                    }
                }
                return totalCount;
            }
            finally
            {
                if (null != perfCounter)
                {
                    perfCounter.Stop();
                    Logger.Instance.trace("PERF: SharePointContentProvider.GetContents() execution time = " + perfCounter.Duration());
                }
                Logger.Instance.trace("EXIT: SharePointContentProvider - GetContents");
            }
        }

        private int GetRootContents (RepositoryConnection connection,
            IList<ContentProviderPageableContainer> contentProviderPageableContainers,
            ContentGroup contentGroup, int pageSize, IExtendedParameters extendedParameters)
        {
            // Only the navigation-node group has root content: the navigation provider's root
            // nodes, mapped by NavNodeViewMapper. Any other group gets no container and a count of
            // zero.
            int totalCount = 0;
            if (contentGroup.Name == "Bentley.EC.Presentation:NavNodeContentGroup")
            {
                SharePointNavigationProvider navProvider = new SharePointNavigationProvider ();
                PageableContainer<NavNode> results = navProvider.GetRootNodes (connection, extendedParameters);
                ContentProviderPageableContainer container = new ContentProviderPageableContainer (
                    contentGroup, connection, results.Count, pageSize,
                    new ForwardCursorDataSupplier<object> (EnumerableAdapter
                    .Create<object, NavNode> (results.ElementsInAllPages), results),
                    typeof (NavNodeViewMapper).Assembly.GetName ().Name, typeof (NavNodeViewMapper).FullName);
                contentProviderPageableContainers.Add (container);
                totalCount = results.Count;
            }

            return totalCount;
        }

        // handle case where returning documents under document libraries
        private int GetFormsContents (RepositoryConnection connection,
            IList<ContentProviderPageableContainer> contentProviderPageableContainers,
            ContentGroup contentGroup, int pageSize, NavNode navNode)
        {
            // Returns zero when the node carries no moniker. Otherwise the moniker is the folder
            // identifier passed to GetFolderContents.
            SPSiteData spData = new SPSiteData(connection);

            if (!(navNode.ExtendedData.ContainsKey (SPConstants.MONIKER)))
                return 0;

            // get moniker from parent node
            string id = navNode.ExtendedData[SPConstants.MONIKER] as string;

            List<IECInstance> docInstances = spData.GetFolderContents (connection, id, LoadModifiers.None);
            List<NavNode> docNodes = new List<NavNode>();
            SharePointNavigationProvider navProvider = new SharePointNavigationProvider ();
            foreach (IECInstance instance in docInstances)
            {
                // Each folder entry becomes a template node built from its schema name, URL and
                // folder flag. The flag's native value is cast directly to bool.
                bool isFolder = (bool)instance[SPConstants.PROP_IS_FOLDER].NativeValue;
                docNodes.Add (navProvider.CreateDocumentTemplateNode (connection, instance.ClassDefinition.Schema.Name,
                    instance[SPConstants.PROP_URL].StringValue, isFolder));
            }

            // This container wraps an in-memory list of nodes with no query result behind it, and
            // its count is the number of nodes built.
            ContentProviderPageableContainer container = new ContentProviderPageableContainer (
                contentGroup, connection, docNodes.Count, pageSize,
                new ForwardCursorDataSupplier<object> (EnumerableAdapter
                .Create<object, NavNode> (docNodes)),
                typeof (NavNodeViewMapper).Assembly.GetName ().Name, typeof (NavNodeViewMapper).FullName);
            contentProviderPageableContainers.Add (container);
            return docNodes.Count;
        }
	}

	/// <summary>
	/// ReadOnly implementation of IElementToDatasetMapper that operates on IECInstance.
	/// </summary>
	public class SPElementToDatasetMapper : IElementToDatasetMapper
	{
		#region interface IElementToDatasetMapper Implementation

		/// <summary>
		/// <see cref="Bentley.EC.Presentation.Content.IElementToDatasetMapper.AddElementToDataset"/>
		/// </summary>
		public void AddElementToDataset( RepositoryConnection connection, ContentGroup contentGroup, object element, DataSet dataSet)
		{
			// A null group ends the call with nothing written.
			if( null == contentGroup )
				return;

			// When no DataSet is supplied, a new local one is created and filled.
			if( null == dataSet )
				dataSet = new DataSet();

            // Element is being passed in as IECInstance
            IECInstance instance = element as IECInstance;
            // Only IECInstance elements are mapped; any other element adds no row.
            if (null == instance)
                return;

			DataTable instanceTable = null;
            // The results table is created on the first call and reused afterwards, so repeated
            // calls append rows to the same table.
            if (false == dataSet.Tables.Contains (SharePointContentProvider.SP_RESULTS_TABLENAME))
            {
                instanceTable = new DataTable (SharePointContentProvider.SP_RESULTS_TABLENAME);
                dataSet.Tables.Add (instanceTable);
            }
            else
                instanceTable = dataSet.Tables [SharePointContentProvider.SP_RESULTS_TABLENAME];

			// Create columns, if not already present. 
            ContentServicePageableContainer.AddColumnsByFieldInfo (instanceTable, contentGroup.FieldDisplayInfos);

			// Columns are ensured first because AddRowFromInstance looks columns up by field name
			// and skips any it cannot find.
			AddRowFromInstance (connection, dataSet, instanceTable, instance, contentGroup.FieldDisplayInfos);
		}

				  
		#endregion interface IElementToDatasetMapper Implementation

		/// <summary>
		/// Adds a row with supplied instance to specified instance table. Instance table columns must be created before this is called.
		/// </summary>
		/// <param name="dataSet"></param>
		/// <param name="instanceTable"></param>
		/// <param name="instance"></param>
		/// <param name="fieldDisplayInfos"></param>
		private void AddRowFromInstance (RepositoryConnection connection, DataSet dataSet, DataTable instanceTable, IECInstance instance, List<FieldDisplayInfo> fieldDisplayInfos)
		{
			// The row is attached to the table before its cells are set. Any cell not assigned
			// below stays at the column's default value.
			DataRow row = instanceTable.NewRow();

            // create the NavNode
            SharePointNavigationProvider nav = new SharePointNavigationProvider();
            NavNode node = null;
            // Navigation nodes are built only for Folder, Document and Picture instances. For
            // other classes the node stays null, so the key, node and icon columns fall through to
            // a property lookup like any other field.
            if (instance.ClassDefinition.Name == "Folder")
                node = nav.CreateFolderNodeFromInstance (instance, connection);
            else if (instance.ClassDefinition.Name == "Document" || 
                instance.ClassDefinition.Name == "Picture")
                node = nav.CreateDocumentNodeFromInstance (instance, connection);

            instanceTable.Rows.Add(row);
            // Looked up once per row from the instance's own schema and used to recognise related
            // extended-list instances.
            IECClass extListClass = instance.ClassDefinition.Schema.GetClass("ExtendedListProperties");

			foreach( FieldDisplayInfo fieldInfo in fieldDisplayInfos )
			{
				//Get the data column for the FieldDisplayInfo
				DataColumn column = instanceTable.Columns[fieldInfo.Name];
				// Fields with no matching column in the table are skipped.
				if (column == null)
					continue;

                // System columns come from the node: the key, the node itself, and its collapsed
                // image ID for either icon field name.
                if (null != node && "ECSYSTEM_KEY" == fieldInfo.Name)
                    row [column] = node.Key;
                else if (null != node && "ECPRESENTATION_NAVNODE" == fieldInfo.Name)
                    row [column] = node;
                else if (null != node && ("spicon" == fieldInfo.Name || "DocIcon" == fieldInfo.Name))
                    row [column] = node.CollapsedImageID;
                else
                {
				    string stringValue = null;
                    IECPropertyValue propertyValue = null;

                    // get the propertyValue
                    IECProperty ecProp = instance.ClassDefinition[fieldInfo.PropertyAccessor];
                    // The field's accessor is used as a property name on the instance's own class.
                    // Its value is taken only when the property exists and is not null.
                    if ((ecProp != null) && (instance[fieldInfo.PropertyAccessor].IsNull == false))
                    {
                        propertyValue = instance[fieldInfo.PropertyAccessor];
                    }
                    else
                    {
                        // check for wss properties added via relationship
                        if (instance.ClassDefinition.Name == "Document" ||
                            instance.ClassDefinition.Name == "Folder")
                        {
                            // Document and Folder instances then search their related instances
                            // for one whose class derives from ExtendedListProperties and holds a
                            // non-null value under that name. The first such instance wins.
                            foreach (IECInstance wss in instance.GetRelationshipInstances().GetRelatedInstances())
                            {
                                if (wss.ClassDefinition.Is(extListClass) &&
                                    (wss.ClassDefinition[fieldInfo.PropertyAccessor]) != null &&
                                    (wss[fieldInfo.PropertyAccessor].IsNull == false))
                                {
                                    propertyValue = wss [fieldInfo.PropertyAccessor];
                                    break;
                                }
                            }
                        }
                    }
                    
                    if (propertyValue != null)
                    {
                        // Properties with an extended type, such as suffixed file sizes, use the
                        // default display string. DateTime values use DateTime.ToString in the
                        // current culture, and everything else uses the plain string value.
                        if (ECPropertyPane.GetExtendedType(propertyValue.Property) != ECPropertyPane.PropertyExtendedType.Undefined)
                        {
                            stringValue = ECMultiInstancePropertyAdapter.GetDefaultDisplayString(propertyValue);
                        }
                        else if (propertyValue.Type == ECObjects.ECObjects.DateTimeType)
                            stringValue = ((DateTime)propertyValue.NativeValue).ToString();
                        else
                            stringValue = propertyValue.StringValue;
                    }

                    // When no value is found, the cell is left unset rather than written with an
                    // empty string.
                    if (null != stringValue)
                        row[column] = stringValue;
                }
			}
		}
	}
}
