/*
 * Maps EC classes, queries and operations onto a SharePoint site reached through a repository
 * connection. Policy methods answer capability questions from fixed tables keyed by class name.
 * Query methods rewrite EC where criteria into requests on SPBaseClass helpers, filter locally
 * when a helper asks for it, and attach related instances as relationship instances. Change sets
 * and operation batches send each instance through one dispatcher, which runs its operations in
 * order and reports one execution result per instance. Schemas come from a static XML file beside
 * the assembly plus a dynamic schema built from document library columns; the m_fromQuery flag
 * lets query-driven batches skip refresh queries.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using System.Text;
using System.Web.Services.Protocols;
using System.Xml;

using Bentley.Collections;
using Bentley.ECOM.SharePointPlugin;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Standards;
using Bentley.ECObjects.XML;
using Bentley.ECSystem;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.FileSystemResource;
using Bentley.EC.Persistence.Operations;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Plugin;
using Bentley.Exceptions;
using Bentley.Logging;

namespace Bentley.ECOM.SharePointPlugin
{
    /// <summary>
    /// Based on the concept of document storage, SharePoint that can be used to store versions and
    /// annotations to documents that may or may not be stored on SharePoint.
    /// </summary>
    [ECExtension]
    public class SPPersistence : PersistenceProvider
    {
        /// <summary>
        /// Logger for the whole provider, static so every provider object writes under the same
        /// category; LoadStaticSchema uses it to report a missing schema file and to trace each
        /// schema load against the connection's session.
        /// </summary>
        internal static ILogger s_log = LoggerManager.CreateLogger("Bentley.ECOM.SharePointPlugin.Persistence");
        /// <summary>
        /// Schema cache keyed by full schema name, created lazily by GetSchema. Only
        /// LoadStaticSchema writes to it, and only under the static schema name, so it holds at
        /// most that one schema; the dynamic schema is never stored and is rebuilt on each request.
        /// </summary>
        private Hashtable       m_schemas;
        /// <summary>
        /// Raised only while the query-based ExecuteOperations runs and read by
        /// ExecuteRefreshInstanceOperation. It is an instance field, so it affects every call made
        /// on this provider object while a query-driven batch is in progress.
        /// </summary>
        private bool            m_fromQuery = false;

        #region ECProvider Members
        /// <summary>
        /// <see cref="ECProvider.GetProviderPolicy(System.Object,ICollection&lt;string&gt;,IExtendedParameters)"/> 
        /// </summary>
        public override void GetProviderPolicy(PersistenceServicePolicy policy, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            // Only assertions named in policyAssertions are set; every other policy field keeps
            // whatever the caller put there, and unknown names are ignored. These provider-wide
            // answers are the broadest ones, and GetClassPolicy narrows most of them per class.
            // For example, Deleteable is granted here to any caller but at class level only to
            // Document, Folder and TitleBlockField.
            foreach (string name in policyAssertions)
            {
                if (name == PersistenceServicePolicy.PolicyAssertionNames.Deleteable)
                {
                    policy.Deleteable = new PolicyAssertion(true);
                }
                else if (name == PersistenceServicePolicy.PolicyAssertionNames.FileBackable)
                {
                    policy.FileBackable = new FileBackedPolicyAssertion(true);
                    // Marked as required rather than merely possible, which is also how the
                    // class-level table marks the file and folder classes.
                    policy.FileBackable.Required = true;
                }
                else if (name == PersistenceServicePolicy.PolicyAssertionNames.FolderBackable)
                {
                    policy.FolderBackable = new FolderBackedPolicyAssertion(true);
                    policy.FolderBackable.Required = true;
                }
                else if (name == PersistenceServicePolicy.PolicyAssertionNames.Insertable)
                {
                    policy.Insertable = new PolicyAssertion(true);
                }
                else if (name == PersistenceServicePolicy.PolicyAssertionNames.Lockable)
                {
                    policy.Lockable = new LockablePolicyAssertion(true);
                    // At provider level a lock only allows a private working copy; the rule that a
                    // lock is needed before an update is added only at class level, and only for
                    // Document.
                    policy.Lockable.SupportsPrivateRepositoryWorkingCopy = true;
                }
                else if (name == PersistenceServicePolicy.PolicyAssertionNames.Selectable)
                {
                    policy.Selectable = new PolicyAssertion(true);
                }
                else if (name == PersistenceServicePolicy.PolicyAssertionNames.Updateable)
                {
                    policy.Updateable = new PolicyAssertion(true);
                }
                else if (name == PersistenceServicePolicy.PolicyAssertionNames.SupportsMonikers)
                {
                    policy.SupportsMonikers = new MonikerPolicyAssertion(false, true);
                }
                else if (name == PersistenceServicePolicy.PolicyAssertionNames.SupportsWorkingDirectory)
                {
                    policy.SupportsWorkingDirectory = new PolicyAssertion(true);
                }
                else if (name == PersistenceServicePolicy.PolicyAssertionNames.AssignsIDsOnInsert)
                {
                    policy.AssignsIDsOnInsert = new PolicyAssertion(true);
                }
            }
        }
        #endregion
        #region PersistenceProvider Members
         /// <summary>
        /// <see cref="PersistenceProvider.GetRepositoryPolicy(object,RepositoryIdentifier,ICollection&lt;string&gt;,IExtendedParameters)"/>
        /// </summary>
        public override void GetRepositoryPolicy(PersistenceServicePolicy policy, RepositoryIdentifier repositoryIdentifier, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            // A repository that belongs to another plug-in gets no answer from this provider: the
            // policy object is returned exactly as it came in.
            if (repositoryIdentifier.ECPluginID != SPConstants.PLUGINID)
                return;
            this.GetProviderPolicy (policy, policyAssertions, extendedParameters);
        }
         /// <summary>
        /// <see cref="PersistenceProvider.GetRepositoryConnectionPolicy(object,RepositoryConnection,ICollection&lt;string&gt;,IExtendedParameters)"/>
        /// </summary>
        public override void GetRepositoryConnectionPolicy(PersistenceServicePolicy policy, RepositoryConnection repositoryConnection, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            // Connection policy is the same as repository policy; nothing about the particular
            // connection, such as its session or credentials, changes the answer.
            this.GetRepositoryPolicy (policy, repositoryConnection.RepositoryIdentifier, policyAssertions, extendedParameters);
        }
         /// <summary>
        /// <see cref="PersistenceProvider.GetClassPolicy(object,RepositoryConnection,IECClass,ICollection&lt;string&gt;,IExtendedParameters)"/>
        /// </summary>
        public override void GetClassPolicy(PersistenceServicePolicy policy, RepositoryConnection repositoryConnection, IECClass ecClass, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            // Same plug-in guard as GetRepositoryPolicy, so class policy for foreign repositories
            // is left untouched.
            if (repositoryConnection.RepositoryIdentifier.ECPluginID != SPConstants.PLUGINID)
                return;
            // A null class can also arrive from the typed-key overload of GetInstancePolicy when
            // the schema has no class of that name; in both cases the provider-wide table answers.
            if (null == ecClass)
            {
                // NOTE: Assumes that the class is of the same plug-in as the repository
                this.GetRepositoryPolicy (policy, repositoryConnection.RepositoryIdentifier, policyAssertions, extendedParameters);
                return;
            }
            // Each requested assertion is decided by class name alone, without looking at the
            // class's schema. Example: asking Deleteable, Lockable and Selectable for "Folder"
            // grants Deleteable and Selectable but leaves Lockable unset, because only Document is
            // lockable. Unlike GetProviderPolicy, the tests are independent if statements rather
            // than an else-if chain, so each name is compared against every branch.
            foreach (string name in policyAssertions)
            {
                if (name == PersistenceServicePolicy.PolicyAssertionNames.AssignsIDsOnInsert)
                {
                    // Every class gets this assertion, including classes GetSPClass does not map;
                    // it matches the dispatcher recording the pre-insert instance id in each
                    // successful result after an insert.
                    policy.AssignsIDsOnInsert = new PolicyAssertion(true);
                }
                if (name == PersistenceServicePolicy.PolicyAssertionNames.Deleteable)
                {
                    if (ecClass.Name == "Document" || ecClass.Name == "Folder" || ecClass.Name == "TitleBlockField")
                    {
                        policy.Deleteable = new PolicyAssertion(true);
                    }
                }
                // Document, TemplateFile and Picture are the three classes that carry a file; the
                // same three names gate file export, retrieval, removal and purge in the operation
                // handlers below.
                if (name == PersistenceServicePolicy.PolicyAssertionNames.FileBackable)
                {
                    if (ecClass.Name == "Document" || ecClass.Name == "TemplateFile" || ecClass.Name == "Picture")
                    {
                        policy.FileBackable = new FileBackedPolicyAssertion(true);
                        policy.FileBackable.Required = true;
                    }
                }
                if (name == PersistenceServicePolicy.PolicyAssertionNames.FolderBackable)
                {
                    // Folder and List are folder-backed, the same two names the folder-resource
                    // checks accept in ExecuteInsertOperation and ExecuteUpdateOperation.
                    if (ecClass.Name == "Folder" || ecClass.Name == "List")
                    {
                        policy.FolderBackable = new FolderBackedPolicyAssertion(true);
                        policy.FolderBackable.Required = true;
                    }
                }
                if (name == PersistenceServicePolicy.PolicyAssertionNames.Insertable)
                {
                    if (ecClass.Name == "Document" || ecClass.Name == "Folder" || ecClass.Name == "TitleBlockField")
                    {
                        policy.Insertable = new PolicyAssertion(true);
                    }
                }

                // Only Document is lockable, and its updates need the lock first; at run time
                // ExecuteUpdateOperation refuses to update an item checked out to another user
                // when a lock operation accompanies the update.
                if (name == PersistenceServicePolicy.PolicyAssertionNames.Lockable)
                {
                    if (ecClass.Name == "Document")
                    {
                        policy.Lockable = new LockablePolicyAssertion(true);
                        policy.Lockable.SupportsPrivateRepositoryWorkingCopy = true;
                        policy.Lockable.RequiresLockBeforeUpdate = true;
                    }
                }

                // Every class is selectable except the standard instance-count class.
                if (name == PersistenceServicePolicy.PolicyAssertionNames.Selectable)
                {
                    if (ecClass.Name != StandardClassesHelper.InstanceCountClass.Name)
                    {
                        policy.Selectable = new PolicyAssertion(true);
                    }
                }

                if (name == PersistenceServicePolicy.PolicyAssertionNames.SupportsWorkingDirectory)
                {
                    policy.SupportsWorkingDirectory = new PolicyAssertion(true);
                }

                if (name == PersistenceServicePolicy.PolicyAssertionNames.Updateable)
                {
                    // The document-parent relationship class is updateable because
                    // ExecuteUpdateOperation turns an update of such a relationship into an update
                    // of its source instance.
                    if (ecClass.Name == "Document" || ecClass.Name == "TitleBlockField" || ecClass.Name == SPConstants.REL_CLASS_DOCUMENT_PARENT)
                    {
                        policy.Updateable = new PolicyAssertion(true);
                    }
                }
                if (name == PersistenceServicePolicy.PolicyAssertionNames.SupportsMonikers)
                {
                    // Only these seven class names report moniker support; other classes such as
                    // User, View and TitleBlockField receive no moniker assertion.
                    if (ecClass.Name == "Web" || ecClass.Name == "DocumentLibrary" || ecClass.Name == "List" || ecClass.Name == "Folder" || ecClass.Name == "Document" || ecClass.Name == "Picture" || ecClass.Name == "TemplateFile")
                    {
                        policy.SupportsMonikers = new MonikerPolicyAssertion(false, true);
                    }
                }
            }
        }


        /// <summary>
        /// <see cref="PersistenceProvider.GetInstancePolicy(object,RepositoryConnection,IECInstance,ICollection&lt;string&gt;,IExtendedParameters)"/>
        /// </summary>
        public override void GetInstancePolicy(PersistenceServicePolicy policy, RepositoryConnection repositoryConnection, IECInstance instance, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            // Instance policy depends only on the instance's class; its data, lock state or
            // extended data play no part.
            this.GetClassPolicy (policy, repositoryConnection, instance.ClassDefinition, policyAssertions, extendedParameters);
        }
        /// <summary>
        /// <see cref="PersistenceProvider.GetInstancePolicy(object,RepositoryConnection,ECTypedKey,ICollection&lt;string&gt;,IExtendedParameters)"/>
        /// </summary>
        public override void GetInstancePolicy(PersistenceServicePolicy policy, RepositoryConnection repositoryConnection, ECTypedKey typedKey, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            // The schema is looked up in the persistence service's schema context for this
            // connection, by name with version 1.0 and LatestCompatible matching, without loading
            // anything through GetSchema.
            object schemaContext = PersistenceServiceFactory.GetService().GetSchemaContext (repositoryConnection);
            IECSchema schema = ECObjects.ECObjects.LocateSchema (typedKey.SchemaName, 1, 0, SchemaMatchType.LatestCompatible, (IECSchema) null, schemaContext); 
            // An unknown schema falls back to provider-wide policy. When the schema is found, the
            // class is looked up by name and passed on as is; if GetClass yields null,
            // GetClassPolicy also ends in provider-wide policy.
            if (schema == null)
            {
                this.GetRepositoryPolicy (policy, repositoryConnection.RepositoryIdentifier, policyAssertions, extendedParameters);
                return;
            }

            this.GetClassPolicy (policy, repositoryConnection, schema.GetClass (typedKey.ClassName), policyAssertions, extendedParameters);
        }

        /// <summary>
        /// <see cref="Bentley.EC.Plugin.PersistenceProvider.GetECPluginIdentifier(Bentley.ECSystem.Session.ECSession)"/>
        /// </summary>
        public override ECPluginIdentifier GetECPluginIdentifier (ECSession session)
        {
            // -> if session is not null, then use the session to load the culture string.
            //      otherwise use CultureInfo.CurrentCulture.
            CultureInfo culture;
            if (null == session)
                culture = CultureInfo.CurrentCulture;
            else
                culture = session.Culture;
            // Only the display name depends on the culture, read from the "ProviderDisplayName"
            // resource; the plug-in id is the fixed SPConstants.PLUGINID.
            return new ECPluginIdentifier (SPConstants.PLUGINID, Resources.LocalizedStrings.GetString ("ProviderDisplayName", culture));
        }

        /// <summary>Comits the specified working change set to the specified repository.</summary>
        /// <param name="connection">The repository connection to which to commit.</param>
        /// <param name="changeSet">The changeset to commit to the repository.</param>
        /// <param name="comments">The comments associated with the action.</param>
        /// <param name="writeModifiers">The write modifiers account for the behavior of some operations</param>
        /// <param name="preCommitSequence">An operation sequence to precede the actions executed on
        /// each element of the changeset.  May be null.</param>
        /// <param name="postCommitSequence">An operation sequence to follow the actions executed on
        /// each element of the changeset.  May be null.</param>
        /// <param name="batchExecutionController">A controller for handling the batch of operations
        /// to be executed.</param>
        /// <param name="extendedParameters"> Additional parameters needed in order to commit a changeset to a repository.</param>
        /// <exception cref="ArgumentNullException">Thrown if either the<paramref name="connection"/>
        /// or the <paramref name="changeSet"/> parameters are null references.</exception>
        /// <exception cref="ClosedRepositoryException">Thrown if the specified
        /// repository is not open.</exception>
        public override void CommitChangeSet (RepositoryConnection connection, ChangeSet changeSet, string comments, WriteModifiers writeModifiers,
                                                IList<ECOperation> preCommitSequence, IList<ECOperation> postCommitSequence,
                                                BatchExecutionController<IECInstance> batchExecutionController, IExtendedParameters extendedParameters)
        {
            // A null connection is an error even though a connection of another plug-in is
            // silently ignored just below, because this check comes first.
            if (null == connection)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("connection"));
            
            // A fresh SharePointRepositoryProvider is created per call and used only for two
            // checks: whether the connection belongs to this plug-in (if not, the method returns
            // without doing anything) and whether its session is available (if not,
            // ClosedRepositoryException).
            SharePointRepositoryProvider  spProvider = new SharePointRepositoryProvider ();
            if (false == spProvider.SupportsConnection (connection))
                return;
            if (ConnectionState.Available != spProvider.CheckSessionState (connection))
                throw ThrowingPolicy.Apply (new ClosedRepositoryException (connection.Session, connection.RepositoryIdentifier));
            // The change set is checked only after the connection checks, so a null change set on
            // a foreign connection returns quietly instead of throwing.
            if (null == changeSet)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("changeSet"));
            List <ECOperation> insertList = new List<ECOperation>();                 // required for check-in
            List <ECOperation> updateList = new List<ECOperation>();                 // required for update
            List <ECOperation> deleteList = new List<ECOperation>();                 // required for delete
            // Each of the three sequences is the pre-commit operations, then one persistence
            // operation, then the post-commit operations. Example: pre = [ObtainLock] and post =
            // [ManageLock] give insertList = [ObtainLock, Insert, ManageLock], updateList =
            // [ObtainLock, Update, ManageLock] and deleteList = [ObtainLock, Delete, ManageLock].
            // With both null, each list holds just its one operation.
            if (null != preCommitSequence)
            {
                insertList.AddRange (preCommitSequence);
                updateList.AddRange (preCommitSequence);
                deleteList.AddRange (preCommitSequence);
            }
            insertList.Add (PersistenceOperation.Insert);
            updateList.Add (PersistenceOperation.Update);
            deleteList.Add (PersistenceOperation.Delete);
            if (null != postCommitSequence)
            {
                insertList.AddRange (postCommitSequence);
                updateList.AddRange (postCommitSequence);
                deleteList.AddRange (postCommitSequence);
            }
            IEnumerator changeSetIterator = changeSet.GetEnumerator();
            IECInstance instance = null;
            // Instances are committed one at a time in change-set order. A failure on one instance
            // is reported through the controller and the loop goes on to the next; a cancellation
            // throws out of ThrowIfCanceled before the next instance starts.
            while (changeSetIterator.MoveNext())
            {
                batchExecutionController.ThrowIfCanceled();
                // Relationship instances and elements that are not IECInstance are skipped, so
                // only plain instances reach the dispatcher from a change set.
                if (changeSetIterator.Current is IECRelationshipInstance)
                    continue;
                instance = changeSetIterator.Current as IECInstance;
                if (null == instance)
                    continue;
                string originalInstanceId = instance.InstanceId;
                // The element state picks the sequence: added runs the insert list, deleted the
                // delete list and replaced the update list; any other state is skipped. Each call
                // passes the change set along so that update helpers can see it.
                switch (changeSet.GetState (instance))
                {
                    case ChangeSetElementState.added:
                        ExecuteOperationSequenceOnInstance(connection, instance, changeSet, comments, insertList, LoadModifiers.None, writeModifiers, batchExecutionController, extendedParameters);
                        break;
                    case ChangeSetElementState.deleted:
                        ExecuteOperationSequenceOnInstance(connection, instance, changeSet, comments, deleteList, LoadModifiers.None, writeModifiers, batchExecutionController, extendedParameters);
                        break;
                    case ChangeSetElementState.replaced:
                        ExecuteOperationSequenceOnInstance(connection, instance, changeSet, comments, updateList, LoadModifiers.None, writeModifiers, batchExecutionController, extendedParameters);
                        break;
                    default:
                        continue;
                }
            }
        }
        /// <summary>
        /// <see cref="PersistenceProvider.ExecuteOperations(RepositoryConnection,ECQuery,string,IList&lt;ECOperation&gt;,LoadModifiers,WriteModifiers,BatchExecutionController&lt;IECInstance&gt;,IExtendedParameters)"/>
        /// </summary>
        public override void ExecuteOperations(RepositoryConnection connection, ECQuery query, string comments, IList<ECOperation> operationSequence,
                                                LoadModifiers loadModifiers, WriteModifiers writeModifiers, BatchExecutionController<IECInstance> batchExecutionController, IExtendedParameters extendedParameters)
        {
          // Same guard order as CommitChangeSet: null connection, foreign connection (silent
          // return), closed session, then the null query check.
          if (null == connection)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("connection"));

            SharePointRepositoryProvider  spProvider = new SharePointRepositoryProvider ();
            if (false == spProvider.SupportsConnection (connection))
                return;
            if (ConnectionState.Available != spProvider.CheckSessionState (connection))
                throw ThrowingPolicy.Apply (new ClosedRepositoryException (connection.Session, connection.RepositoryIdentifier));
            if (null == query)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("query"));

            // The flag is raised before the query runs and stays raised while the operations
            // execute, so every RefreshInstanceOperation in this batch is skipped. The finally
            // block lowers it even when the query or an operation throws; otherwise later
            // refreshes on this provider object would keep being skipped.
            m_fromQuery = true;         // NOTE: this is used in ExecuteRefreshInstanceOperation, because it calls query
            try
            {
                // Page size -1 means an unlimited page, so every match is fetched before the first
                // operation runs; the results are disposed once the container overload has
                // processed all of them.
                using (QueryResults results = ExecuteQuery (connection, query, -1, loadModifiers, extendedParameters))
                {
                    ExecuteOperations (connection, results, comments, operationSequence, loadModifiers, writeModifiers, batchExecutionController, extendedParameters);
                }
            }
            finally
            {
                m_fromQuery = false;
            }
        }

        /// <summary>
        /// <see cref="PersistenceProvider.ExecuteOperations(RepositoryConnection,PageableContainer&lt;IECInstance&gt;,string,IList&lt;ECOperation&gt;,LoadModifiers,WriteModifiers,BatchExecutionController&lt;IECInstance&gt;,IExtendedParameters)"/>
        /// </summary>
        public override void ExecuteOperations(RepositoryConnection connection, PageableContainer<IECInstance> container, string comments, IList<ECOperation> operationSequence,
            LoadModifiers loadModifiers, WriteModifiers writeModifiers, BatchExecutionController<IECInstance> batchExecutionController, IExtendedParameters extendedParameters)
        {
            if (null == connection)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("connection"));

            SharePointRepositoryProvider  spProvider = new SharePointRepositoryProvider ();
            if (false == spProvider.SupportsConnection (connection))
                return;
            if (ConnectionState.Available != spProvider.CheckSessionState (connection))
                throw ThrowingPolicy.Apply (new ClosedRepositoryException (connection.Session, connection.RepositoryIdentifier));
            if (null == container)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("container"));

            try
            {
                // ElementsInAllPages walks every page of the container. The cancel check before
                // each instance lets the controller stop between instances, and each instance runs
                // the full sequence without a change set.
                foreach (IECInstance instance in container.ElementsInAllPages)
                {
                    batchExecutionController.ThrowIfCanceled ();
                    ExecuteOperationSequenceOnInstance (connection, instance, null, comments, operationSequence, loadModifiers, writeModifiers, batchExecutionController, extendedParameters);
                }
            }
            catch (Exception)
            {
                throw;      // this will terminate the batch execution.
            }
        }
        
        /// <summary>Queries the specified repository.</summary>
        /// <param name="connection">The repository connection to query.</param>
        /// <param name="query">The query to perform.</param>
        /// <param name="loadModifiers">Load modifiers.</param>
        /// <param name="pageSize">The number of instances per page of results, -1 means infinite page size.</param>
        /// <param name="extendedParameters"> Additional parameters needed in order to execute query against a repository.</param>
        /// <returns>An enumeration of instances that satisfy the specified criteria.  An empty enumeration
        /// is returned if there are no matches.</returns>
        /// <exception cref="ArgumentNullException">Thrown if either the <paramref name="connection"/>
        /// or the <paramref name="query"/> parameter is null.</exception>
        /// <exception cref="ClosedRepositoryException">Thrown if the specified
        /// repository is not open.</exception>
        public override QueryResults ExecuteQuery(RepositoryConnection connection, ECQuery query, int pageSize,
            LoadModifiers loadModifiers, IExtendedParameters extendedParameters)
        {
            // Here the argument checks come before the plug-in check, and a foreign connection
            // gets null rather than an empty result set, so callers have to handle null.
            if (null == connection)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("connection"));
            if (null == query)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("query"));
            SharePointRepositoryProvider spProvider = new SharePointRepositoryProvider ();
            if (false == spProvider.SupportsConnection (connection))
                return null;
            if (ConnectionState.Available != spProvider.CheckSessionState (connection))
                throw ThrowingPolicy.Apply (new ClosedRepositoryException (connection.Session, connection.RepositoryIdentifier));
            Dictionary<string, XmlNode> response;
            // The out response is the raw response of the last search class evaluated; it is
            // passed unchanged to SelectRelatedInstances for every result instance.
            List<IECInstance> instances = EvaluateWhereCriteria (connection, query, loadModifiers, query.WhereClause, out response);
            if(query.SelectClause != null)
            {
                // Related selection runs once per result instance and, inside it, once per related
                // select criterion, each with its own where-criteria evaluation; N results with
                // two related selects can mean 2N further evaluations.
                if(query.SelectClause.SelectedRelatedInstances.Count > 0)
                {
                    foreach(IECInstance instance in instances)
                    {
                        SelectRelatedInstances (connection, query, loadModifiers, instance, query.SelectClause.SelectedRelatedInstances, response);
                    }
                }
            }
            // All instances are already in memory, so the total count is exact; the list is
            // wrapped in a forward-only cursor and pageSize is passed through to QueryResults.
            return new QueryResults (connection, instances.Count, pageSize, new ForwardCursorDataSupplier<IECInstance>(instances), query);
        }
        /// <summary>
        /// <see cref="PersistenceProvider.GetLocalSchemaNames(RepositoryConnection)"/>
        /// </summary>
        public override string[] GetLocalSchemaNames(RepositoryConnection connection)
        {
            if (null == connection)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("connection"));

            // A connection of another plug-in gets null instead of a name list; a closed session
            // throws.
            SharePointRepositoryProvider spProvider = new SharePointRepositoryProvider ();
            if (false == spProvider.SupportsConnection (connection))
                return null;
            if (ConnectionState.Available != spProvider.CheckSessionState (connection))
            {
                throw ThrowingPolicy.Apply (new ClosedRepositoryException (connection.Session, connection.RepositoryIdentifier));
            }

            // Exactly two names are returned: the static schema first, then the dynamic one, both
            // formatted with the same major and minor version. GetSchema accepts only these two.
            string[] schemaArray = new string[2];

            schemaArray[0] = ECObjects.ECObjects.FormatFullSchemaName (SPConstants.SCHEMA_NAME, SPConstants.SCHEMA_MAJOR_VERSION, SPConstants.SCHEMA_MINOR_VERSION);
            schemaArray[1] = ECObjects.ECObjects.FormatFullSchemaName (SPConstants.SCHEMA_DYNAMIC_NAME, SPConstants.SCHEMA_MAJOR_VERSION, SPConstants.SCHEMA_MINOR_VERSION);

            return schemaArray;
        }

        /// <summary>
        /// <see cref="PersistenceProvider.GetSchema(RepositoryConnection,string)"/>
        /// </summary>
        public override IECSchema GetSchema(RepositoryConnection connection, string schemaFullName)
        {
            if (null == connection)
                throw ThrowingPolicy.Apply (new ArgumentNullException ("connection"));
            // An empty name is treated like a missing one and reported as ArgumentNullException.
            if (string.IsNullOrEmpty (schemaFullName))
                throw ThrowingPolicy.Apply (new ArgumentNullException ("schemaFullName"));

            SharePointRepositoryProvider spProvider = new SharePointRepositoryProvider ();
            if (false == spProvider.SupportsConnection (connection))
                return null;
            if (ConnectionState.Available != spProvider.CheckSessionState (connection))
            {
                throw ThrowingPolicy.Apply (new ClosedRepositoryException (connection.Session, connection.RepositoryIdentifier));
            }

            // The requested name is matched case-insensitively against the two local names;
            // anything else returns null before the cache is touched.
            string[] schemaNames = this.GetLocalSchemaNames (connection);
            bool found = false;
            foreach (string schemaName in schemaNames)
            {
                if (String.Compare (schemaName, schemaFullName, StringComparison.InvariantCultureIgnoreCase) == 0)
                {
                    found = true;
                    break;
                }
            }
            if (false == found)
                return null;

            if (null == m_schemas)
            {
                m_schemas = new Hashtable ();
            }

            // Cache hit: in practice only the static schema can be found here.
            if (null != m_schemas[schemaFullName])
                return m_schemas[schemaFullName] as IECSchema;
            String staticName = ECObjects.ECObjects.FormatFullSchemaName (SPConstants.SCHEMA_NAME, SPConstants.SCHEMA_MAJOR_VERSION, SPConstants.SCHEMA_MINOR_VERSION);
            // The static schema is loaded on first use even when the dynamic schema is requested,
            // because LoadDynamicSchema derives every dynamic class from the static
            // ExtendedListProperties class and reads the static custom-attribute classes.
            if (null == m_schemas[staticName])
            {
                LoadStaticSchema (connection, staticName);
            }
            // For the static name the cached schema is returned; it is null if LoadStaticSchema
            // could not find the schema file.
            if (schemaFullName.Equals (staticName))
            {
                return m_schemas[staticName] as IECSchema;
            }

            String dynamicName = ECObjects.ECObjects.FormatFullSchemaName (SPConstants.SCHEMA_DYNAMIC_NAME, SPConstants.SCHEMA_MAJOR_VERSION, SPConstants.SCHEMA_MINOR_VERSION);
            if (false == schemaFullName.Equals (dynamicName))
                return null;

            // The dynamic schema is built afresh on every call and never cached, so each request
            // for it repeats the list cache read and one GetList web service call per document
            // library.
            IECSchema dynamicSchema = new ECSchema (SPConstants.SCHEMA_DYNAMIC_NAME, SPConstants.SCHEMA_MAJOR_VERSION, SPConstants.SCHEMA_MINOR_VERSION, "");
            this.LoadDynamicSchema (connection, dynamicSchema, m_schemas[staticName] as IECSchema);
            
            return dynamicSchema;
        }
        #endregion
        /// <summary>
        /// Runs a query over its search classes and collects the matches. For each class that
        /// GetSPClass maps, the criteria are rewritten into the helper's form, the helper fetches
        /// items, and the items are either taken as they are or checked one by one with
        /// EvaluationHelper. Classes GetSPClass does not map contribute nothing. The out response
        /// is the raw response of the last mapped class, or null when no class was mapped.
        /// </summary>
        private List<IECInstance> EvaluateWhereCriteria (RepositoryConnection connection, ECQuery query, LoadModifiers loadModifiers, WhereCriteria whereCriteria, out Dictionary<string, XmlNode> response)
        {
            if(query.SearchClasses.Count == 0)
            {
                // This should only happen if the criteria includes a MonikerExpression to guide our search. Add search classes to the query
                // and create a new whereCriteria that does not include any MonikerExpression statements.
                string staticSchemaName = ECObjects.ECObjects.FormatFullSchemaName (SPConstants.SCHEMA_NAME, SPConstants.SCHEMA_MAJOR_VERSION, SPConstants.SCHEMA_MINOR_VERSION);
                IECSchema staticSchema = GetSchema (connection, staticSchemaName);
                // The original criteria are still what gets passed on below; moniker expressions
                // in them are rewritten per class later, in SimplifyWhereCriteria.
                LookForMonikerExpressions (connection, query, whereCriteria, staticSchema);
            }
            List<IECInstance> instances = new List<IECInstance>();
            response = null;
            foreach (SearchClass searchClass in query.SearchClasses)
            {
                SPBaseClass spClass = GetSPClass (connection, searchClass.Class);
                if (spClass == null)
                    continue;
                // The helper receives the query before SimplifyWhereCriteria and GetItems run, so
                // every call into the helper for this class sees the same query and its extended
                // data.
                spClass.Query = query;
                WhereCriteria localWhereCriteria = SimplifyWhereCriteria (connection, query, spClass, whereCriteria);
                
                List<IECInstance> localInstances = new List<IECInstance>();
                localInstances = spClass.GetItems (connection, localWhereCriteria, loadModifiers);
                response = spClass.Response;
                // Example: empty simplified criteria take every fetched item; a helper reporting
                // NeedsEvaluation false is trusted to have applied the criteria itself; otherwise
                // an item is kept only when IsMatch accepts it against the simplified criteria.
                if (localWhereCriteria.Count == 0 || false == spClass.NeedsEvaluation)
                {
                    instances.AddRange (localInstances);
                }
                else
                {
                    foreach (IECInstance instance in localInstances)
                    {
                        if (EvaluationHelper.IsMatch (null, instance, localWhereCriteria))
                        {
                            instances.Add (instance);
                        }
                    }
                }
            }
            return instances;
        }

        /// <summary>
        /// Scans the criteria, descending into nested groups, for moniker expressions and adds one
        /// search class per moniker by kind: site gives Web, document library gives
        /// DocumentLibrary, folder gives Folder, document template gives TemplateFile and document
        /// gives Document. A moniker of none of these kinds adds nothing. The tests run in this
        /// order, so a moniker reporting more than one kind takes the first.
        /// </summary>
        private void LookForMonikerExpressions (RepositoryConnection connection, ECQuery query, WhereCriteria whereCriteria, IECSchema staticSchema)
        {
            for (int i = 0; i < whereCriteria.Count; i ++)
            {
                WhereCriterion thisCriterion = whereCriteria[i] as WhereCriterion;
                if (thisCriterion is MonikerExpression)
                {
                    MonikerExpression expr = thisCriterion as MonikerExpression;
                    foreach (String monikerString in expr.MonikerSet)
                    {
                        // Each moniker string is parsed against the connection, which the Moniker
                        // needs to classify it.
                        Moniker moniker = new Moniker (monikerString, connection);
                        if (moniker.IsSite ())
                        {
                            query.AddSearchClass (staticSchema.GetClass ("Web"));
                        }
                        else if (moniker.IsDocumentLibrary ())
                        {
                            query.AddSearchClass (staticSchema.GetClass ("DocumentLibrary"));
                        }
                        else if (moniker.IsFolder ())
                        {
                            // For folders the moniker's list id is appended to the list kept in
                            // query extended data under EXT_DATA_DOCLIB_LIST, created on first
                            // use. The list grows across monikers, and the same id is appended
                            // again when several monikers share a library.
                            List<string> listIds = null;
                            if (query.ExtendedData.ContainsKey (SPConstants.EXT_DATA_DOCLIB_LIST))
                            {
                                listIds = query.ExtendedData[SPConstants.EXT_DATA_DOCLIB_LIST] as List<string>;
                            }
                            else
                            {
                                listIds = new List<string>();
                            }
                            listIds.Add (moniker.ListId);
                            query.ExtendedDataValueSetter[SPConstants.EXT_DATA_DOCLIB_LIST] = listIds;     // tell Navigation Base Class which library to get from
                            query.AddSearchClass (staticSchema.GetClass ("Folder"));
                        }
                        else if (moniker.IsDocumentTemplate ())
                        {
                            query.AddSearchClass (staticSchema.GetClass ("TemplateFile"));
                        }
                        else if (moniker.IsDocument ())
                        {
                            // Same list-id bookkeeping as for folders, so folder and document
                            // monikers add to one shared list.
                            List<string> listIds = null;
                            if (query.ExtendedData.ContainsKey (SPConstants.EXT_DATA_DOCLIB_LIST))
                            {
                                listIds = query.ExtendedData[SPConstants.EXT_DATA_DOCLIB_LIST] as List<string>;
                            }
                            else
                            {
                                listIds = new List<string>();
                            }
                            listIds.Add (moniker.ListId);
                            query.ExtendedDataValueSetter[SPConstants.EXT_DATA_DOCLIB_LIST] = listIds;     // tell Navigation Base Class which library to get from
                            query.AddSearchClass (staticSchema.GetClass ("Document"));
                        }
                    }
                    // A moniker expression is fully handled here and is not also examined as a
                    // nested group.
                    continue;
                }
                if (thisCriterion is WhereCriteria)
                {
                    LookForMonikerExpressions (connection, query, thisCriterion as WhereCriteria, staticSchema);
                }
            }
        }

        /// <summary>
        /// Builds a new criteria tree the SP helper can run. Moniker, instance-id and EC-key
        /// expressions become property expressions built by the helper, plain expressions are
        /// copied, nested groups are simplified recursively, and related criteria are replaced by a
        /// filter computed from the related class. The type tests run in order and the first match
        /// wins, so a criterion that is also an Expression but matches an earlier branch is
        /// converted, not copied.
        /// </summary>
        private WhereCriteria SimplifyWhereCriteria(RepositoryConnection connection, ECQuery query, SPBaseClass baseClass, WhereCriteria whereCriteria)
        {
            WhereCriteria simpleCriteria = new WhereCriteria();
            for(int i = 0; i < whereCriteria.Count; i ++)
            {
                WhereCriterion thisCriterion = whereCriteria[i];
                if(thisCriterion is MonikerExpression)
                {
                    simpleCriteria.Add (baseClass.GetPropertyExpressionFromMoniker (connection, thisCriterion as MonikerExpression));
                }
                else if(thisCriterion is ECInstanceIdExpression)
                {
                    simpleCriteria.Add (baseClass.GetPropertyExpressionFromInstanceId (thisCriterion as ECInstanceIdExpression));
                }
                else if(thisCriterion is ECKeyExpression)
                {
                    simpleCriteria.Add (baseClass.GetPropertyExpressionFromECKey (thisCriterion as ECKeyExpression));
                }
                else if(thisCriterion is Expression)
                {
                    simpleCriteria.Add (thisCriterion);
                }
                else if(thisCriterion is WhereCriteria)
                {
                    simpleCriteria.Add (SimplifyWhereCriteria (connection, query, baseClass, thisCriterion as WhereCriteria));
                }
                else if(thisCriterion is RelatedCriterion)
                {
                    WhereCriteria relatedWhere = EvaluateRelatedCriteria (connection, query, baseClass.ForClass, thisCriterion as RelatedCriterion);
                    // A related criterion that yields null is dropped entirely; the continue also
                    // skips the operator copy for it.
                    if(relatedWhere == null)
                        continue;
                    simpleCriteria.Add (relatedWhere);
                }
                // Operators are carried over by position: the operator that preceded original
                // element i is set before the element just appended. Example: A AND R OR C, where
                // related R yields null, becomes A OR C, because C lands at index 1 and takes the
                // OR that preceded it in the original.
                if (i != 0 && simpleCriteria.Count > 0)
                    simpleCriteria.SetLogicalOperatorBefore (simpleCriteria.Count - 1, whereCriteria.GetLogicalOperatorBefore (i));
            }
            return simpleCriteria;
        }
        /// <summary>
        /// SharePoint WHERE searches are limited to a single class, making searches in EC that are hierarchical, very costly. Instead, this code
        /// does the first query for classes on one end, then builds MonikerExpression and PropertyExpressions that can be used to filter down the
        /// results of the next search on a related class.
        /// </summary>
        private WhereCriteria EvaluateRelatedCriteria(RepositoryConnection connection, ECQuery query, IECClass queryForClass, RelatedCriterion criterion)
        {
            // For each search class of a query on the related class, only the properties the
            // helper lists as needed are selected, the related criteria are simplified and
            // evaluated (which may recurse through further related criteria), and the matching
            // instances are turned into a filter on the primary class by
            // GetExpressionsFromRelated.
            WhereCriteria relatedCriteria = new WhereCriteria();
            ECQuery relatedQuery = new ECQuery (criterion.RelatedClassSpecifier.RelatedClass);
            foreach(SearchClass sClass in relatedQuery.SearchClasses)
            {
                SPBaseClass spBase = GetSPClass (connection, sClass.Class);
                if(spBase != null)
                {
                    spBase.Query = relatedQuery;
                    relatedQuery.WhereClause = SimplifyWhereCriteria (connection, relatedQuery, spBase, criterion.RelatedWhereCriteria);
                    relatedQuery.SelectClause.SelectedProperties = spBase.GetRelatedWhereProperties (criterion.RelatedClassSpecifier.RelatedClass) as List<IECProperty>;
                    Dictionary<string, XmlNode> response;
                    // LoadModifiers.None is used whatever the outer query asked for; only the
                    // instances and the raw response are needed to build the filter.
                    List<IECInstance> relatedInstances = EvaluateWhereCriteria (connection, relatedQuery, LoadModifiers.None, relatedQuery.WhereClause, out response);
                    if(relatedInstances.Count > 0)
                    {
                        // Based on the related instance collection, build a filter
                        relatedCriteria = spBase.GetExpressionsFromRelated (query, relatedInstances, queryForClass, criterion.RelatedClassSpecifier.RelationshipClass, response);
                    }
                }
                // Also reached when GetSPClass does not map the related class, because
                // relatedCriteria is still empty then. When GetExpressionsFromRelated returns
                // null, this step is skipped and null is returned, which makes
                // SimplifyWhereCriteria drop the criterion altogether.
                if(relatedCriteria != null && relatedCriteria.Count == 0)
                {
                    // Relationship didn't exist for any instances (or the related query returned no results, so
                    // add an expression that will filter out any instances.
                    IECProperty nonExistentProperty = sClass.Class[SPConstants.PROP_ID];
                    PropertyExpression expr = new PropertyExpression (RelationalOperator.EQ, nonExistentProperty, "-1");
                    relatedCriteria.Add (expr);
                }
            }
            return relatedCriteria;
        }

        /// <summary>
        /// Selects the related instances of the given instance and attaches them through relationship instances.
        /// </summary>
        /// <param name="primeResponse">If the classic web service URL is supported, this will have a list of properties/values for the primary
        /// instance to be used later, if we need to "walk around" the items.</param>
        private void SelectRelatedInstances(RepositoryConnection connection, ECQuery query, LoadModifiers loadModifiers, IECInstance instance, List<RelatedInstanceSelectCriteria> relatedInstanceCriteria, Dictionary<string, XmlNode> primeResponse)
        {
            // The helper is chosen from the primary instance's class and keeps this first query as
            // its Query; relatedQuery is then rebuilt for each select criterion below.
            ECQuery relatedQuery = new ECQuery (instance.ClassDefinition);
            SPBaseClass spBase = GetSPClass (connection, instance.ClassDefinition);
            if(spBase == null)
                return;
            spBase.Query = relatedQuery;
            List<IECInstance> relatedInstances;
            relatedInstances = new List<IECInstance>();
            // FUTURE: It should be possible to just iterate through the related selected instances here and not do build large
            // queries with separate relationship instances. Right now, the user sets up a query and expects related instances to
            // come back with specific relationship instances to link them properly.
            relatedInstances.Add (instance);
            // Counts relationship instances across all select criteria of this instance, which
            // keeps their ids distinct within it.
            int relCount = 0;

            IECInstance targetInstance = null;
            IECInstance sourceInstance = null;
            foreach(RelatedInstanceSelectCriteria sc in relatedInstanceCriteria)
            {
                if (instance.ClassDefinition.Name == "Document" &&
                   sc.RelatedClassSpecifier.RelationshipClass.Name == SPConstants.REL_CLASS_XPO_LIST_ITEM)
                    continue;   // don't need to select XPO items from an instance, because they are already owned by XPO parent
                relatedQuery = new ECQuery (sc.RelatedClassSpecifier.RelatedClass);
                WhereCriteria relatedWhere = spBase.GetExpressionsFromRelated (query, relatedInstances, sc.RelatedClassSpecifier.RelatedClass, sc.RelatedClassSpecifier.RelationshipClass, primeResponse);
                // With an empty criteria object the related class is fetched without any filter.
                if (relatedWhere == null)
                    relatedWhere = new WhereCriteria();             // always get related instances
                relatedQuery.WhereClause = relatedWhere;
                // The related query selects the properties requested in this select criterion, not
                // those of the outer query.
                relatedQuery.SelectClause.SelectAllProperties = sc.SelectAllProperties;
                relatedQuery.SelectClause.SelectedProperties = sc.SelectedProperties;
                // The direction decides which end the primary instance takes: Backward makes it
                // the target and each found instance the source; otherwise it is the source.
                // Example: forward direction, primary id "7", one related instance "42" and
                // relCount 0 give the relationship id "0_7_42".
                if (sc.RelatedClassSpecifier.RelatedDirection == RelatedInstanceDirection.Backward)
                    targetInstance = instance;
                else
                    sourceInstance = instance;
                Dictionary<string, XmlNode> response;
                IList<IECInstance> tempInstanceList = EvaluateWhereCriteria (connection, relatedQuery, loadModifiers, relatedWhere, out response);
                foreach (IECInstance tempInstance in tempInstanceList)
                {
                    if (sc.RelatedClassSpecifier.RelatedDirection == RelatedInstanceDirection.Backward)
                        sourceInstance = tempInstance;
                    else
                        targetInstance = tempInstance;
                    IECRelationshipInstance relInstance = new ECRelationshipInstance (sc.RelatedClassSpecifier.RelationshipClass);
                    relInstance.Source = sourceInstance;
                    relInstance.Target = targetInstance;
                    relInstance.InstanceId = relCount + "_" + sourceInstance.InstanceId + "_" + targetInstance.InstanceId;
                    // Relationships are attached to the primary instance itself, so they travel
                    // with it in the query results.
                    instance.GetRelationshipInstances().Add (relInstance);
                    relCount ++;
                }
            }
        }
        /// <summary>Helper used by SPPersistence.GetSchema(...) to retrieve and load the static schema catalog.</summary>
        /// <param name="connection">Repository connection to be used.</param>
        /// <param name="schemaFullName">The name of the schema to load.</param>
        /// <returns>The schema, cataloged in the non-dynamic schema name dictionary.</returns>
        private IECSchema LoadStaticSchema(RepositoryConnection connection, string schemaFullName)
        {
            // NOTE: Uses the <schema full name>.ecschema.xml file in the base directory of this plugin.
            String filepath = Path.GetDirectoryName (Bentley.General.FileUtilities.FilePathOfAssembly (Assembly.GetExecutingAssembly ()));
            filepath = Path.Combine (filepath, schemaFullName + ".ecschema.xml");
            // A missing file logs an error, asserts and returns null with nothing cached, so every
            // later GetSchema call tries the file again and a static schema request keeps yielding
            // null.
            if (false == File.Exists (filepath))
            {
                LoggerManager.LogErrorAndAssert (s_log, "SPPersistence could not load the schema " + filepath);
                return null;
            }
            // Traced against the connection's session, so the path of the loaded file shows up in
            // that session's log.
            LoggerManager.LogSessionMessage (s_log, connection.Session, SEVERITY.TRACE, "SPPersistence.GetSchema loading schema " + filepath);
            IECSchema schema = null;
            using (FileStream stream = File.Open (filepath, FileMode.Open, FileAccess.Read))
            {
                using (ECSchemaXmlStreamReader reader = new ECSchemaXmlStreamReader (stream))
                {
                    // The reader is given the persistence service's schema context for this
                    // connection before deserializing, the same context GetInstancePolicy uses to
                    // locate schemas.
                    reader.SchemaContext = PersistenceServiceFactory.GetService().GetSchemaContext(connection);
                    schema = reader.Deserialize ();
                    stream.Close ();
                }
            }
            // Caching happens only after a successful deserialize; an exception from the reader
            // propagates out of GetSchema with nothing stored.
            m_schemas[schemaFullName] = schema;
            return schema;
        }
        /// <summary>Helper used by <c>SPPersistence.GetSchema(...)</c> to load the dynamic schema catalog.</summary>
        /// <param name="connection">Repository Connection to be used</param>
        /// <param name="dynamicSchema">Reference to newly-created empty schema instance, to be updated by this function..</param>
        /// <param name="staticSchema">Provided statically-declared schema.</param>
        private void LoadDynamicSchema (RepositoryConnection connection, IECSchema dynamicSchema, IECSchema staticSchema)
        {
            // Without network credentials the repository is treated as closed and no web service
            // call is made.
            ICredentials creds = SharePointRepositoryProvider.GetNetworkCredentials (connection);
            if (null == creds)
            {
                throw ThrowingPolicy.Apply (new ClosedRepositoryException (connection.Session, connection.RepositoryIdentifier));
            }
            Lists wsList = new Lists ();                                      // Initialize the SharePoint lists web service.
            // The Lists web service is addressed under the site location held by the repository
            // identifier.
            wsList.Url = connection.RepositoryIdentifier.Location + "/_vti_bin/Lists.asmx";
            string credentialsHash = null;
            // The credential hash is optional; when the connection's extended data lacks it, null
            // goes to ApplySettings together with the credentials.
            if (connection.ExtendedData.ContainsKey (SPConstants.ECSESSION_CREDENTIALHASH))
                credentialsHash = connection.ExtendedData[SPConstants.ECSESSION_CREDENTIALHASH] as string;
            WebRequestConfiguration.ApplySettings (wsList, credentialsHash, creds);

            // List definitions come from a per-connection cache, while each library's field
            // definitions are fetched live with GetList, one call per library.
            ListCache listCache = ListCache.GetInstance (connection);
            XmlNode listDefs = listCache.Get ();
            IECClass docTypeDocument = staticSchema.GetClass ("Document");
            IECClass docTypeExt = staticSchema.GetClass("ExtendedListProperties");
            staticSchema.GetClass ("Folder");
            IECClass currencyTypeClass = staticSchema.GetClass(SPConstants.CA_SP_CURRENCY_TYPE);
            IECClass choiceTypeClass = staticSchema.GetClass(SPConstants.CA_SP_CHOICE_TYPE);
            foreach (XmlElement listDef in listDefs)
            {
                // Only an exact "1" counts; every other BaseType value, including an absent
                // attribute, skips the list.
                bool baseType = listDef.GetAttribute ("BaseType") == "1";
                if (false == baseType)
                    continue;           // NOTE: Types so far only for document libraries.
                // Get List for the "Fields"
                XmlNode listXml = wsList.GetList (listDef.GetAttribute ("Title"));
                // The class name uses the 36 characters after the first character of the list ID,
                // with hyphens turned into underscores, so an ID shorter than 37 characters makes
                // Substring throw. Each class derives from the static ExtendedListProperties
                // class.
                ECClass dynamicClass = new ECClass ("CustomColumns_" + listDef.GetAttribute ("ID").Substring(1, 36).Replace('-','_'), docTypeExt);
                // The list-definition custom attribute records the list's ID, Name and Title on
                // the dynamic class, and DirRef when the template URL yields one.
                IECInstance listDefInstance = staticSchema.GetClass(SPConstants.CA_SP_LISTDEF).CreateInstance();
                listDefInstance["ID"].StringValue = listDef.GetAttribute("ID");
                listDefInstance["Name"].StringValue = listDef.GetAttribute("Name");
                listDefInstance["Title"].StringValue = listDef.GetAttribute("Title");
                dynamicClass.SetCustomAttribute(listDefInstance);
                int index = -1;
                // Example: DocTemplateUrl "/Specs/Forms/template.doc" has "/Forms" at index 6, so
                // Substring(1, 5) gives DirRef "Specs". GetAttribute returns an empty string for
                // an absent attribute, so a missing URL, like one without "/Forms", leaves DirRef
                // unset.
                if(-1 != (index = listDef.GetAttribute("DocTemplateUrl").IndexOf("/Forms")))
                {
                    // Extract directory name from the template URL, which should be in the first part /<dir name>/Forms...
                    listDefInstance["DirRef"].StringValue = listDef.GetAttribute("DocTemplateUrl").Substring(1, index - 1);
                }

                // Loop through only the Fields iteself
                XmlNamespaceManager nsmgr = new XmlNamespaceManager (new NameTable ());
                // The prefix binds the SharePoint SOAP namespace so that XPath can reach the
                // namespaced Fields, Field, CHOICES and CHOICE elements.
                nsmgr.AddNamespace ("sps", "http://schemas.microsoft.com/sharepoint/soap/");
                XmlNodeList fieldList = listXml.SelectNodes ("sps:Fields/sps:Field", nsmgr);
                foreach (XmlElement fieldNode in fieldList)
                {
                    if (null != docTypeDocument[fieldNode.GetAttribute ("Name")])
                    {
                        // Don't add custom columns to documents that have the same name as already-defined document fields.
                        // This prevents conflicts in our understanding of properties.
                        continue;
                    }

                    // Only the exact value "TRUE" hides a column; "true" or an absent attribute
                    // keeps it.
                    if (true == (fieldNode.GetAttribute ("Hidden") == "TRUE"))
                    {
                        // Hidden custom columns are skipped. Users do not need to see, or alter,
                        // hidden columns.
                        continue;
                    }
                    IECType dataType = ECObjects.ECObjects.StringType;
                    IECInstance customAttribInstance = null;

                    // BEGIN switch statement
                    string isReadonly = fieldNode.GetAttribute ("ReadOnly");
                    string fieldType = fieldNode.GetAttribute ("Type");
                    // Boolean, DateTime and Number get matching EC primitives; every other type,
                    // known or not, is stored as a string, some with a custom attribute and some
                    // forced read-only.
                    switch (fieldType)
                    {
                        case "Boolean":
                            dataType = ECObjects.ECObjects.BooleanType;
                            break;
                        case "DateTime":
                            dataType = ECObjects.ECObjects.DateTimeType;
                            break;
                        case "Text":
                            dataType = ECObjects.ECObjects.StringType;
                            break;
                        case "Number":
                            // Example: Decimals "0" gives an integer property; Decimals "2", or no
                            // Decimals attribute (GetAttribute then returns ""), gives a double.
                            if (null != fieldNode.GetAttribute("Decimals") && fieldNode.GetAttribute("Decimals") == "0")
                                dataType = ECObjects.ECObjects.IntegerType;
                            else 
                                dataType = ECObjects.ECObjects.DoubleType;
                            break;
                        case "Currency":
                            // Format data type as a string, but add a custom attribute instance.
                            customAttribInstance = currencyTypeClass.CreateInstance();
                            // int.Parse throws when LCID is missing or not numeric, and that
                            // exception leaves LoadDynamicSchema and GetSchema. Currency columns
                            // are always read-only.
                            customAttribInstance["LCID"].IntValue = int.Parse(fieldNode.GetAttribute("LCID"));
                            dataType = ECObjects.ECObjects.StringType;
                            isReadonly = "True";
                            break;
                        case "Choice":
                            {
                                // Iterate through defined strings
                                customAttribInstance = choiceTypeClass.CreateInstance();
                                string fillInChoiceString = fieldNode.GetAttribute("FillInChoice");
                                // The default is true and only a non-empty value is parsed.
                                // bool.TryParse ignores case, so "TRUE" gives true and "FALSE"
                                // false, and it writes false on failure, so an unparsable value
                                // such as "yes" also gives false.
                                bool fillInChoiceBool = true;   // only "FALSE" should be the result for this to be false, not empty ""
                                if(false == string.IsNullOrEmpty (fillInChoiceString))
                                    bool.TryParse (fillInChoiceString, out fillInChoiceBool);
                                customAttribInstance["FillInChoice"].NativeValue = fillInChoiceBool;
                                // Each CHOICE element's text is appended to the Choices array in
                                // document order; a choice column without CHOICE elements gets an
                                // empty array.
                                XmlNodeList choiceChoices = fieldNode.SelectNodes("sps:CHOICES/sps:CHOICE", nsmgr);
                                IECArrayValue arrayValue = customAttribInstance["Choices"] as IECArrayValue;
                                foreach (XmlNode choiceNode in choiceChoices)
                                {
                                    IECPropertyValue pv = arrayValue.Add();
                                    pv.StringValue = choiceNode.InnerText;
                                }
                                dataType = ECObjects.ECObjects.StringType;
                                break;
                            }
                        case "Calculated":
                        case "Lookup":
                        case "MultiChoice":
                        case "Note":
                        case "URL":
                        case "User":
                            // map these types to string, but mark as readonly.
                            dataType = ECObjects.ECObjects.StringType;
                            isReadonly = "True";
                            break;
                        default:
                            // map all other types to string.
                            dataType = ECObjects.ECObjects.StringType;
                            break;
                    }
                    // END switch statement
                    ECProperty dynamicProp = new ECProperty (fieldNode.GetAttribute ("Name"), dataType);
                    if(null != customAttribInstance)
                        dynamicProp.SetCustomAttribute (customAttribInstance);
                    dynamicProp.DisplayLabel = fieldNode.GetAttribute ("DisplayName");
                    bool readOnly = false;
                    // bool.TryParse ignores case: the field's "TRUE" and the "True" forced for
                    // currency, calculated, lookup, multi-choice, note, URL and user columns give
                    // read-only; empty, absent or unparsable values give writable.
                    if (null != isReadonly && "" != isReadonly)
                    {
                        if (false == bool.TryParse (isReadonly, out readOnly))
                            readOnly = false;               // use false on parsing error
                    }
                    else
                    {
                        readOnly = false;                   // use false if not readOnly
                    }
                    dynamicProp.IsReadOnly = readOnly;
                    // The property is named by the field's internal Name and labelled with its
                    // DisplayName.
                    dynamicClass.Add (dynamicProp);
                }
                // Each processed library contributes one class, even when it has no visible custom
                // columns.
                dynamicSchema.AddClass (dynamicClass);
            }
        }

        /// <summary>
        /// Runs one instance's operations strictly in list order and always reports exactly one
        /// ExecutionResult through the controller unless a batch termination escapes. The first
        /// failure stops the remaining operations for this instance, reports that error and returns
        /// false; completion reports a plain result and returns true. Each type test ends in
        /// continue, so one handler runs per step, and i can jump ahead when an update consumes the
        /// ManageLockOperation after it.
        /// </summary>
        private bool ExecuteOperationSequenceOnInstance(RepositoryConnection connection, IECInstance instance, ChangeSet changeSet, string comments, 
                                                        IList<ECOperation> operationSequence, LoadModifiers loadModifiers, WriteModifiers writeModifiers,
                                                        BatchExecutionController<IECInstance> batchExecutionController, IExtendedParameters extendedParameters)
        {
            ExecutionError error = null;
            // Holds the instance id from just before the latest insert or insert-or-update, so the
            // success result can carry it.
            string originalInstanceId = null;
            for (int i = 0; i < operationSequence.Count; i++)
            {
                try
                {
                    ECOperation ecOperation = operationSequence[i];
                    if (ecOperation is ObtainLockOperation)
                    {
                        this.ExecuteObtainLockOperation(connection, instance, ecOperation as ObtainLockOperation);
                        continue;
                    }
                    
                    if (ecOperation is ExportBackingFileOperation)
                    {
                        this.ExecuteExportFileOperation (connection, instance, ecOperation as ExportBackingFileOperation);
                        continue;
                    }
                    
                    if (ecOperation is RetrieveBackingFileOperation)
                    {
                        this.ExecuteRetrieveBackingFileOperation(connection, instance, ecOperation as RetrieveBackingFileOperation);
                        continue;
                    }

                    if (ecOperation is RemoveBackingFileOperation)
                    {
                        this.ExecuteRemoveBackingFileOperation(connection, instance, ecOperation as RemoveBackingFileOperation);
                        continue;
                    }

                    // Insert-or-update is tested before the plain update and insert branches. It
                    // gets ref i because its update path may consume a following
                    // ManageLockOperation.
                    if (ecOperation is InsertOrUpdateOperation)
                    {
                        originalInstanceId = instance.InstanceId;
                        this.ExecuteInsertOrUpdateOperation(connection, instance, comments, changeSet, writeModifiers, 
                                                            ecOperation as InsertOrUpdateOperation, operationSequence, ref i, extendedParameters);
                        continue;
                    }

                    if (ecOperation is UpdateOperation)
                    {
                        // The lock follow-up is resolved before anything is written, so an update
                        // on a locked item without a ManageLockOperation right after it fails at
                        // once. Example: [Update, ManageLock, Refresh] at i = 0 sets i to 1 here,
                        // the loop then moves to 2, and the ManageLock is handled inside the
                        // update rather than as its own step.
                        ManageLockOperation postUpdateOperation = this.CheckManageLockAfterUpdate(connection, instance, operationSequence, ref i);
                        this.ExecuteUpdateOperation (connection, instance, comments, changeSet, writeModifiers,
                                                        ecOperation as UpdateOperation, postUpdateOperation, extendedParameters);
                        continue;
                    }
                    
                    if (ecOperation is ManageLockOperation)
                    {
                        this.ExecuteManageLockOperation (connection, instance, comments, ecOperation as ManageLockOperation);
                        continue;
                    }

                    if (ecOperation is InsertOperation)
                    {
                        originalInstanceId = instance.InstanceId;
                        this.ExecuteInsertOperation (connection, instance, comments, writeModifiers, ecOperation as InsertOperation);
                        continue;
                    }

                    if (ecOperation is DeleteOperation)
                    {
                        this.ExecuteDeleteOperation (connection, instance, ecOperation.IgnoreIfNotSupported);
                        continue;
                    }
                    
                    if (ecOperation is PurgeLocalBackingFileOperation)
                    {
                        this.ExecutePurgeLocalBackingFileOperation(connection, instance, ecOperation as PurgeLocalBackingFileOperation);
                        continue;
                    }
                    
                    if (ecOperation is RefreshInstanceOperation)
                    {
                        this.ExecuteRefreshInstanceOperation(connection, instance, loadModifiers, ecOperation as RefreshInstanceOperation);
                        continue;
                    }

                    // An operation type with no handler is an error unless IgnoreIfNotSupported is
                    // set, in which case it is skipped silently; the error is reported right after
                    // this step.
                    if (false == ecOperation.IgnoreIfNotSupported)
                    {
                        error = new ExecutionError (i, new OperationNotSupportedException ("The StartPoint Plugin does not support the operation " + ecOperation.GetType ().Name, operationSequence, i));
                    }
                }
                catch (BatchExecutionTerminatedException)
                {
                   // Termination, such as a cancelled file transfer, escapes to stop the whole
                   // batch, and no result is raised for this instance.
                   throw;
                }
                catch (NotSupportedException)
                {
                    // A NotSupportedException from any handler becomes an
                    // OperationNotSupportedException with an empty message for step i; the
                    // operation's IgnoreIfNotSupported flag is not consulted here.
                    OperationNotSupportedException ex = new OperationNotSupportedException ("", operationSequence, i);
                    error = new ExecutionError (i, ex);
                }
                catch (Exception ex)
                {
                    // Any other exception is wrapped as the error for step i and ends this
                    // instance's sequence.
                    error = new ExecutionError (i, ex);
                }
                if (null != error)
                {
                    batchExecutionController.RaiseExecutionResultAvailable(new ExecutionResult<IECInstance> (operationSequence, instance, error, SPConstants.PLUGINID));
                    return false;
                }
            }
            ExecutionResult<IECInstance> result = new ExecutionResult<IECInstance> (operationSequence, instance, SPConstants.PLUGINID);
            // The pre-insert id is attached through OriginalInstanceIdAccessor only when an insert
            // or insert-or-update ran.
            if (originalInstanceId != null)
            {
                NamedValueAccessor<OriginalInstanceIdAccessor, string>.SetIn (result, originalInstanceId);
            }

            batchExecutionController.RaiseExecutionResultAvailable(result);
            return true;
        }

        private void ExecuteDeleteOperation (RepositoryConnection connection, IECInstance instance, bool ignoreIfNotSupported)
        {
            // A class GetSPClass does not map makes the delete a silent no-op, and the dispatcher
            // still reports success.
            SPBaseClass spBase = GetSPClass (connection, instance.ClassDefinition);
            if(spBase == null)
                return;
            spBase.Instance = instance;
            spBase.Delete (connection, ignoreIfNotSupported);
        }
        
        private void ExecuteExportFileOperation (RepositoryConnection connection, IECInstance instance, ExportBackingFileOperation exportBackingFileOperation)
        {
            // Export is allowed only for the three file classes; for others IgnoreIfNotSupported
            // chooses between a quiet return and InvalidOperationException.
            if (instance.ClassDefinition.Name != "Document" && instance.ClassDefinition.Name != "Picture" && instance.ClassDefinition.Name != "TemplateFile")
            {
                if (exportBackingFileOperation.IgnoreIfNotSupported)
                    return;
                throw ThrowingPolicy.Apply (new InvalidOperationException ());
            }
            FileBackedDescriptor file = null;
            try
            {
                // When the instance has no file descriptor yet, an SPDocument helper fills one
                // from the server; this covers Picture and TemplateFile as well as Document.
                if (false == NamedValueAccessor<FileBackedDescriptor, FileBackedDescriptor>.IsContainedIn (instance.ExtendedData))
                {
                    SPDocument doc = new SPDocument ();
                    doc.Instance = instance;
                    doc.SetFileDescriptor (connection, true);
                }
                file = NamedValueAccessor<FileBackedDescriptor, FileBackedDescriptor>.GetFrom (instance.ExtendedData);
                // The current thread's hash code is the id that links the started, progress and
                // ended events of this transfer.
                int id = System.Threading.Thread.CurrentThread.GetHashCode ();
                TransferStartedEvent ev = new TransferStartedEvent(connection.Session, connection.RepositoryIdentifier.ECPluginID, Path.GetFileName(file.RelativePath), 0, id, 0);
                // A zero return from the synchronous listeners means cancel: a
                // BatchExecutionTerminatedException wrapping FileTransferCancelException is
                // thrown, which the dispatcher rethrows, ending the whole batch.
                if (ev.Trigger (false, EventHookManager.TriggerEventFlags.SynchronousEventsOnly) == 0)
                {
                     throw new BatchExecutionTerminatedException (null, new FileTransferCancelException ());
                }
                // A progress event with zero counts and empty text is raised once before the
                // transfer starts.
                TransferInProgressUpdateEvent ev2 = new TransferInProgressUpdateEvent (connection.Session, 0, 0 ,id, "");
                ev2.Trigger (false, EventHookManager.TriggerEventFlags.SynchronousEventsOnly);
                // The file is transferred to the path named by the export operation.
                SPFileResourceRetrievalController.TransferFile (connection, instance, exportBackingFileOperation.ExportPath);
            }
            finally
            {
                // The ended event fires in finally, so listeners get it after success,
                // cancellation or failure; the id is recomputed on the same thread and matches the
                // started event.
                int id = System.Threading.Thread.CurrentThread.GetHashCode ();
                TransferEndedEvent ev = new TransferEndedEvent (connection.Session, id, 0, null);
                ev.Trigger (false, EventHookManager.TriggerEventFlags.SynchronousEventsOnly);
            }
        }
        private void ExecuteInsertOperation(RepositoryConnection connection, IECInstance instance, string comments, WriteModifiers writeModifiers, InsertOperation insertOperation)
        {
            // Checked before any helper is created: a class without a schema throws
            // ClassHasNoSchema, and a schema that is not one of this repository's two throws
            // SchemaNotSupportedException naming the schema and the repository location. For a
            // dynamic-schema class this GetSchema call rebuilds the dynamic schema.
            if (instance.ClassDefinition.Schema == null)
                throw ThrowingPolicy.Apply (new ECObjects.ECObjectsException.ClassHasNoSchema (instance.ClassDefinition.Name));

            IECSchema schema = GetSchema (connection, instance.ClassDefinition.Schema.FullName);
            if (schema == null)
                throw ThrowingPolicy.Apply (new SchemaNotSupportedException (string.Format (CultureInfo.InvariantCulture, "The schema <{0}> does not exist in the repository <{1}>", new object[] { instance.ClassDefinition.Schema.FullName, connection.RepositoryIdentifier.Location })));

            SPBaseClass spBase = GetSPClass (connection, instance.ClassDefinition);
            if(spBase == null)
                return;

            // When the instance carries a file descriptor and the caller asked not to check in the
            // updated backing file, the class must be a file class or
            // ResourceNotSupportedException is thrown; without that flag nothing is checked.
            if(NamedValueAccessor<FileBackedDescriptor, FileBackedDescriptor>.IsContainedIn(instance) && ((writeModifiers & WriteModifiers.DoNotCheckinUpdatedBackingFile) == WriteModifiers.DoNotCheckinUpdatedBackingFile))
            {
                if(instance.ClassDefinition.Name != "Document" && instance.ClassDefinition.Name != "TemplateFile" && instance.ClassDefinition.Name != "Picture")
                    throw ThrowingPolicy.Apply (new ResourceNotSupportedException ());
            }

            // The same rule for folder descriptors and the folder-resource flag, limited to Folder
            // and List.
            if(NamedValueAccessor<FolderBackedDescriptor, FolderBackedDescriptor>.IsContainedIn(instance) && ((writeModifiers & WriteModifiers.DoNotCheckinUpdatedFolderResource) == WriteModifiers.DoNotCheckinUpdatedFolderResource))
            {
                if(instance.ClassDefinition.Name != "Folder" && instance.ClassDefinition.Name != "List")
                    throw ThrowingPolicy.Apply (new ResourceNotSupportedException ());
            }

            spBase.Instance = instance;
            spBase.Insert(connection, writeModifiers, comments, insertOperation);
        }
        private void ExecuteInsertOrUpdateOperation(RepositoryConnection connection, IECInstance instance, string comments, ChangeSet changeSet, WriteModifiers writeModifiers, InsertOrUpdateOperation insertOrUpdateOperation, 
                                        IList<ECOperation> operationSequence, ref int index, IExtendedParameters extendedParameters)
        {
            SPBaseClass spBase = GetSPClass (connection, instance.ClassDefinition);
            if(spBase == null)
                return;
            spBase.Instance = instance;
            // Exists asks the helper whether the item is already on the server; either way the new
            // operation copies IgnoreIfNotSupported and InsertOrUpdateRelatedInstances from the
            // insert-or-update.
            if (spBase.Exists(connection))
            {
                UpdateOperation updateOperation = new UpdateOperation();
                updateOperation.IgnoreIfNotSupported = insertOrUpdateOperation.IgnoreIfNotSupported;
                updateOperation.InsertOrUpdateRelatedInstances = insertOrUpdateOperation.InsertOrUpdateRelatedInstances;
                // The update path resolves the lock follow-up with the dispatcher's index, so a
                // consumed ManageLockOperation is skipped by the dispatcher; the insert path never
                // consumes one.
                this.ExecuteUpdateOperation (connection, instance, comments, changeSet, writeModifiers, updateOperation,
                    CheckManageLockAfterUpdate(connection, instance, operationSequence, ref index), extendedParameters);
            }
            else
            {
                InsertOperation insertOperation = new InsertOperation();
                insertOperation.IgnoreIfNotSupported = insertOrUpdateOperation.IgnoreIfNotSupported;
                insertOperation.InsertOrUpdateRelatedInstances = insertOrUpdateOperation.InsertOrUpdateRelatedInstances;
                this.ExecuteInsertOperation (connection, instance, comments, writeModifiers, insertOperation);
            }
        }

        private void ExecuteObtainLockOperation (RepositoryConnection connection, IECInstance instance, ObtainLockOperation obtainLockOperation)
        {
            SPBaseClass spBase = GetSPClass (connection, instance.ClassDefinition);
            if(spBase == null)
                return;
            spBase.Instance = instance;
            // IgnoreIfNotSupported is passed on so the helper decides what to do for a class it
            // cannot lock; a class GetSPClass does not map is a silent no-op.
            spBase.ObtainLock(connection, obtainLockOperation.IgnoreIfNotSupported);
        }

        /// <summary>
        /// Executes the ManageLockOperation. Manages locks based on parameters which indicate whether to obtain or release a lock
        /// and which set the LockDescriptor in the associated ExtendedData based upon the results of the operation.
        /// </summary>
        /// <param name="connection">Current RepositoryConnection being used.</param>
        /// <param name="instance">IECInstance on which to operate.</param>
        /// <param name="manageLockOperation">The ManageLockOperation to execute.</param>
        private void ExecuteManageLockOperation (RepositoryConnection connection, IECInstance instance, string comments, ManageLockOperation manageLockOperation)
        {
            SPBaseClass spBase = GetSPClass (connection, instance.ClassDefinition);
            if (spBase == null)
                return;
            spBase.Instance = instance;

            // The lock descriptor is written only after ManageLock returns without throwing:
            // ReleaseLock false passes true for both flags with the current user, ReleaseLock true
            // passes false for both.
            spBase.ManageLock (connection, manageLockOperation, comments);
            // FUTURE: Make this management more robust. Help the user to isolate what direction they are coming from, etc.
            NamedValueAccessor<LockDescriptor, LockDescriptor>.SetIn(instance, Utility.CreateLockDescriptor(!manageLockOperation.ReleaseLock, !manageLockOperation.ReleaseLock, Utility.GetCurrentUser(connection)));
        }

        private void ExecutePurgeLocalBackingFileOperation (RepositoryConnection connection, IECInstance instance,
            PurgeLocalBackingFileOperation purgeLocalBackingFileOperation)
        {
            // Non-file classes return silently whatever IgnoreIfNotSupported says, unlike export,
            // retrieve and remove.
            if (instance.ClassDefinition.Name != "Document" && instance.ClassDefinition.Name != "TemplateFile" && instance.ClassDefinition.Name != "Picture")
                return;
            if (false == NamedValueAccessor<FileBackedDescriptor, FileBackedDescriptor>.IsContainedIn (instance.ExtendedData))
            {
                SPDocument doc = new SPDocument ();
                doc.Instance = instance;
                doc.SetFileDescriptor (connection, true);
            }
            // The instance is removed from the connection's InstanceCache under its class name and
            // id before local files are touched.
            InstanceCache instanceCache = InstanceCache.GetInstance (connection);
            instanceCache.Remove (instance.ClassDefinition.Name, instance.InstanceId);
            FileResourceManager manager = new FileResourceManager(connection);
            // Each flag acts on its own: PurgeBackups runs first when requested, then
            // BackupLocalChanges when requested, and Purge always runs last.
            if (purgeLocalBackingFileOperation.PurgeBackups)
                manager.PurgeBackups(instance);
            if (purgeLocalBackingFileOperation.BackupLocalChanges)
                manager.BackupLocalChanges(instance);
            manager.Purge(instance);
            // Leave Extended Data.
        }
        /// <summary>
        /// NOTE: assumes called within a query statement, so it should avoid issuing a query for everything it returns.
        /// </summary>
        private void ExecuteRefreshInstanceOperation(RepositoryConnection connection, IECInstance instance, LoadModifiers loadModifiers, RefreshInstanceOperation refreshInstanceOperation)
        {
            if (m_fromQuery)        // NOTE: Don't refresh without a query. This prevents us from performing extra queries, and overlapping
                return;             //       web service calls, as the underlying response is containing within the retrieved instance object.

            // Every property value the instance currently holds is re-read: their access strings
            // form the select list of a query on the instance id, so the refresh fetches only
            // properties the instance already has.
            List<string> accessors = new List<string>();
            foreach(IECPropertyValue propertyValue in instance)
            {
                accessors.Add(propertyValue.AccessString);
            }
            {
                ECQuery query = QueryHelper.CreateQueryForInstanceId (instance);
                QueryHelper.SelectProperties (query, accessors);
                {
                    // A separate query with no extended parameters; it does not raise m_fromQuery,
                    // so refreshes requested during it are not affected by it.
                    using (QueryResults results = ExecuteQuery (connection, query, -1, loadModifiers, null))
                    {
                        // Zero matches, or more than one, throw InstanceDoesNotExistException.
                        if (results.Count != 1)
                            throw ThrowingPolicy.Apply (new InstanceDoesNotExistException());
                        // The fresh copy overwrites the id, selected extended data and each listed
                        // property of the instance in place.
                        CopyInstanceData (connection, instance, results[0], accessors, loadModifiers);
                    }
                }
            }
        }
        private void ExecuteRemoveBackingFileOperation (RepositoryConnection connection, IECInstance instance, RemoveBackingFileOperation removeBackingFileOperation)
        {
            // For non-file classes IgnoreIfNotSupported chooses between a quiet return and
            // InvalidOperationException.
            if (instance.ClassDefinition.Name != "Document" && instance.ClassDefinition.Name != "TemplateFile" && instance.ClassDefinition.Name != "Picture")
            {
                if (removeBackingFileOperation.IgnoreIfNotSupported)
                    return;
                throw ThrowingPolicy.Apply (new InvalidOperationException ());
            }
 
            // For the file classes this operation always fails with ResourceRequiredException;
            // their file is also declared required in the class policy.
            throw ThrowingPolicy.Apply (new ResourceRequiredException ());
        }

        private void ExecuteRetrieveBackingFileOperation (RepositoryConnection connection, IECInstance instance, RetrieveBackingFileOperation retrieveBackingFileOperation)
        {
            // Same class gate as export: only Document, Picture and TemplateFile.
            if (instance.ClassDefinition.Name != "Document" && instance.ClassDefinition.Name != "Picture" && instance.ClassDefinition.Name != "TemplateFile")
            {
                if (retrieveBackingFileOperation.IgnoreIfNotSupported)
                    return;
                throw ThrowingPolicy.Apply (new InvalidOperationException());
            }
            SPBaseClass spBase = GetSPClass (connection, instance.ClassDefinition);
            if(spBase == null)
                return;

            spBase.Instance = instance;
            if (false == NamedValueAccessor<FileBackedDescriptor, FileBackedDescriptor>.IsContainedIn (instance.ExtendedData))
            {
                // The descriptor is filled through the mapped helper here, not through a new
                // SPDocument as export and purge do.
                spBase.SetFileDescriptor (connection, true);
            }
            if (false == NamedValueAccessor<LockDescriptor, LockDescriptor>.IsContainedIn (instance.ExtendedData))
                GetLockDescriptor(connection, instance);     // NOTE: This allows us to know if the item
                                                                // is locked with the CheckedOut element.
            FileResourceManager manager = new FileResourceManager(connection);
            // The controller performs the retrieval with the file manager and the operation;
            // BaseClass gives it the helper that already holds this instance.
            SPFileResourceRetrievalController controller = new SPFileResourceRetrievalController(instance, manager, retrieveBackingFileOperation);
            controller.BaseClass = spBase;
            controller.Run();
        }

        private void ExecuteUpdateOperation(RepositoryConnection connection, IECInstance instance, string comments, ChangeSet changeSet, WriteModifiers writeModifiers, UpdateOperation updateOperation, 
                                ManageLockOperation manageLock, IExtendedParameters extendedParameters)
        {
            // The document-parent relationship is not updated directly; it is re-expressed as an
            // update of its source instance.
            if (instance.ClassDefinition.Name == SPConstants.REL_CLASS_DOCUMENT_PARENT)
            {
                this.ConvertUpdateRelationship(connection, instance, comments, changeSet, writeModifiers, updateOperation, manageLock, extendedParameters);
                return;
            }

            // Same backing-file and folder-resource rules as ExecuteInsertOperation.
            if(NamedValueAccessor<FileBackedDescriptor, FileBackedDescriptor>.IsContainedIn(instance) && ((writeModifiers & WriteModifiers.DoNotCheckinUpdatedBackingFile) == WriteModifiers.DoNotCheckinUpdatedBackingFile))
            {
                if(instance.ClassDefinition.Name != "Document" && instance.ClassDefinition.Name != "TemplateFile" && instance.ClassDefinition.Name != "Picture")
                    throw ThrowingPolicy.Apply (new ResourceNotSupportedException ());
            }

            if(NamedValueAccessor<FolderBackedDescriptor, FolderBackedDescriptor>.IsContainedIn(instance) && ((writeModifiers & WriteModifiers.DoNotCheckinUpdatedFolderResource) == WriteModifiers.DoNotCheckinUpdatedFolderResource))
            {
                if(instance.ClassDefinition.Name != "Folder" && instance.ClassDefinition.Name != "List")
                    throw ThrowingPolicy.Apply (new ResourceNotSupportedException ());
            }
            if(manageLock != null)
            {
                // A non-null manageLock comes from CheckManageLockAfterUpdate, which stores a
                // LockDescriptor on the instance first, so one is read here. If the user does not
                // hold the lock and the operation asks to run only when it does, the update is
                // skipped silently; if the user does not hold it and the item is checked out,
                // LockRequiredException names the owners; otherwise the update runs together with
                // the lock operation.
                LockDescriptor descriptor = NamedValueAccessor<LockDescriptor, LockDescriptor>.GetFrom(instance.ExtendedData);
                if(false == descriptor.ActiveUserHoldsLock && manageLock.OnlyExecuteIfLockHeld == true)
                    return;
                else if(false == descriptor.ActiveUserHoldsLock && descriptor.CurrentState == LockState.Checkedout)
                    throw ThrowingPolicy.Apply (new LockRequiredException(string.Format(Resources.LocalizedStrings.GetString("AlreadyCheckedOutError", connection.Session.Culture),"", descriptor.LockOwners)));
                SPBaseClass spBase = GetSPClass (connection, instance.ClassDefinition);
                if(spBase == null)
                    return;

                spBase.Instance = instance;
                spBase.ForClass = instance.ClassDefinition;
                spBase.Update(connection, changeSet, writeModifiers, comments, updateOperation, manageLock, extendedParameters);

                // After the update the descriptor shows whether the lock was kept or released,
                // using the same flag rule as ExecuteManageLockOperation.
                NamedValueAccessor<LockDescriptor, LockDescriptor>.SetIn(instance, Utility.CreateLockDescriptor(!manageLock.ReleaseLock, !manageLock.ReleaseLock, Utility.GetCurrentUser(connection)));
            }
            else
            {
                SPBaseClass spBase = GetSPClass (connection, instance.ClassDefinition);
                if(spBase == null)
                    return;

                spBase.Instance = instance;
                // Without a lock operation the update runs with a null lock argument and the lock
                // descriptor is left untouched.
                spBase.Update(connection, changeSet, writeModifiers, comments, updateOperation, null, extendedParameters);
            }
        }

        private void ConvertUpdateRelationship(RepositoryConnection connection, IECInstance instance, string comments, ChangeSet changeSet, WriteModifiers writeModifiers, UpdateOperation updateOperation, 
                ManageLockOperation manageLock, IExtendedParameters extendedParameters)
        {
            // A new instance of the source's class is created with the source's id and only this
            // relationship attached; no property values of the source are copied. It then goes
            // through ExecuteUpdateOperation with the same change set, flags and lock operation.
            IECRelationshipInstance relInstance = instance as IECRelationshipInstance;
            IECInstance newInstance = relInstance.Source.ClassDefinition.CreateInstance();
            newInstance.InstanceId = relInstance.Source.InstanceId;
            newInstance.GetRelationshipInstances().Add (relInstance);
            this.ExecuteUpdateOperation (connection, newInstance, comments, changeSet, writeModifiers, updateOperation, manageLock, extendedParameters);
        }

        /// <summary>
        /// Decides whether an update must be paired with the ManageLockOperation that follows it.
        /// The lock state comes from extended data, or for Document from the server through
        /// FileOperationHelper.IsLocked; any other class without a descriptor returns null and the
        /// following operation runs as its own step. With a descriptor, it is stored on the
        /// instance, the next operation must be a ManageLockOperation (otherwise
        /// InvalidOperationSequenceException, also when the update is last), and index is moved
        /// onto it.
        /// </summary>
        private ManageLockOperation CheckManageLockAfterUpdate (RepositoryConnection connection, IECInstance instance, IList<ECOperation> operationSequence, ref int index)
        {
            ManageLockOperation postUpdateOperation = null;
            LockDescriptor descriptor = null;
            if (NamedValueAccessor<LockDescriptor, LockDescriptor>.IsContainedIn(instance.ExtendedData))
            {
                descriptor = NamedValueAccessor<LockDescriptor, LockDescriptor>.GetFrom(instance.ExtendedData);
            }
            else if (instance.ClassDefinition.Name == "Document")
            {
                FileOperationHelper.IsLocked (connection, instance, out descriptor);
            }
            if(descriptor != null)      // NOTE: Don't need extendedData container here, as the descriptor is an object in the instance class - i.e. the Document
            {
                NamedValueAccessor<LockDescriptor, LockDescriptor>.SetIn(instance, descriptor);
                // This change-set execution (post-checkin) would take the lock off the newly-checked-in item. Don't let that happen.
                if (index == operationSequence.Count - 1)
                    throw ThrowingPolicy.Apply (new InvalidOperationSequenceException ("UpdateOperation not followed by ManageLockOperation", operationSequence));
                if (false == (operationSequence[index + 1] is ManageLockOperation))
                    throw ThrowingPolicy.Apply (new InvalidOperationSequenceException ("UpdateOperation not followed by ManageLockOperation", operationSequence));
                index = index + 1;      // the next operation must be a a ManageLockOperation, so move forward
                postUpdateOperation = operationSequence[index] as ManageLockOperation;
            }
            return postUpdateOperation;
        }

        /// <summary>
        /// Maps an EC class to a fresh helper, so helper state such as Instance and Query never
        /// carries over between calls. Exact names are tested first, classes derived from the
        /// static List class also get SPList, and Picture shares SPDocument with Document. Any
        /// other class gets null, which callers treat as skip or no-op. The helper's ForClass is
        /// the class passed in, not its base.
        /// </summary>
        private SPBaseClass GetSPClass(RepositoryConnection connection, IECClass forClass)
        {
            string schemaName = ECObjects.ECObjects.FormatFullSchemaName (SPConstants.SCHEMA_NAME, SPConstants.SCHEMA_MAJOR_VERSION, SPConstants.SCHEMA_MINOR_VERSION);
            // The static schema, cached after its first load, is needed for the List derivation
            // test.
            IECSchema schema = GetSchema (connection, schemaName);
            SPBaseClass spClass = null;
            if (forClass.Name == "Web")
            {
                spClass = new SPWeb();
            }
            else if (forClass.Name == "User")
            {
                spClass = new SPUser();
            }
            else if (forClass.Name == "List")
            {
                spClass = new SPList ();
            }
            else if(forClass.Is(schema.GetClass("List")))
            {
                spClass = new SPList();
            }
            else if (forClass.Name == "Folder")
            {
                spClass = new SPFolder ();
            }
            else if (forClass.Name == "View")
            {
                spClass = new SPView ();
            }
            else if (forClass.Name == "TitleBlockField")
            {
                spClass = new SPTitleBlockItem ();
            }
            else if (forClass.Name == "Document")
            {
                    spClass = new SPDocument ();
            }
            else if(forClass.Name == "Picture")
            {
                spClass = new SPDocument ();
            }
            else if (forClass.Name == "TemplateFile")
            {
                spClass = new SPTemplateFile();
            }
            if (spClass != null)
                spClass.ForClass = forClass;
            return spClass;
        }
        
        /// <summary>
        /// Copies a freshly queried instance's data onto an existing instance: the id first, then
        /// selected extended-data entries according to the load modifiers, then each listed
        /// property.
        /// </summary>
        private void CopyInstanceData(RepositoryConnection connection, IECInstance targetInstance, IECInstance sourceInstance, IEnumerable<string> propertyAccessors, LoadModifiers loadModifiers)
        {
            targetInstance.InstanceId = sourceInstance.InstanceId;
            // Do Extended Data first.
            foreach (KeyValuePair<string, Object> pair in sourceInstance.ExtendedData as IReadAndRemoveNamedValues<Object>)
            {
                // A file descriptor is copied only when ExportBackingFiles is set and the local
                // file exists, as a new descriptor with the same plug-in id, path and update time.
                // When the file is missing, a descriptor already on the target is removed. Without
                // the flag the target's descriptor is left as it was.
                if (pair.Value is FileBackedDescriptor)
                {
                    if ((loadModifiers & LoadModifiers.ExportBackingFiles) > 0)
                    {
                        FileResourceManager manager = new FileResourceManager (connection);
                        string file = manager.GetFileLocation (sourceInstance);
                        if (File.Exists (file))
                        {
                            FileBackedDescriptor sourceValue = pair.Value as FileBackedDescriptor;
                            FileBackedDescriptor targetValue = new FileBackedDescriptor(sourceValue.PluginID, sourceValue.RelativePath, sourceValue.LastUpdateTime);
                            NamedValueAccessor<FileBackedDescriptor, FileBackedDescriptor>.SetIn(targetInstance, targetValue);
                        }
                        else
                        {
                            if (NamedValueAccessor<FileBackedDescriptor, FileBackedDescriptor>.IsContainedIn(targetInstance.ExtendedData))
                                NamedValueAccessor<FileBackedDescriptor, FileBackedDescriptor>.RemoveFrom(targetInstance);
                        }
                    }
                }
                else if (pair.Value is FolderBackedDescriptor)
                {
                    // Folder descriptors follow the same rule with ExportFolderResources and the
                    // local folder's existence; the copy keeps only the relative path.
                    if ((loadModifiers & LoadModifiers.ExportFolderResources) > 0)
                    {
                        FolderBackedDescriptor sourceValue = pair.Value as FolderBackedDescriptor;
                        FolderResourceManager manager = new FolderResourceManager (connection);
                        string folder = manager.GetFolderLocation (sourceInstance);
                        if (Directory.Exists (folder))
                        {
                            FolderBackedDescriptor targetValue = new FolderBackedDescriptor(sourceValue.RelativePath);
                            NamedValueAccessor<FolderBackedDescriptor, FolderBackedDescriptor>.SetIn(targetInstance, targetValue);
                        }
                        else
                        {
                            if (NamedValueAccessor<FolderBackedDescriptor, FolderBackedDescriptor>.IsContainedIn(targetInstance.ExtendedData))
                                NamedValueAccessor<FolderBackedDescriptor, FolderBackedDescriptor>.RemoveFrom(targetInstance);
                        }
                    }
                }
                else if (pair.Value is LockDescriptor)
                {
                    // Lock descriptors are copied only with LoadFileAndFolderResourceAccessKeys;
                    // moniker descriptors are always copied, and any other extended-data value is
                    // ignored. Both are stored under their original key.
                    if ((loadModifiers & LoadModifiers.LoadFileAndFolderResourceAccessKeys) > 0)
                    {
                        targetInstance.ExtendedDataValueSetter[pair.Key] = pair.Value;
                    }
                }
                else if (pair.Value is MonikerDescriptor)
                {
                    targetInstance.ExtendedDataValueSetter[pair.Key] = pair.Value;
                }
            }
            // Now do PropertyValues
            foreach (string accessor in propertyAccessors)
            {
                // Only the listed accessors are copied; properties absent from the list keep their
                // current values.
                CopyPropertyValue (accessor, sourceInstance, targetInstance);
            }

        }

        /// <summary>
        /// Copies one value by access string. Missing in the source removes it from the target,
        /// null sets the target to null, a primitive replaces the target's native value, arrays
        /// recurse per element and structs recurse per member.
        /// </summary>
        private void CopyPropertyValue (string accessor, IECInstance fromInstance, IECInstance toInstance)
        {
            IECPropertyValue fromValue = fromInstance.GetPropertyValue (accessor);
            if (null == fromValue)
            {
                IECPropertyValue toValue = toInstance.GetPropertyValue (accessor);
                if (null != toValue)
                    toInstance.RemoveValue (toValue);
                return;
            }
            if (fromValue.IsNull)
            {
                toInstance[accessor].SetToNull();
                return;
            }
            if (fromValue.IsPrimitive)
            {
                // The target value is nulled before the assignment, so it only ever ends up with
                // the source's native value.
                IECPropertyValue pv = toInstance.GetPropertyValue(accessor);
                if(pv != null)
                    pv.SetToNull();
                toInstance[accessor].NativeValue = fromValue.NativeValue;
                return;
            }
            if (fromValue.IsArray)
            {
                IECArrayValue aValue = (IECArrayValue)fromValue;
                // Example: accessor "Tags" with two elements recurses on "Tags[0]" and "Tags[1]",
                // each of which then takes the primitive branch.
                for (int i = 0; i < aValue.Count; i++)
                {
                    CopyPropertyValue (accessor + "[" + i + "]", fromInstance, toInstance);
                }
                return;
            }
            if (fromValue.IsStruct)
            {
                IECStructValue sValue = (IECStructValue)fromValue;
                // Each member is copied through its own access string, so nested structs and
                // arrays recurse further.
                foreach (IECPropertyValue ipv in sValue)
                {
                    CopyPropertyValue (ipv.AccessString, fromInstance, toInstance);
                }
            }
        }

        /// <summary>
        /// Asks the server for the lock state, stores whatever IsLocked returns on the instance and
        /// returns it.
        /// </summary>
        private LockDescriptor GetLockDescriptor(RepositoryConnection connection, IECInstance instance)
        {
            LockDescriptor descriptor;
            FileOperationHelper.IsLocked (connection, instance, out descriptor);
            NamedValueAccessor<LockDescriptor, LockDescriptor>.SetIn(instance, descriptor);
            return descriptor;
        }
    }
}
