/*
 * Lists template files by reading folder contents through SPSiteData and resolves their file
 * descriptors. If the query's extended data carries a document-library directory list, only those
 * directories are read. That list is written by the instance-id and moniker translators, which
 * turn each key into a Url equality test. Otherwise every list in the cached list node is walked
 * recursively. SetFileDescriptor runs a query of its own to fill in the descriptor and Modified
 * value when they are missing or a refresh is requested.
 */
using System;
using System.Collections.Generic;
using Bentley.ECSystem.Repository;
using Bentley.EC.Persistence.Query;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.EC.Persistence;
using Bentley.Exceptions;
using Bentley.EC.Persistence.Operations;
using System.IO;
using Bentley.ECSystem;
using System.Xml;
using Bentley.Logging;

namespace Bentley.ECOM.SharePointPlugin
{
    class SPTemplateFile : SPBaseClass
    {
        internal override List<IECInstance> GetItems(RepositoryConnection connection, WhereCriteria whereCriteria, LoadModifiers loadModifiers)
        {
            List<IECInstance> instances = new List<IECInstance>();
            SPSiteData siteData = new SPSiteData(connection);

            // Set by GetPropertyExpressionFromInstanceId or GetPropertyExpressionFromMoniker, this
            // narrows reading to the parent directories of the requested files.
            if (Query.ExtendedData.ContainsKey(SPConstants.EXT_DATA_DOCLIB_LIST))
            {
                List<string> lists = Query.ExtendedData[SPConstants.EXT_DATA_DOCLIB_LIST] as List<string>;
                foreach (string list in lists)
                {
                    instances.AddRange(siteData.GetFolderContents(connection, list, loadModifiers));
                }
            }
            else
            {
                ListCache imageCache = ListCache.GetInstance(connection);
                XmlNode cachedDocNode = imageCache.Get();
                foreach (XmlElement listElement in cachedDocNode)
                {
                    // Takes the directory of the list's default view and strips the web URL prefix
                    // plus one separator to get a path relative to the web.
                    string dir = listElement.GetAttribute("DefaultViewUrl");
                    dir = Path.GetDirectoryName(dir);
                    string remove = listElement.GetAttribute("WebFullUrl");
                    dir = dir.Substring(remove.Length + 1);
                    // A trailing "\Forms" is dropped so the library root is read: "Lib\Forms" has
                    // IndexOf 3 and Length - 6 = 3, giving "Lib". Only the first occurrence is
                    // checked.
                    if (dir.IndexOf("\\Forms") == dir.Length - 6)
                        dir = Path.GetDirectoryName(dir);
                    List<IECInstance> list = GetPathContents(siteData, connection, dir, loadModifiers);
                    instances.AddRange(list);
                }
            }

            // When lock properties are requested, each instance is marked with an unlocked
            // LockState.None descriptor.
            if ((loadModifiers & LoadModifiers.GetLockProperties) > 0)
            {
                LockDescriptor descriptor = new LockDescriptor(LockState.None, false, false, null);
                foreach (IECInstance instance in instances)
                {
                    LockDescriptor.SetIn(instance, descriptor);
                }
            }

            return instances;
        }

        /// <summary>
        /// Each id becomes Url = id, joined with OR, and each distinct parent directory is recorded
        /// once; ids "Lib/a.dot" and "Lib/b.dot" give two expressions and the single directory
        /// "Lib".
        /// </summary>
        internal override WhereCriteria GetPropertyExpressionFromInstanceId(ECInstanceIdExpression instanceIdExpr)
        {
            IECProperty urlProp = ForClass["Url"];
            WhereCriteria newExpr = new WhereCriteria();
            List<string> dirList = new List<string>();

            foreach (string instanceId in instanceIdExpr.InstanceIdSet)
            {
                if (!dirList.Contains(Path.GetDirectoryName(instanceId)))
                    dirList.Add(Path.GetDirectoryName(instanceId));
                PropertyExpression propExpr = new PropertyExpression(RelationalOperator.EQ, urlProp, instanceId);
                newExpr.Add(propExpr);
                if (newExpr.Count > 1)
                    newExpr.SetLogicalOperatorBefore(newExpr.Count - 1, LogicalOperator.OR);
            }

            Query.ExtendedDataValueSetter[SPConstants.EXT_DATA_DOCLIB_LIST] = dirList;

            return newExpr;
        }

