/*
 * Manages folder items in a SharePoint-backed repository: it checks whether a folder exists,
 * creates folders, deletes them, and builds criteria for following relationships to related items.
 * Exists and Delete first make sure the instance carries a FolderBackedDescriptor, fetching it
 * through SetFolderDescriptor from the colon-separated instance id. Insert builds the server path
 * and hands creation to a plain SPListItem. UpdateInstance then queries the new folder back by
 * moniker to take its server id and descriptor, creates the matching local working directory and
 * pushes writable property values. When requested, related Document instances are inserted after
 * the folder itself.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.IO;
using System.Xml;
using System.Text;
using Bentley.ECSystem.Repository;
using Bentley.EC.Persistence.FileSystemResource;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Persistence.Operations;
using Bentley.ECObjects.XML;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.Logging;
using Bentley.ECSystem;
using Bentley.Exceptions;
using Microsoft.Win32;
using Resources = Bentley.ECOM.SharePointPlugin.Resources;
using Bentley.FrontPageRPC;

namespace Bentley.ECOM.SharePointPlugin
{
    using FrontPageRPC = Bentley.FrontPageRPC.FrontPageRPC;
    class SPFolder : SPListItem
    {
        /// <summary>
        /// Passes FOLDER so the shared SPListItem logic treats this item as a folder rather than a
        /// document.
        /// </summary>
        internal SPFolder()
            : base (FSObjectType.FOLDER)
        {
        }

        internal override bool Exists(RepositoryConnection connection)
        {
            // A missing descriptor is looked up first; any failure during that lookup is reported
            // as "does not exist" instead of being thrown.
            if (!FolderBackedDescriptor.IsContainedIn(Instance.ExtendedData))
            {
                try
                {
                    SetFolderDescriptor(connection);
                }
                catch
                {
                    return false;
                }
            }
            String relativePath = FolderBackedDescriptor.GetFrom(Instance.ExtendedData).RelativePath;
            String name = Path.GetFileName (relativePath);
            String parentDir;
            // The parent path comes from the folder-parent relationship; the parent directory
            // output is not needed here.
            String pathName = GetDestinationPath(connection, SPConstants.REL_CLASS_FOLDER_PARENT, out parentDir);
            FrontPageRPC fprpc = GetFrontPageRPCHandler(connection);
            // Asks the server for metadata on parent path + "/" + folder name; a result without
            // vti_etag is treated as a folder that is not there.
            Dictionary<String, DocumentProperty> mdc = fprpc.GetDocumentMetaInfo(connection.RepositoryIdentifier.Location, pathName + "/" + name);
            if (!mdc.ContainsKey("vti_etag"))
            {
                return false;
            }

            String etag = mdc["vti_etag"].PropertyValue as string;
            // The instance id is the etag with commas turned into colons, so "a,b" becomes "a:b".
            Instance.InstanceId = etag.Replace(',', ':');
            return true;
        }

        internal override List<IECInstance> GetItems(RepositoryConnection connection, WhereCriteria whereCriteria, LoadModifiers loadModifiers)
        {
            return base.GetItems(connection, whereCriteria, loadModifiers);
        }

        /// <summary>
        /// Maps the relationship to a property pair: for parent relationships the folder's
        /// FileDirRef must equal the related item's FileRef, and for the editor relationship Name
        /// must equal Editor. Any other relationship yields empty criteria.
        /// </summary>
        internal override WhereCriteria GetExpressionsFromRelated(ECQuery query, List<IECInstance> results, IECClass forClass,
            IECRelationshipClass relationshipClass, Dictionary<string, XmlNode> response)
        {
            WhereCriteria newExpr = new WhereCriteria();
            string localPropertyName = null;
            string relatedPropertyName = null;
            if (relationshipClass.Name == SPConstants.REL_CLASS_DOCUMENT_PARENT || relationshipClass.Name == SPConstants.REL_CLASS_FOLDER_PARENT)
            {
                localPropertyName = SPConstants.PROP_FILE_DIR_REF;
                relatedPropertyName = SPConstants.PROP_FILE_REF;
            }
            else if (relationshipClass.Name == SPConstants.REL_CLASS_FOLDER_EDITOR)
            {
                localPropertyName = SPConstants.PROP_NAME;
                relatedPropertyName = SPConstants.PROP_EDITOR;
            }
            else
            {
                return newExpr;
            }

            IECProperty prop = forClass[localPropertyName];
            foreach (IECInstance instance in results)
            {
                PropertyExpression propExpr;
                if (instance.GetPropertyValue(relatedPropertyName) != null)
                {
                    // Uses the related instance's own value when it has one, otherwise the raw
                    // value from the response keyed by that instance's id.
                    propExpr = new PropertyExpression(RelationalOperator.EQ, prop, instance[relatedPropertyName]);
                }
                else 
                {
                    propExpr = new PropertyExpression(RelationalOperator.EQ, prop, 
                        GetValueFromResponse(response, instance.InstanceId, relatedPropertyName, false));
                }
                newExpr.Add(propExpr);
                // Every expression after the first is joined with OR, so three results give E1 OR
                // E2 OR E3.
                if (newExpr.Count > 1)
                    newExpr.SetLogicalOperatorBefore(newExpr.Count - 1, LogicalOperator.OR);
            }

            return newExpr;
        }

        internal override void Insert(RepositoryConnection connection, WriteModifiers writeModifiers,
                String comments, InsertOperation insertOperation)
        {
            QueryPerfCounter timer = null;
            if (Logger.Instance.isSeverityEnabled(SEVERITY.SEVERITY_TRACE))
            {
                Logger.Instance.trace("ENTER: SPFolder.Insert");
                timer = new QueryPerfCounter();
                timer.Start();
            }

            try
            {
                // Insert works only on the resource, so callers must set
                // OperateOnResourceDeprecated or get ResourceRequiredException.
                if ((writeModifiers & WriteModifiers.OperateOnResourceDeprecated) != WriteModifiers.OperateOnResourceDeprecated)
                    throw ThrowingPolicy.Apply(new ResourceRequiredException());

                // The descriptor must already be present because its file name is the last
                // fallback for the new folder's name.
                if (!FolderBackedDescriptor.IsContainedIn(Instance.ExtendedData))
                    throw ThrowingPolicy.Apply(new FolderBackedDescriptorMissingException());
                String relativePath = FolderBackedDescriptor.GetFrom(Instance.ExtendedData).RelativePath;
                String name = Path.GetFileName(relativePath);

                String parentDirStr;
                String pathname = GetDestinationPath(connection, SPConstants.REL_CLASS_FOLDER_PARENT, out parentDirStr);

                if (pathname != null)
                {
                    // Name precedence is Title, then FileLeafRef, then the descriptor's file name;
                    // parent "Docs" with Title "Plans" gives "Docs/Plans".
                    if (Instance.GetPropertyValue(SPConstants.PROP_TITLE) != null)
                    {
                        pathname = pathname + "/" + Instance[SPConstants.PROP_TITLE].StringValue;
                    }
                    else if (Instance.GetPropertyValue(SPConstants.PROP_FILE_LEAF_REF) != null)
                    {
                        pathname = pathname + "/" + Instance[SPConstants.PROP_FILE_LEAF_REF].StringValue;
                    }
                    else
                    {
                        pathname = pathname + "/" + name;
                    }                    
                }
                else
                {
                    // A null destination means no parent location could be resolved, so the folder
                    // has nowhere to go.
                    throw ThrowingPolicy.Apply(new ResourceRequiredException(Resources.LocalizedStrings.GetString("FolderLocationNotSpecified")));
                }
            
                // The throwaway instance carries only the full FileRef (repository location + "/"
                // + path) and the folder object type, which is what SPListItem.Insert needs to
                // create it.
                IECInstance relatedInstance = Instance.ClassDefinition.CreateInstance();
                relatedInstance[SPConstants.PROP_FILE_REF].StringValue = connection.RepositoryIdentifier.Location + "/" + pathname;                
                relatedInstance[SPConstants.PROP_OBJECT_TYPE].IntValue = (int)FSObjectType.FOLDER;

                SPListItem targetInstance = new SPListItem(FSObjectType.FOLDER);
                targetInstance.Instance = relatedInstance;
                
                targetInstance.Insert(connection, writeModifiers, parentDirStr, comments, insertOperation);

                // Update the instance based on the response
                UpdateInstance(connection, connection.RepositoryIdentifier.Location + "/" + pathname);

                // Related items are inserted only after the folder exists on the server; relations
                // whose class is not "Document" are skipped.
                if (insertOperation.InsertOrUpdateRelatedInstances)
                {
                    List<IECInstance> relatedFiles = Instance.GetRelationshipInstances().GetRelatedInstances();
                    foreach (IECInstance relatedDoc in relatedFiles)
                    {
                        if (relatedDoc.ClassDefinition.Name == "Document")
                        {
                            SPDocument doc = new SPDocument();
                            doc.Instance = relatedDoc;
                            doc.Insert(connection, writeModifiers, comments, insertOperation);
                        }
                    }
                }                
            }
            finally
            {
                // The timer exists only when trace logging was on; the finally block logs the exit
                // even when Insert throws.
                if (timer != null)
                {
                    timer.Stop();
                    Logger.Instance.trace("PERF: Insert() execution time = " + timer.Duration());
                }
                Logger.Instance.trace("EXIT: SPFolder.Insert");
            }
        }

        internal override void Delete(RepositoryConnection connection, bool ignoreIfNotSupported)
        {
            // Unlike Exists, a failed descriptor lookup here propagates to the caller instead of
            // being swallowed.
            if (!FolderBackedDescriptor.IsContainedIn(Instance.ExtendedData))
            {
                SetFolderDescriptor(connection);
            }
            base.Delete(connection, ignoreIfNotSupported);
        }

        /// <summary>
        /// Requires the moniker query to return exactly one folder; zero or several matches throw
        /// InstanceDoesNotExistException.
        /// </summary>
        private void UpdateInstance(RepositoryConnection connection, string moniker)
        {
            IECSchema schema = Instance.ClassDefinition.Schema;            
            ECQuery query = QueryHelper.CreateQuery(schema, new String[] { Instance.ClassDefinition.Name });
            query.WhereClause.Add(new MonikerExpression(new String[] { moniker }));
            query.SelectClause.SelectAllProperties = true;            
            SPFolder idReqForClass = new SPFolder();
            idReqForClass.ForClass = Instance.ClassDefinition;
            idReqForClass.Query = query;
            List<IECInstance> items = idReqForClass.GetItems(connection, query.WhereClause, LoadModifiers.GetResourceProperties);
            
            if (items.Count != 1)
            {
                throw ThrowingPolicy.Apply(new InstanceDoesNotExistException());
            }

            // Copies the server-assigned id and descriptor onto this instance so later operations
            // address the created folder.
            Instance.InstanceId = items[0].InstanceId;
            FolderBackedDescriptor descriptor = FolderBackedDescriptor.GetFrom(items[0].ExtendedData);
            FolderBackedDescriptor.SetIn(Instance, descriptor);

            // Create the destination directory right here
            FileResourceManager fileResMgr = new FileResourceManager(connection);
            string dir = Path.Combine(fileResMgr.WorkingDirectory, descriptor.RelativePath);
            // Mirrors the folder under the file resource manager's working directory, creating it
            // only when it is absent.
            if (!Directory.Exists(dir))
            {
                Directory.CreateDirectory(dir);
            }

            // Only writable, non-null values are sent back; if there are none, UpdateProperties is
            // not called.
            List<IECPropertyValue> properties = new List<IECPropertyValue>();
            foreach (IECPropertyValue propertyValue in Instance)
            {
                if (!propertyValue.IsReadOnly && !propertyValue.IsNull)
                {
                    properties.Add(propertyValue);
                }
            }

            if (properties.Count > 0)
                UpdateProperties(connection, properties.GetEnumerator());
        }


        /// <summary>
        /// Splits the instance id on ':'. The first segment goes to GetItems and the second is
        /// matched against the ID property, so "X:5" queries with "X" and ID = "5".
        /// </summary>
        internal void SetFolderDescriptor(RepositoryConnection connection)
        {            
            IECSchema schema = Instance.ClassDefinition.Schema;
            ECQuery query = QueryHelper.CreateQuery(schema, new String[] { Instance.ClassDefinition.Name });
            SPFolder idReq = new SPFolder();
            idReq.ForClass = Instance.ClassDefinition;
            String[] split = Instance.InstanceId.Split(':');
            QueryHelper.WherePropertyExpressions(query, SPConstants.PROP_ID, RelationalOperator.EQ, split [1]);
            QueryHelper.SelectProperties(query, SPConstants.PROP_SERVER_URL);            
            idReq.Query = query;
            List<IECInstance> items = idReq.GetItems(split[0], FSObjectType.FOLDER, connection, query.WhereClause, LoadModifiers.GetResourceProperties);
            // No match throws InstanceDoesNotExistException, and a match without a folder
            // descriptor throws ResourceNotExistException.
            if (items == null || items.Count == 0)
            {
                throw ThrowingPolicy.Apply(new InstanceDoesNotExistException());
            }
            if (!FolderBackedDescriptor.IsContainedIn(items[0].ExtendedData))
            {
                throw ThrowingPolicy.Apply(new ResourceNotExistException());
            }

            FolderBackedDescriptor.SetIn(Instance, FolderBackedDescriptor.GetFrom(items[0].ExtendedData));
        }        
    }
}
