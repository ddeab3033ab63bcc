/*
 * Handles SharePoint site users. GetItems calls the site's UserGroup web service, turns each
 * returned user element into an EC instance whose instance id is its ID attribute, and caches the
 * element in the shared response map. The two criteria builders produce equality terms joined by
 * Or, which the base class renders as CAML.
 */
using System.Collections.Generic;

using System.Xml;
using System.Net;
using System.Web.Services.Protocols;

using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

using Bentley.ECSystem;
using Bentley.ECSystem.Repository;

using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;

using Bentley.Exceptions;

using Bentley.SharePoint.WebServices;

namespace Bentley.ECOM.SharePointPlugin
{
    internal class SPUser : SPBaseClass
    {
        internal override List<IECInstance> GetItems(RepositoryConnection connection, WhereCriteria whereCriteria, LoadModifiers loadModifiers)
        {

            // Without stored credentials, the connection is treated as closed.
            ICredentials credentials = SharePointRepositoryProvider.GetNetworkCredentials(connection);
            if (credentials == null)
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));

            UserGroup webService = new UserGroup();
            // The web service address is derived from the repository location.
            webService.Url = string.Format("{0}/_vti_bin/UserGroup.asmx", connection.RepositoryIdentifier.Location);

            string credentialsHash = null;

            // An optional credential hash from the connection's extended data is passed along with
            // the credentials when the request settings are applied.
            if (connection.ExtendedData.ContainsKey(SPConstants.ECSESSION_CREDENTIALHASH))
                credentialsHash = connection.ExtendedData[SPConstants.ECSESSION_CREDENTIALHASH] as string;

            WebRequestConfiguration.ApplySettings(webService, credentialsHash, credentials);

            // The where criteria and load modifiers are not consulted here; every user element the
            // service returns is parsed.
            XmlNode xmlNodeResult = webService.GetUserCollectionFromSite().FirstChild;

            List<IECInstance> instances = new List<IECInstance>();

            foreach (XmlElement mainChild in xmlNodeResult)
            {

                IECInstance instance = ParseElementToInstance(mainChild, this.ForClass.Schema);
                instance.InstanceId = mainChild.GetAttribute("ID");

                // The cache key matches the shape GetValueFromResponse looks up.
                m_response[ForClass.Name + ":" + instance.InstanceId] = mainChild;
                
                instances.Add(instance);
            }

            return instances;
        }

        internal override WhereCriteria GetExpressionsFromRelated(ECQuery query, List<IECInstance> results, IECClass forClass,
            IECRelationshipClass relationshipClass, Dictionary<string, XmlNode> response)
        {
            WhereCriteria whereCriteria = new WhereCriteria();

            IECProperty property = null;
            string relatedId = null;

            // The relationship name selects which property of forClass points at a user and which
            // user property it matches. Editor and modifier links match on user name, creator
            // links match on user name, and checked-out-by links match on ID. Any other
            // relationship yields empty criteria.
            if (relationshipClass.Name == SPConstants.REL_CLASS_FOLDER_EDITOR
                || relationshipClass.Name == SPConstants.REL_CLASS_DOCUMENT_MODIFIER)
            {
                property = forClass[SPConstants.PROP_EDITOR];
                relatedId = SPConstants.PROP_NAME;
            }
            else if (relationshipClass.Name == SPConstants.REL_CLASS_DOCUMENT_CREATOR)
            {
                property = forClass[SPConstants.PROP_AUTHOR];
                relatedId = SPConstants.PROP_NAME;
            }
            else if (relationshipClass.Name == SPConstants.REL_CLASS_DOCUMENT_CHECKED_OUT_BY)
            {
                property = forClass[SPConstants.PROP_CHECK_OUT_USER_ID];
                relatedId = SPConstants.PROP_ID;
            }

            if (relatedId == null)
                return whereCriteria;

            foreach (IECInstance instance in results)
            {
                // Adds one equality term per related user, joined by Or; for example, users A and
                // B give Editor = A Or Editor = B.
                PropertyExpression expr = new PropertyExpression(RelationalOperator.Equal, property, instance[relatedId]);
                whereCriteria.Add(expr);
                if (whereCriteria.Count > 1)
                {
                    whereCriteria.SetLogicalOperatorBefore(whereCriteria.Count - 1, LogicalOperator.Or);
                }
            }
            return whereCriteria;
        }


        /**
         * Returns a where clause with comparison of property id with the ids of the instances in the list
         */
        internal override WhereCriteria GetPropertyExpressionFromInstanceId(ECInstanceIdExpression instanceIdExpr)
        {
            // Each requested id becomes an equality term on "ID", joined by Or; an empty id set
            // gives empty criteria.
            IECProperty idProperty = ForClass["ID"];

            WhereCriteria whereCriteria = new WhereCriteria();
            foreach (string id in instanceIdExpr.InstanceIdSet)
            {
                PropertyExpression idPropExpr = new PropertyExpression(RelationalOperator.Equal, idProperty, id);

                whereCriteria.Add(idPropExpr);
                if (whereCriteria.Count > 1)
                {
                    whereCriteria.SetLogicalOperatorBefore(whereCriteria.Count - 1, LogicalOperator.Or);
                }
            }
            return whereCriteria;
        }
    }
}