        internal override WhereCriteria GetPropertyExpressionFromMoniker(RepositoryConnection connection, MonikerExpression monikerExpr)
        {
            IECProperty urlProp = ForClass[SPConstants.PROP_URL];
            WhereCriteria newExpr = new WhereCriteria();
            List<string> dirList = new List<string>();
            
            foreach (string moniker in monikerExpr.MonikerSet)
            {
                // Drops the repository location and the separator after it, so the remaining path
                // matches the Url property and its directory feeds the library list.
                string path = moniker.Substring(connection.RepositoryIdentifier.Location.Length + 1);
                if (!dirList.Contains(Path.GetDirectoryName(path)))
                    dirList.Add(Path.GetDirectoryName(path));
                PropertyExpression propExpr = new PropertyExpression(RelationalOperator.EQ, urlProp, path);
                newExpr.Add(propExpr);
                if (newExpr.Count > 1)
                    newExpr.SetLogicalOperatorBefore(newExpr.Count - 1, LogicalOperator.OR);
            }

            Query.ExtendedDataValueSetter[SPConstants.EXT_DATA_DOCLIB_LIST] = dirList;

            return newExpr;
        }

        internal override WhereCriteria GetExpressionsFromRelated(ECQuery query, List<IECInstance> results, IECClass forClass,
            IECRelationshipClass relationshipClass, Dictionary<string, XmlNode> response)
        {
            // Template files provide no criteria for related instances.
            return null;
        }

        internal override void SetFileDescriptor(RepositoryConnection connection, bool refresh)
        {
            // A lookup is done only when a refresh is forced or Modified or Url is null.
            if (refresh || Instance[SPConstants.PROP_MODIFIED].IsNull || Instance[SPConstants.PROP_URL].IsNull)
            {
                IECSchema schema = Instance.ClassDefinition.Schema;
                ECQuery query = QueryHelper.CreateQuery(schema, new String[] { Instance.ClassDefinition.Name });
                // The query key is the instance id, then the Url, then the descriptor's relative
                // path; with none of these the method returns with nothing changed.
                if (!string.IsNullOrEmpty(Instance.InstanceId))
                {
                    query.WhereClause.Add(new ECInstanceIdExpression(new String[] { Instance.InstanceId }));
                }
                else if (!Instance[SPConstants.PROP_URL].IsNull)
                {
                    query.WhereClause.Add(new ECInstanceIdExpression(new String[] { Instance[SPConstants.PROP_URL].StringValue }));
                }
                else if (FileBackedDescriptor.IsContainedIn(Instance))
                {
                    query.WhereClause.Add(new ECInstanceIdExpression(new String[] { FileBackedDescriptor.GetFrom(Instance).RelativePath }));
                }
                else
                {
                    return;
                }
                SPTemplateFile idReq = new SPTemplateFile();
                idReq.ForClass = Instance.ClassDefinition;
                idReq.Query = query;
                SPPersistence sp = new SPPersistence();                
                // Runs the query through SPPersistence with a page size of 100 and disposes the
                // page container when done.
                using (PageableContainer<IECInstance> items = sp.ExecuteQuery(connection,
                    query, 100, LoadModifiers.GetLockProperties | (LoadModifiers)2, null))
                {
                    if (items == null || items.Count == 0)
                    {
                        throw ThrowingPolicy.Apply(new InstanceDoesNotExistException());
                    }
                    if (!FileBackedDescriptor.IsContainedIn(items[0].ExtendedData))
                    {
                        throw ThrowingPolicy.Apply(new ResourceNotExistException());
                    }
                    FileBackedDescriptor.SetIn(Instance, FileBackedDescriptor.GetFrom(items[0].ExtendedData));
                    // Now copy LastModified
                    IECPropertyValue pv = Instance[SPConstants.PROP_MODIFIED];
                    // The current Modified value is removed before the queried item's native value
                    // is assigned.
                    Instance.RemoveValue(pv);
                    Instance[SPConstants.PROP_MODIFIED].NativeValue = items[0][SPConstants.PROP_MODIFIED].NativeValue;
                }
            }

        }

        /// <summary>
        /// Depth-first walk: a folder's direct items are added before the contents of each
        /// subfolder, found by following items whose IsFolder is true through their Url.
        /// </summary>
        private List<IECInstance> GetPathContents(SPSiteData siteData, RepositoryConnection connection, string path, LoadModifiers loadModifiers)
        {
            List<IECInstance> instances = new List<IECInstance>();

            List<IECInstance> list = siteData.GetFolderContents(connection, path, loadModifiers);
            instances.AddRange(list);
            foreach (IECInstance instance in list)
            {
                if ((bool)instance[SPConstants.PROP_IS_FOLDER].NativeValue)
                {
                    List<IECInstance> containedFiles = GetPathContents(siteData, connection, instance[SPConstants.PROP_URL].StringValue, loadModifiers);
                    instances.AddRange(containedFiles);
                }
            }
            return instances;
        }
    }
}
