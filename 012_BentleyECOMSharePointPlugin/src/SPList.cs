/*
 * Exposes SharePoint lists and document libraries as EC instances of ForClass. GetItems first
 * appends filters taken from the class's list-subclass custom attribute. When the query selects no
 * properties and uses default load modifiers, it builds bare instances straight from Name, ID,
 * instance-id and key criteria, and returns them without calling the server if no other criteria
 * remain. Otherwise it fetches every list through the Lists web service built by CreateService,
 * derives a folder name and moniker from each list's default view URL, and stores the raw XML in
 * m_response. The remaining overrides turn instance IDs, monikers and related results into
 * criteria or extended query data.
 */
using System;
using System.Collections.Generic;
using Bentley.EC.Persistence.Query;
using Bentley.ECObjects.Schema;
using Bentley.EC.Persistence;
using System.Xml;
using Bentley.ECSystem.Repository;
using Bentley.ECObjects.Instance;
using Bentley.Collections;

namespace Bentley.ECOM.SharePointPlugin
    {
    /// <summary>
    /// Gets info about sharepoint lists and doc libs
    /// </summary>
    internal class SPList: SPBaseClass
        {
        internal SPList():base()
            {
            // GetItems reads ID and DefaultViewUrl from every parsed list, and
            // AddListAttributeCriteria filters on BaseType, ServerTemplate and Hidden.
            RequiredProperties = new string[]
                {
                SPConstants.PROP_ID, 
                SPConstants.PROP_BASE_TYPE,
                SPConstants.PROP_HIDDEN,
                SPConstants.PROP_SERVER_TEMPLATE,
                SPConstants.PROP_DEFAULT_VIEW_URL                
                };
            }

        internal override List<IECInstance> GetItems(RepositoryConnection connection, WhereCriteria whereCriteria, LoadModifiers loadModifiers)
            {
            List<IECInstance> results = new List<IECInstance>();
            //extract out all the valid expressions for use in sharepoint's where clause (not id or name)
            //Save the remaining expressions to resolve after get query is complete.
            //Similarly, for base type or server template
            WhereCriteria remainingExpressions = new WhereCriteria();
            // Changes the caller's criteria in place. Any filter it adds is a plain property
            // expression, so it ends up in remainingExpressions and blocks the early return below.
            AddListAttributeCriteria(whereCriteria);
            // Bare instances are enough only when no property values or extra load behaviour are
            // requested.
            if (!Query.SelectClause.SelectAllProperties && Query.SelectClause.SelectedProperties.Count == 0 && loadModifiers == default(LoadModifiers))
                {
                for (int i = 0; i < whereCriteria.Count; i++)
                    {
                    WhereCriterion whereCrit = whereCriteria[i];
                    if (whereCrit is PropertyExpression)
                        {
                        PropertyExpression propExp = whereCrit as PropertyExpression;
                        // The operator is not checked, so any comparison on Name or ID becomes an
                        // instance keyed by the right-hand string. For example, Name = "Documents"
                        // yields an instance with InstanceId "Documents" and Name "Documents".
                        if (propExp.LeftSideProperty.Name == SPConstants.PROP_NAME ||
                            propExp.LeftSideProperty.Name == SPConstants.PROP_ID)
                            {
                            IECInstance newInstance = ForClass.CreateInstance();
                            newInstance.InstanceId = propExp.RightSideString;
                            newInstance[propExp.LeftSideProperty.Name].StringValue = propExp.RightSideString;
                            results.Add(newInstance);
                            }
                        else
                            {
                            remainingExpressions.Add(whereCrit);
                            if (remainingExpressions.Count > 1)
                                {
                                // Keeps the AND/OR that stood before this criterion in the
                                // original list. The first kept expression has no operator before
                                // it.
                                remainingExpressions.SetLogicalOperatorBefore(remainingExpressions.Count - 1, whereCriteria.GetLogicalOperatorBefore(i));
                                }
                            }
                        }
                    else if (whereCrit is ECInstanceIdExpression)
                        {
                        ECInstanceIdExpression idExpr = whereCrit as ECInstanceIdExpression;
                        // Each ID in the set becomes its own instance with only the ID property
                        // filled.
                        foreach (string instanceId in idExpr.InstanceIdSet)
                            {
                            IECInstance newInstance = ForClass.CreateInstance();
                            newInstance.InstanceId = instanceId;
                            newInstance[SPConstants.PROP_ID].StringValue = instanceId;
                            results.Add(newInstance);
                            }
                        }
                    else if (whereCrit is ECKeyExpression)
                        {
                        ECKeyExpression keyExpr = whereCrit as ECKeyExpression;
                        foreach (ECKey key in keyExpr.ECKeySet)
                            {
                            IECInstance newInstance = ForClass.CreateInstance();
                            newInstance.InstanceId = key.InstanceId;
                            newInstance[SPConstants.PROP_ID].StringValue = newInstance.InstanceId;
                            results.Add(newInstance);
                            }
                        }
                    //leave out notin their queries because lists doesn't specify which lists were not found.
                    }
                // From here on, whereCriteria holds only the criteria that could not be answered
                // locally.
                whereCriteria = remainingExpressions;
                }
            // If the shortcut was skipped, whereCriteria is still the full original set. An early
            // return then happens only if that set was empty, and in that case results is empty
            // too.
            if (results.Count > 0 && whereCriteria.Count == 0)
                {
                return results;
                }
            // The using block disposes of the web service proxy even when parsing throws.
            using (Lists listsService = SPList.CreateService(connection))
                {
                XmlNode listsData = listsService.GetListCollection();

                foreach (XmlElement listData in listsData)
                    {
                    IECInstance instance = ParseElementToInstance(ForClass.Name, listData, ForClass.Schema);
                    // The list's ID property becomes its InstanceId, so that ID must be present in
                    // the returned XML.
                    instance.InstanceId = instance[SPConstants.PROP_ID].StringValue;
                    string defaultViewUrl = instance[SPConstants.PROP_DEFAULT_VIEW_URL].StringValue;
                    // Lists without a default view URL are neither returned nor cached.
                    if (!String.IsNullOrEmpty(defaultViewUrl))
                        {
                        defaultViewUrl = Utility.GetPathInDocLib(connection.RepositoryIdentifier.Location, defaultViewUrl.TrimStart('/'));
                        // If the path is "Shared Documents/Forms/AllItems.aspx", the second
                        // segment is "Forms", so the folder becomes "Shared Documents". If it is
                        // "Lists/Tasks/AllItems.aspx", the first segment is "Lists", so the folder
                        // becomes "Tasks". Any other shape keeps the full path.
                        if (String.Compare(defaultViewUrl.Split('/')[1], "Forms", true, System.Globalization.CultureInfo.InvariantCulture) == 0)
                            {
                            defaultViewUrl = defaultViewUrl.Split('/')[0];
                            }
                        else if (String.Compare(defaultViewUrl.Split('/')[0], "Lists", true, System.Globalization.CultureInfo.InvariantCulture) == 0)
                            {
                            defaultViewUrl = defaultViewUrl.Split('/')[1];
                            }
                        // Bitwise test, so the folder descriptor is attached whenever
                        // SecondaryDataFlag is set, whatever other flags accompany it.
                        if (((int)loadModifiers & (int)LoadModifiers.SecondaryDataFlag) == (int)LoadModifiers.SecondaryDataFlag)
                            {
                            FolderBackedDescriptor folderBacked = new FolderBackedDescriptor(defaultViewUrl);
                            NamedValueAccessor<FolderBackedDescriptor, FolderBackedDescriptor>.SetIn(instance, folderBacked);
                            }
                        // The moniker is the repository location, a slash and the derived folder
                        // name.
                        MonikerDescriptor monikerKey = new MonikerDescriptor(connection.RepositoryIdentifier.Location + "/" + defaultViewUrl);
                        NamedValueAccessor<LocationMonikerDescriptorAccessor, MonikerDescriptor>.SetIn(instance, monikerKey);
                        results.Add(instance);
                        // The key has the form "ClassName:InstanceId". A later list with the same
                        // ID overwrites the stored XML.
                        m_response[this.ForClass.Name + ":" + instance.InstanceId] = listData;
                        }
                    }
                return results;
                }
            }

        internal override IEnumerable<IECProperty> GetRelatedWhereProperties(IECClass forClass)
            {
            List<IECProperty> relatedProperties = new List<IECProperty>();
            // These four properties, read through forClass rather than ForClass, are the ones
            // offered for relating lists to other classes.
            relatedProperties.Add(forClass[SPConstants.PROP_DEFAULT_VIEW_URL]);
            relatedProperties.Add(forClass[SPConstants.PROP_NAME]);
            relatedProperties.Add(forClass[SPConstants.PROP_TITLE]);
            relatedProperties.Add(forClass["WebFullUrl"]);

            return relatedProperties;
            }

        internal override Bentley.EC.Persistence.Query.WhereCriteria GetExpressionsFromRelated(ECQuery query, List<IECInstance> results, IECClass forClass, IECRelationshipClass relationshipClass, Dictionary<string, XmlNode> response)
            {
            List<string> doclibsOrLists = new List<string>();
            foreach (IECInstance instance in results)
                {
                // For TemplateFile results the list is located by folder path instead of by ID. If
                // DefaultViewUrl is "/site/Docs/Forms/AllItems.aspx" and WebFullUrl is "/site",
                // the directory "\site\Docs\Forms" loses its first 6 characters and becomes
                // "Docs/Forms".
                if (forClass.Name == "TemplateFile")
                    {

                    string defaultViewUrl = GetValueFromResponse(response, instance.InstanceId, "DefaultViewUrl");
                    defaultViewUrl = System.IO.Path.GetDirectoryName(defaultViewUrl);
                    string webFullUrl = GetValueFromResponse(response, instance.InstanceId, "WebFullUrl");
                    // The extra character removed is the separator after the web URL. This assumes
                    // the directory starts with WebFullUrl.
                    defaultViewUrl = defaultViewUrl.Substring(webFullUrl.Length + 1);
                    defaultViewUrl = defaultViewUrl.Replace("\\", "/");
                    doclibsOrLists.Add(defaultViewUrl);
                    }
                else
                    {
                    doclibsOrLists.Add(instance.InstanceId);
                    }
                }

            // The collected names travel only through the query's extended data. Returning null
            // adds no where criteria.
            query.ExtendedDataValueSetter[SPConstants.EXT_DATA_DOCLIB_LIST] = doclibsOrLists;
            return null;
            }

        internal override WhereCriteria GetPropertyExpressionFromInstanceId(ECInstanceIdExpression instanceIdExpr)
            {
            //Property is ID in this case
            IECProperty idProp = ForClass["ID"];
            WhereCriteria idExpressions = new WhereCriteria();
            // Each ID becomes ID = id, joined by OR. For example, {"A","B"} gives ID = "A" OR ID =
            // "B". An empty set gives empty criteria.
            foreach (string id in instanceIdExpr.InstanceIdSet)
                {
                PropertyExpression idExpr = new PropertyExpression(RelationalOperator.EQ, idProp, id);
                idExpressions.Add(idExpr);
                if (idExpressions.Count > 1)
                    {
                    idExpressions.SetLogicalOperatorBefore(idExpressions.Count - 1, LogicalOperator.OR);
                    }
                }
            return idExpressions;
            }

        internal override WhereCriteria GetPropertyExpressionFromMoniker(RepositoryConnection connection, MonikerExpression monikerExpr)
            {
            WhereCriteria monikerExpressions = new WhereCriteria();
            //Property is DefaultViewUrl in this case
            IECProperty docSetProp = ForClass[SPConstants.PROP_DEFAULT_VIEW_URL];
            foreach (string moniker in monikerExpr.MonikerSet)
                {
                //Looks like "http://servername/path/to/doclib/form.aspx
                string serverUrl = Utility.GetServerUrl(moniker);
                string monikerProper = moniker.Substring(serverUrl.Length + 1);
                PropertyExpression monikerExp = new PropertyExpression(RelationalOperator.LIKE, docSetProp, monikerProper);
                monikerExpressions.Add(monikerExp);
                if (monikerExpressions.Count > 1)
                    {
                    monikerExpressions.SetLogicalOperatorBefore(monikerExpressions.Count - 1, LogicalOperator.OR);
                    }
                }
            return monikerExpressions;
            }

        /// <summary>
        /// Creates webservice for SP Lists
        /// </summary>
        /// <param name="connection">connection to the server being used</param>
        /// <returns>the configured lists service</returns>
        internal static Lists CreateService(RepositoryConnection connection)
            {
            System.Net.ICredentials credentials = SharePointRepositoryProvider.GetNetworkCredentials(connection);
            // Without credentials the repository is treated as closed, and the exception goes
            // through the throwing policy instead of a service being built.
            if (credentials == null)
                {
                throw Bentley.Exceptions.ThrowingPolicy.Apply (new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));
                }

            Lists listsService = new Lists();
            // The Lists endpoint sits under the site location given by the repository identifier.
            listsService.Url = connection.RepositoryIdentifier.Location + "/_vti_bin/Lists.asmx";
            string credentialsCacheKey = null;
            // The credential hash, when the session stored one, is handed to
            // WebRequestConfiguration as a cache key. Otherwise the key stays null.
            if (connection.ExtendedData.ContainsKey(SPConstants.ECSESSION_CREDENTIALHASH))
                {
                credentialsCacheKey = connection.ExtendedData[SPConstants.ECSESSION_CREDENTIALHASH] as string;
                }
            WebRequestConfiguration.ApplySettings(listsService, credentialsCacheKey, credentials);
            return listsService;
            }

        private void AddListAttributeCriteria(WhereCriteria whereCriteria)
            {
            // Does nothing unless the class carries the list-subclass attribute.
            IECInstance schemaAttribute = ForClass.GetCustomAttributes(SPConstants.CA_SP_LIST_SUBCLASS);
            if (schemaAttribute != null)
                {
                // BaseType takes precedence: ServerTemplate is used only when BaseType is null, so
                // at most one of the two is added.
                if (!schemaAttribute[SPConstants.PROP_BASE_TYPE].IsNull)
                    {
                    IECProperty basePropType = ForClass[SPConstants.PROP_BASE_TYPE];
                    whereCriteria.Add(new PropertyExpression(RelationalOperator.EQ, basePropType, schemaAttribute[SPConstants.PROP_BASE_TYPE]));
                    }
                else if (!schemaAttribute[SPConstants.PROP_SERVER_TEMPLATE].IsNull)
                    {
                    IECProperty serverTempProp = ForClass[SPConstants.PROP_SERVER_TEMPLATE];
                    whereCriteria.Add(new PropertyExpression(RelationalOperator.EQ, serverTempProp, schemaAttribute[SPConstants.PROP_SERVER_TEMPLATE]));
                    }
                // Hidden is checked on its own and can be added alongside either of the others.
                // Every added filter tests equality against the attribute's value.
                if (!schemaAttribute[SPConstants.PROP_HIDDEN].IsNull)
                    {
                    IECProperty hidden = ForClass[SPConstants.PROP_HIDDEN];
                    whereCriteria.Add(new PropertyExpression(RelationalOperator.EQ, hidden, schemaAttribute[SPConstants.PROP_HIDDEN]));
                    }
                }
            }
        }
    }
