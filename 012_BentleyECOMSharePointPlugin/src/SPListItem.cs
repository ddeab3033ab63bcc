/*
 * Reads, creates, updates and deletes SharePoint list items through the Lists web service. A query
 * turns the where criteria into a CAML Query and adds an object-type filter. It then runs
 * GetListItems over each chosen list and turns every returned row into an instance whose id is
 * "<list id>:<item id>", keeping the row in m_response so GetValueFromResponse can read fields
 * later. Writes build a Batch element with one method and send it through UpdateItems, which turns
 * nonzero error codes into exceptions. The id, moniker and relationship translators produce
 * WhereCriteria that feed back into GetItems, and the id translator also narrows the lists
 * searched by storing list ids in the query's extended data, which GetListIds reads.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;

using Bentley.EC.Persistence;
using Bentley.EC.Persistence.FileSystemResource;
using Bentley.EC.Persistence.Operations;
using Bentley.EC.Persistence.Query;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem.Repository;
using Bentley.Exceptions;

namespace Bentley.ECOM.SharePointPlugin
{
    using FrontPageRPC = Bentley.FrontPageRPC.FrontPageRPC;

    /// <summary>
    /// An item of a SharePoint list or document library: the base of documents, folders and title block items.
    /// Items are read through the Lists web service's GetListItems with the CAML query built from the where criteria,
    /// and written through UpdateListItems.
    /// </summary>
    internal class SPListItem : SPBaseClass
    {
        /// <summary>
        /// Object type this handler filters on and creates: FSObjectType.ANY adds no type condition
        /// and searches every cached list, while FOLDER switches Insert to folder creation.
        /// </summary>
        private readonly FSObjectType m_objectType;

        internal SPListItem(FSObjectType objectType)
        {
            m_objectType = objectType;
        }

        /// <summary>
        /// Concatenates the results of the per-list overload over every list GetListIds yields; an
        /// empty set of list ids gives an empty result without any service call.
        /// </summary>
        internal override List<IECInstance> GetItems(RepositoryConnection connection, WhereCriteria whereCriteria, LoadModifiers loadModifiers)
        {
            List<IECInstance> results = new List<IECInstance>();
            foreach (string listId in GetListIds(connection))
            {
                results.AddRange(GetItems(listId, m_objectType, connection, whereCriteria, loadModifiers));
            }
            return results;
        }

        /// <summary>The lists to search: those the query names, else every document library (every list for other items).</summary>
        private List<string> GetListIds(RepositoryConnection connection)
        {
            // List ids stored in the query's extended data, for example by
            // GetPropertyExpressionFromInstanceId, take priority over the cache; they are copied
            // into a new list, so later changes to the result leave the query's list alone.
            if (Query != null && Query.ExtendedData.ContainsKey(SPConstants.EXT_DATA_DOCLIB_LIST))
            {
                return new List<string>(Query.ExtendedData[SPConstants.EXT_DATA_DOCLIB_LIST] as List<string>);
            }
            List<string> listIds = new List<string>();
            foreach (XmlElement list in ListCache.GetInstance(connection).Get())
            {
                // With ANY every cached list qualifies; otherwise only lists whose base-type
                // attribute equals the DocumentLibrary enum value written as invariant integer
                // text.
                if (m_objectType == FSObjectType.ANY || list.GetAttribute(SPConstants.PROP_BASE_TYPE) == ((int)Bentley.SharePoint.WebServices.SPBaseType.DocumentLibrary).ToString(CultureInfo.InvariantCulture))
                {
                    listIds.Add(list.GetAttribute(SPConstants.PROP_ID));
                }
            }
            return listIds;
        }

        /// <summary>
        /// Builds the CAML Query and QueryOptions, calls GetListItems once for this list, then
        /// converts each returned row into an instance with descriptors.
        /// </summary>
        internal List<IECInstance> GetItems(string listId, FSObjectType objectType, RepositoryConnection connection, WhereCriteria whereCriteria, LoadModifiers loadModifiers)
        {
            XmlDocument doc = new XmlDocument();
            XmlElement query = doc.CreateElement("Query");
            // A null where criteria gives no condition, so only the type filter, if any, restricts
            // the rows.
            XmlNode condition = whereCriteria == null ? null : ParseWhereClauseToCAML(whereCriteria, query);
            // The type test compares the FSObjectType field as a Lookup value against the enum's
            // integer written in invariant culture.
            if (objectType != FSObjectType.ANY)
            {
                XmlElement typeCondition = doc.CreateElement("Eq");
                XmlElement fieldRef = doc.CreateElement("FieldRef");
                fieldRef.SetAttribute("Name", SPConstants.PROP_OBJECT_TYPE);
                typeCondition.AppendChild(fieldRef);
                XmlElement value = doc.CreateElement("Value");
                value.SetAttribute("Type", "Lookup");
                value.InnerText = ((int)objectType).ToString(CultureInfo.InvariantCulture);
                typeCondition.AppendChild(value);
                // A CAML And takes two operands, so the parsed condition and the type test are
                // wrapped together under one And element.
                if (condition != null)
                {
                    XmlElement and = doc.CreateElement("And");
                    and.AppendChild(condition);
                    and.AppendChild(typeCondition);
                    condition = and;
                }
                else
                {
                    condition = typeCondition;
                }
            }
            // With neither criteria nor type filter the Query gets no Where element, so every item
            // in the list comes back.
            if (condition != null)
            {
                XmlElement where = doc.CreateElement("Where");
                where.AppendChild(condition);
                query.AppendChild(where);
            }
            XmlElement queryOptions = doc.CreateElement("QueryOptions");
            XmlElement viewAttributes = doc.CreateElement("ViewAttributes");
            // RecursiveAll makes the query return items and folders from every subfolder, not only
            // from the list root.
            viewAttributes.SetAttribute("Scope", "RecursiveAll");
            queryOptions.AppendChild(viewAttributes);

            XmlNode listItems;
            using (Lists service = SPList.CreateService(connection))
            {
                // The service is disposed right after this single call; all later work uses only
                // the returned node.
                listItems = service.GetListItems(listId, null, query, doc.CreateElement("ViewFields"), "0", queryOptions, null);
            }

            string location = connection.RepositoryIdentifier.Location;
            string serverUrl = Utility.GetServerUrl(location);
            // The current user is fetched lazily, at most once per call, and only when some row is
            // checked out.
            string currentUser = null;
            List<IECInstance> instances = new List<IECInstance>();
            // Matching on local-name() finds the rows whatever namespace prefix the response uses.
            foreach (XmlNode row in listItems.SelectNodes("//*[local-name()='row']"))
            {
                // The row's ows_ attributes become the item's properties, lookup values without their id
                XmlElement element = doc.CreateElement(ForClass.Name);
                foreach (XmlAttribute attribute in row.Attributes)
                {
                    // Attributes without the ows_ prefix are dropped; Substring(4) strips the
                    // prefix, so ows_Title becomes Title.
                    if (attribute.Name.StartsWith("ows_", StringComparison.Ordinal))
                        element.SetAttribute(attribute.Name.Substring(4), Utility.GetOWSValue(row, attribute.Name));
                }
                IECInstance instance = ParseElementToInstance(ForClass.Name, element, ForClass.Schema);
                // The id is "<list id>:<item id>"; Delete, UpdateProperties and
                // GetPropertyExpressionFromInstanceId split it on ':' to get both parts back.
                instance.InstanceId = listId + ":" + element.GetAttribute(SPConstants.PROP_ID);
                // Keyed as "<class name>:<instance id>", the key GetValueFromResponse looks up; a
                // later row with the same key overwrites an earlier one.
                m_response[ForClass.Name + ":" + instance.InstanceId] = element;

                string fileRef = element.GetAttribute(SPConstants.PROP_FILE_REF);
                // Rows without a file reference get neither a moniker nor a file or folder
                // descriptor.
                if (fileRef.Length > 0)
                {
                    // The moniker is the server URL joined with the server-relative file
                    // reference.
                    LocationMonikerDescriptorAccessor.SetIn(instance, new MonikerDescriptor(serverUrl + "/" + fileRef));
                    // The path within the library in backslash form for the file-system
                    // descriptors; GetDocumentUrl and Delete turn the backslashes back into
                    // slashes.
                    string relativePath = Utility.GetPathInDocLib(location, fileRef).Replace('/', '\\');
                    if (element.GetAttribute(SPConstants.PROP_OBJECT_TYPE) == ((int)FSObjectType.FOLDER).ToString(CultureInfo.InvariantCulture))
                    {
                        FolderBackedDescriptor.SetIn(instance, new FolderBackedDescriptor(relativePath));
                    }
                    else
                    {
                        DateTime modified;
                        // When parsing fails, TryParse leaves modified at DateTime.MinValue, and
                        // that value goes into the descriptor.
                        DateTime.TryParse(element.GetAttribute(SPConstants.PROP_MODIFIED), CultureInfo.InvariantCulture, DateTimeStyles.None, out modified);
                        FileBackedDescriptor.SetIn(instance, new FileBackedDescriptor(SPConstants.PLUGINID, relativePath, modified));
                    }
                }

                // Lock data is added only when either lock modifier is set and the requested
                // object type is not FOLDER; under ANY, folder rows get lock descriptors too.
                if ((loadModifiers & (LoadModifiers.LoadLockDescriptors | LoadModifiers.GetLockProperties)) != 0 && objectType != FSObjectType.FOLDER)
                {
                    string owner = element.GetAttribute(SPConstants.PROP_CHECK_OUT_USER);
                    bool isLocked = owner.Length > 0;
                    if (isLocked && currentUser == null)
                        currentUser = Utility.GetCurrentUser(connection);
                    // The lock counts as held by the active user only when the checkout user
                    // equals the current user, ignoring case; an owner that differs from the
                    // current user gives locked but not held, and no owner gives unlocked.
                    LockDescriptor.SetIn(instance, Utility.CreateLockDescriptor(isLocked,
                        isLocked && string.Compare(owner, currentUser, true, CultureInfo.InvariantCulture) == 0, owner));
                }
                instances.Add(instance);
            }
            return instances;
        }

        /// <summary>Creates the item in the list (given by id, or by a folder path inside a library).</summary>
        internal void Insert(RepositoryConnection connection, WriteModifiers writeModifiers, string parentDirOrListId, string comments, InsertOperation insertOperation)
        {
            // The destination list is resolved first, so an unknown folder path or empty value
            // fails before anything is sent.
            string listId = GetListId(connection, parentDirOrListId);
            if (listId == null)
            {
                throw ThrowingPolicy.Apply(new ResourceNotExistException(Resources.LocalizedStrings.GetString("DestinationPathNotFound", connection.Session.Culture)));
            }

            XmlDocument doc = new XmlDocument();
            XmlElement batch = doc.CreateElement("Batch");
            // OnError Continue makes failures come back as ErrorCode entries inside the result,
            // which UpdateItems then checks.
            batch.SetAttribute("OnError", "Continue");
            XmlElement method = AddMethod(batch, "New");
            // A New command carries the literal "New" as its ID; the real id is read from the
            // returned row below.
            AddField(method, SPConstants.PROP_ID, "New");
            if (m_objectType == FSObjectType.FOLDER)
            {
                // The trailing slash is trimmed first so the name is not empty; for example, a
                // server-relative "/sites/a/Lib/Sub/New" gives RootFolder "/sites/a/Lib/Sub" and
                // BaseName "New".
                string fileRef = Instance[SPConstants.PROP_FILE_REF].StringValue.TrimEnd('/');
                string serverRelative = fileRef.Substring(Utility.GetServerUrl(fileRef).Length);
                batch.SetAttribute("RootFolder", serverRelative.Substring(0, serverRelative.LastIndexOf('/')));
                AddField(method, SPConstants.PROP_OBJECT_TYPE, ((int)FSObjectType.FOLDER).ToString(CultureInfo.InvariantCulture));
                AddField(method, "BaseName", serverRelative.Substring(serverRelative.LastIndexOf('/') + 1));
            }
            else
            {
                // Other items send every non-null primitive property except ID, which the service
                // assigns.
                foreach (IECPropertyValue propertyValue in Instance)
                {
                    if (!propertyValue.IsNull && propertyValue.IsPrimitive && propertyValue.Property.Name != SPConstants.PROP_ID)
                        AddField(method, propertyValue.Property.Name, FieldText(propertyValue));
                }
            }

            XmlNode results = UpdateItems(connection, listId, batch, "insert");
            // The new id is read from the first returned row; with no row or no ows_ID attribute
            // the whole result XML becomes the error message.
            XmlNode row = results.SelectSingleNode("//*[local-name()='row']");
            if (row == null || row.Attributes["ows_ID"] == null)
            {
                throw ThrowingPolicy.Apply(new OperationFailedException(results.OuterXml));
            }
            // Same "<list id>:<item id>" pattern GetItems produces, so the inserted instance can
            // be found, updated or deleted afterwards.
            Instance.InstanceId = listId + ":" + row.Attributes["ows_ID"].Value;
        }

        internal override void Delete(RepositoryConnection connection, bool ignoreIfNotSupported)
        {
            // Expects an id of the form "<list id>:<item id>"; the item part goes into the batch
            // and the list part selects the list.
            string[] id = Instance.InstanceId.Split(':');
            XmlDocument doc = new XmlDocument();
            XmlElement batch = doc.CreateElement("Batch");
            batch.SetAttribute("OnError", "Continue");
            XmlElement method = AddMethod(batch, "Delete");
            AddField(method, SPConstants.PROP_ID, id[1]);
            string relativePath = null;
            if (FileBackedDescriptor.IsContainedIn(Instance.ExtendedData))
                relativePath = FileBackedDescriptor.GetFrom(Instance.ExtendedData).RelativePath;
            else if (FolderBackedDescriptor.IsContainedIn(Instance.ExtendedData))
                relativePath = FolderBackedDescriptor.GetFrom(Instance.ExtendedData).RelativePath;
            // When a backing path is known, FileRef is added as the site path plus the slash form
            // of that path; for example, site path "/sites/a" and Lib\x.txt give
            // "/sites/a/Lib/x.txt".
            if (relativePath != null)
            {
                string sitePath = new Uri(connection.RepositoryIdentifier.Location).AbsolutePath.TrimEnd('/');
                AddField(method, SPConstants.PROP_FILE_REF, sitePath + "/" + relativePath.Replace('\\', '/'));
            }
            // The "delete" action is used only as the resource key naming the refused operation in
            // an access-denied message.
            UpdateItems(connection, id[0], batch, "delete");
        }

        /// <summary>
        /// The folder (path within the site) that the instance's parent through the given relationship stands for;
        /// name is the id of the list that holds it. Without such a relationship, the instance's own folder.
        /// </summary>
        internal string GetDestinationPath(RepositoryConnection connection, string relationshipClassName, out string name)
        {
            string location = connection.RepositoryIdentifier.Location;
            IECInstance parent = null;
            // If several relationship instances have the class, the last one wins; the parent is
            // whichever end is not this instance.
            foreach (IECRelationshipInstance relationship in Instance.GetRelationshipInstances())
            {
                if (relationship.ClassDefinition.Name == relationshipClassName)
                    parent = ReferenceEquals(relationship.Target, Instance) ? relationship.Source : relationship.Target;
            }

            // With no parent, the instance's own list id and FileDirRef are used; a missing or
            // null directory reference returns null.
            if (parent == null)
            {
                name = Instance.InstanceId == null ? null : Instance.InstanceId.Split(':')[0];
                IECPropertyValue dirRef = Instance.GetPropertyValue(SPConstants.PROP_FILE_DIR_REF);
                if (dirRef == null || dirRef.IsNull)
                    return null;
                return Utility.GetPathInDocLib(location, dirRef.StringValue.TrimStart('/'));
            }

            name = parent.InstanceId == null ? null : parent.InstanceId.Split(':')[0];
            if (LocationMonikerDescriptorAccessor.IsContainedIn(parent.ExtendedData))
            {
                string moniker = LocationMonikerDescriptorAccessor.GetFrom(parent.ExtendedData).Moniker.TrimEnd('/');
                if (moniker.StartsWith(location + "/", StringComparison.OrdinalIgnoreCase))
                    return moniker.Substring(location.Length + 1);
            }
            if (parent.ClassDefinition[SPConstants.PROP_FILE_REF] != null && !parent[SPConstants.PROP_FILE_REF].IsNull)
            {
                return Utility.GetPathInDocLib(location, parent[SPConstants.PROP_FILE_REF].StringValue.TrimStart('/'));
            }
            return null;
        }

        internal FrontPageRPC GetFrontPageRPCHandler(RepositoryConnection connection)
        {
            // Each call builds a new RPC client with the connection group taken from the
            // credential hash and the connection's network credentials; missing credentials raise
            // ClosedRepositoryException.
            FrontPageRPC frontPageRPC = new FrontPageRPC();
            if (connection.ExtendedData.ContainsKey(SPConstants.ECSESSION_CREDENTIALHASH))
                frontPageRPC.ConnectionGroup = connection.ExtendedData[SPConstants.ECSESSION_CREDENTIALHASH] as string;
            frontPageRPC.Credentials = SharePointRepositoryProvider.GetNetworkCredentials(connection);
            if (frontPageRPC.Credentials == null)
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));
            return frontPageRPC;
        }

        /// <summary>The document's path within the site, as the RPC and Lists services take it.</summary>
        internal string GetDocumentUrl(RepositoryConnection connection)
        {
            // The descriptor is created on demand; the GetFrom call that follows relies on
            // SetFileDescriptor having added it.
            if (!FileBackedDescriptor.IsContainedIn(Instance.ExtendedData))
                SetFileDescriptor(connection, true);
            return FileBackedDescriptor.GetFrom(Instance.ExtendedData).RelativePath.Replace('\\', '/');
        }

        internal void UpdateProperties(RepositoryConnection connection, ChangeSet changeSet)
        {
            // A null change set, or one with no enumerator for this instance, writes nothing.
            IEnumerator changed = changeSet == null ? null : changeSet.GetChangedPropertiesEnumerator(Instance);
            if (changed != null)
                UpdateProperties(connection, changed);
        }

        /// <summary>Writes the given (writable) property values to the item.</summary>
        internal void UpdateProperties(RepositoryConnection connection, IEnumerator propertyValues)
        {
            // Builds one Update method keyed by the item id and sends it to the list named by the
            // id's first part.
            string[] id = Instance.InstanceId.Split(':');
            XmlDocument doc = new XmlDocument();
            XmlElement batch = doc.CreateElement("Batch");
            batch.SetAttribute("OnError", "Continue");
            XmlElement method = AddMethod(batch, "Update");
            AddField(method, SPConstants.PROP_ID, id[1]);
            int count = 0;
            while (propertyValues.MoveNext())
            {
                IECPropertyValue propertyValue = propertyValues.Current as IECPropertyValue;
                // Entries that are not property values, or are read-only or not primitive, are
                // skipped; a null value is sent as empty text.
                if (propertyValue == null || propertyValue.IsReadOnly || !propertyValue.IsPrimitive)
                    continue;
                AddField(method, propertyValue.Property.Name, propertyValue.IsNull ? "" : FieldText(propertyValue));
                count++;
            }
            // The request is made only if at least one field was added, so an enumeration that
            // skips everything costs no call.
            if (count > 0)
                UpdateItems(connection, id[0], batch, "insert");
        }

        /// <summary>
        /// Reads a field of the row GetItems stored; a null dictionary or unknown instance id
        /// raises ArgumentOutOfRangeException through the throwing policy, and getBeforeHash is
        /// passed through to GetOWSValue.
        /// </summary>
        protected string GetValueFromResponse(Dictionary<string, XmlNode> response, string instanceId, string valueName, bool getBeforeHash)
        {
            XmlNode node;
            if (response == null || !response.TryGetValue(ForClass.Name + ":" + instanceId, out node))
                throw ThrowingPolicy.Apply(new ArgumentOutOfRangeException("instanceId"));
            return Utility.GetOWSValue(node, valueName, getBeforeHash);
        }

        internal override WhereCriteria GetPropertyExpressionFromInstanceId(ECInstanceIdExpression instanceIdExpr)
        {
            // Instance ids are "<list id>:<item id>": search those lists for those items
            WhereCriteria idExpressions = new WhereCriteria();
            // Starts from lists already named in the query, so ids add to an earlier list
            // restriction rather than replace it.
            List<string> listIds = new List<string>();
            if (Query != null && Query.ExtendedData.ContainsKey(SPConstants.EXT_DATA_DOCLIB_LIST))
                listIds.AddRange(Query.ExtendedData[SPConstants.EXT_DATA_DOCLIB_LIST] as List<string>);
            foreach (string instanceId in instanceIdExpr.InstanceIdSet)
            {
                string[] parts = instanceId.Split(':');
                // Ids without exactly two parts are skipped; for example, "{L}:7" records list {L}
                // and adds the test ID = 7.
                if (parts.Length != 2)
                    continue;
                if (!listIds.Contains(parts[0]))
                    listIds.Add(parts[0]);
                // Each id becomes an ID equality test, joined to the previous one by OR; these
                // tests are then run against every recorded list.
                idExpressions.Add(new PropertyExpression(RelationalOperator.EQ, ForClass[SPConstants.PROP_ID], parts[1]));
                if (idExpressions.Count > 1)
                    idExpressions.SetLogicalOperatorBefore(idExpressions.Count - 1, LogicalOperator.OR);
            }
            // Writing the ids back makes GetListIds search only these lists; without a query they
            // are dropped.
            if (Query != null)
                Query.ExtendedDataValueSetter[SPConstants.EXT_DATA_DOCLIB_LIST] = listIds;
            return idExpressions;
        }

        internal override WhereCriteria GetPropertyExpressionFromMoniker(RepositoryConnection connection, MonikerExpression moniker)
        {
            // A moniker is the item's URL: compare its path on the server with FileRef
            WhereCriteria expressions = new WhereCriteria();
            foreach (string monikerString in moniker.MonikerSet)
            {
                string url = monikerString.TrimEnd('/');
                string serverUrl = Utility.GetServerUrl(url);
                if (serverUrl == null || url.Length <= serverUrl.Length)
                    continue;
                expressions.Add(new PropertyExpression(RelationalOperator.EQ, ForClass[SPConstants.PROP_FILE_REF], url.Substring(serverUrl.Length + 1)));
                if (expressions.Count > 1)
                    expressions.SetLogicalOperatorBefore(expressions.Count - 1, LogicalOperator.OR);
            }
            return expressions;
        }

        internal override WhereCriteria GetExpressionsFromRelated(ECQuery query, List<IECInstance> results, IECClass forClass,
            IECRelationshipClass relationshipClass, Dictionary<string, XmlNode> response)
        {
            WhereCriteria expressions = new WhereCriteria();
            string localPropertyName;
            string relatedPropertyName;
            // The relationship class picks the property of the already loaded instances to read
            // and the property of forClass to match it against; any other relationship gives empty
            // criteria.
            if (relationshipClass.Name == SPConstants.REL_CLASS_DOCUMENT_PARENT || relationshipClass.Name == SPConstants.REL_CLASS_FOLDER_PARENT)
            {
                localPropertyName = SPConstants.PROP_FILE_REF;
                relatedPropertyName = SPConstants.PROP_FILE_DIR_REF;
            }
            else if (relationshipClass.Name == SPConstants.REL_CLASS_ITEM_IN_LIST || relationshipClass.Name == SPConstants.REL_CLASS_FOLDER_IN_LIST)
            {
                localPropertyName = SPConstants.PROP_ID;
                relatedPropertyName = null;     // the list id is the first part of the instance id
            }
            else if (relationshipClass.Name == SPConstants.REL_CLASS_DOCUMENT_CREATOR)
            {
                localPropertyName = SPConstants.PROP_NAME;
                relatedPropertyName = SPConstants.PROP_AUTHOR;
            }
            else if (relationshipClass.Name == SPConstants.REL_CLASS_DOCUMENT_MODIFIER || relationshipClass.Name == SPConstants.REL_CLASS_FOLDER_EDITOR)
            {
                localPropertyName = SPConstants.PROP_NAME;
                relatedPropertyName = SPConstants.PROP_EDITOR;
            }
            else if (relationshipClass.Name == SPConstants.REL_CLASS_DOCUMENT_CHECKED_OUT_BY)
            {
                localPropertyName = SPConstants.PROP_ID;
                relatedPropertyName = SPConstants.PROP_CHECK_OUT_USER_ID;
            }
            else
            {
                return expressions;
            }

            IECProperty localProperty = forClass[localPropertyName];
            foreach (IECInstance instance in results)
            {
                string value;
                // The value comes from the list part of the id, else from the loaded property,
                // else from the stored response row; empty values add no condition.
                if (relatedPropertyName == null)
                    value = instance.InstanceId.Split(':')[0];
                else if (instance.GetPropertyValue(relatedPropertyName) != null && !instance[relatedPropertyName].IsNull)
                    value = instance[relatedPropertyName].StringValue;
                else
                    value = GetValueFromResponse(response, instance.InstanceId, relatedPropertyName, false);
                if (string.IsNullOrEmpty(value))
                    continue;
                // Conditions are joined by OR, so an item matching any related instance qualifies.
                expressions.Add(new PropertyExpression(RelationalOperator.EQ, localProperty, value));
                if (expressions.Count > 1)
                    expressions.SetLogicalOperatorBefore(expressions.Count - 1, LogicalOperator.OR);
            }
            return expressions;
        }

        /// <summary>The list holding a folder path ("Library/Sub/Folder"), or the list id itself.</summary>
        private static string GetListId(RepositoryConnection connection, string parentDirOrListId)
        {
            // Null or empty gives null, which Insert reports as a missing destination; a value
            // starting with '{' is taken as a list id unchanged.
            if (string.IsNullOrEmpty(parentDirOrListId))
                return null;
            if (parentDirOrListId.StartsWith("{", StringComparison.Ordinal))
                return parentDirOrListId;
            string location = connection.RepositoryIdentifier.Location;
            string path = parentDirOrListId.Replace('\\', '/').Trim('/');
            foreach (XmlElement list in ListCache.GetInstance(connection).Get())
            {
                // The library root comes from the default view URL cut at "/Forms"; for example,
                // "Lib/Forms/AllItems.aspx" becomes "Lib". An index of 0 leaves the path uncut.
                string rootFolder = Utility.GetPathInDocLib(location, list.GetAttribute(SPConstants.PROP_DEFAULT_VIEW_URL).TrimStart('/'));
                int forms = rootFolder.IndexOf("/Forms", StringComparison.OrdinalIgnoreCase);
                if (forms > 0)
                    rootFolder = rootFolder.Substring(0, forms);
                // The path must equal the root or lie under it, ignoring case, so "Lib/Sub"
                // matches root "Lib" but "Library" does not; the first match in cache order wins.
                if (string.Compare(path, rootFolder, true, CultureInfo.InvariantCulture) == 0 || path.StartsWith(rootFolder + "/", StringComparison.OrdinalIgnoreCase))
                    return list.GetAttribute(SPConstants.PROP_ID);
            }
            return null;
        }

        private static XmlElement AddMethod(XmlElement batch, string command)
        {
            XmlElement method = batch.OwnerDocument.CreateElement("Method");
            // Every batch here holds a single method, so its ID is always 1.
            method.SetAttribute("ID", "1");
            method.SetAttribute("Cmd", command);
            batch.AppendChild(method);
            return method;
        }

        private static void AddField(XmlElement method, string name, string value)
        {
            XmlElement field = method.OwnerDocument.CreateElement("Field");
            field.SetAttribute("Name", name);
            field.InnerText = value;
            method.AppendChild(field);
        }

        private static string FieldText(IECPropertyValue propertyValue)
        {
            // DateTime values are written as ISO-8601 text ending in Z, formatted as stored with
            // no time-zone conversion; other values use their string form.
            if (propertyValue.NativeValue is DateTime)
                return ((DateTime)propertyValue.NativeValue).ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture);
            return propertyValue.StringValue;
        }

        /// <summary>Sends a batch to UpdateListItems; an error code in the answer becomes the matching exception.</summary>
        private static XmlNode UpdateItems(RepositoryConnection connection, string listId, XmlElement batch, string action)
        {
            XmlNode results;
            using (Lists service = SPList.CreateService(connection))
            {
                results = service.UpdateListItems(listId, batch);
            }
            // Convert.ToInt32 with base 16 accepts an optional 0x prefix. A zero code is skipped,
            // and the first nonzero code throws, so later errors are not reported.
            foreach (XmlNode errorCode in results.SelectNodes("//*[local-name()='ErrorCode']"))
            {
                int error = Convert.ToInt32(errorCode.InnerText.Trim(), 16);
                if (error == 0)
                    continue;
                XmlNode errorText = errorCode.ParentNode.SelectSingleNode("*[local-name()='ErrorText']");
                string message = errorText == null ? errorCode.InnerText : errorText.InnerText;
                // Three known codes map to specific localized exceptions; any other code uses the
                // ErrorText sibling or, if that is missing, the raw code text.
                if (error == SPConstants.WSS_ERR_DUPLICATE_FOLDER)
                    throw ThrowingPolicy.Apply(new DuplicateInstanceException(Resources.LocalizedStrings.GetString("DuplicateFolder", connection.Session.Culture)));
                // The action string serves as a resource key that names the refused operation
                // inside the privileges message.
                if (error == SPConstants.WSS_ERR_ACCESS_DENIED)
                    throw ThrowingPolicy.Apply(new InsufficientPrivilegesException(string.Format(Resources.LocalizedStrings.GetString("InsufficientPrivilegesError", connection.Session.Culture),
                        Resources.LocalizedStrings.GetString(action, connection.Session.Culture))));
                if (error == SPConstants.WSS_ERR_QUOTA_EXCEEDED)
                    throw ThrowingPolicy.Apply(new OperationFailedException(Resources.LocalizedStrings.GetString("ExceededQuota", connection.Session.Culture)));
                throw ThrowingPolicy.Apply(new OperationFailedException(message));
            }
            return results;
        }
    }
}
