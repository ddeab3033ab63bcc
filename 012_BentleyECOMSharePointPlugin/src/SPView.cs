using System;
using System.Xml;
using System.Collections.Generic;
using System.Net;
using System.Xml.XPath;
using Bentley.Logging;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;
using Bentley.Exceptions;
using Bentley.SharePoint.WebServices;
using Bentley.ECSystem.Repository;

namespace Bentley.ECOM.SharePointPlugin
	{
	class SPView : SPBaseClass
		{
		/// <summary>
		/// Retrieves a collection of ECInstances
		/// </summary>
		/// <param name="connection">The connection.</param>
		/// <param name="whereCriteria">The where criteria.</param>
		/// <param name="loadModifiers">The load modifiers.</param>
		/// <returns></returns>
		internal override List<IECInstance> GetItems (RepositoryConnection connection, WhereCriteria whereCriteria, LoadModifiers loadModifiers)
			{
			for (int i = 0; i < whereCriteria.Count; i++)
				{
				WhereCriterion where = whereCriteria[i];
				Expression expr = where as Expression;
				if (null == expr)
					continue;
				if (expr is ECInstanceIdExpression)
					{
					// Convert the expression into a PropertyExpression
					WhereCriteria newWhereCriteria = GetPropertyExpressionFromInstanceId (expr as ECInstanceIdExpression);
					List<IECInstance> results = new List<IECInstance> ();
					for (int j = 0; j < newWhereCriteria.Count; j++)
						{
						Expression e = newWhereCriteria[j] as Expression;
						// The type and value are here
						results.AddRange (GetView (connection, newWhereCriteria, e.RightSideString));
						}
					return results;
					}
				if (expr.LeftSideString == SPConstants.PROP_NAME && expr.Operator == RelationalOperator.EQ)
					{
					return GetView (connection, whereCriteria, expr.RightSideString);
					}
				else if (expr.LeftSideString == SPConstants.PROP_DEFAULT_VIEW && expr.Operator == RelationalOperator.EQ && expr.RightSideString == "True")
					{
					return GetView (connection, whereCriteria, null);
					}
				else if (expr.LeftSideString == SPConstants.PROP_DISPLAY_NAME && expr.Operator == RelationalOperator.EQ)
					{
					// when getting views with the where contraint first retrieve all views and then compare the display name for matching
					List<IECInstance> viewInstanceList= GetViewCollection(connection, whereCriteria);
					List<IECInstance> matchingViewInstanceList = new List<IECInstance> ();
					foreach (IECInstance ecInstance in viewInstanceList)
						{
						if (ecInstance[SPConstants.PROP_DISPLAY_NAME].StringValue != expr.RightSideString)
							continue;					

						string[] ids = new string[1];
						ids[0] = ecInstance.InstanceId;
						ECInstanceIdExpression instanceIdExpr = new ECInstanceIdExpression (ids);

				 		GetPropertyExpressionFromInstanceId (instanceIdExpr);

						matchingViewInstanceList.AddRange (
						GetView (connection, whereCriteria, ecInstance[SPConstants.PROP_NAME].StringValue)
						);
						}

					return matchingViewInstanceList;
					}

				}
			return GetViewCollection (connection, whereCriteria);
			}


		/// <summary>
		/// Get the ECExpression from an IECInstanceId.
		/// </summary>
		/// <param name="instanceIdExpr">The ECInstanceIdExpression containing the query items.</param>
		/// <returns></returns>
		internal override WhereCriteria GetPropertyExpressionFromInstanceId (ECInstanceIdExpression instanceIdExpr)
			{
			// Convert InstanceId to expression
			WhereCriteria propertyExpression = new WhereCriteria ();
			IECProperty instanceIdProp = ForClass[SPConstants.PROP_NAME];		// ID refers to the '<listId>:<title>' type fields
			List<string> idStringList = new List<string> ();
			foreach (string instanceId in instanceIdExpr.InstanceIdSet)
				{
				string[] idStr = instanceId.Split (':');
				if (2 == idStr.Length)
					{
					idStringList.Add (idStr[0]);
					PropertyExpression expression = new PropertyExpression (RelationalOperator.EQ, instanceIdProp, idStr[1]);
					propertyExpression.Add (expression);
					}
				}

			Query.ExtendedDataValueSetter[SPConstants.EXT_DATA_DOCLIB_LIST] = idStringList;
			return propertyExpression;
			}

		/// <summary>
		/// Query the views.  Not supported for views.
		/// </summary>
		/// <param name="query">The query.</param>
		/// <param name="results">The results.</param>
		/// <param name="forClass">The class for which to retrieve items.</param>
		/// <param name="relationshipClass">The relationship class.</param>
		/// <param name="response">The response.</param>
		internal override WhereCriteria GetExpressionsFromRelated (ECQuery query, List<IECInstance> results, Bentley.ECObjects.Schema.IECClass forClass,
			IECRelationshipClass relationshipClass, Dictionary<string, XmlNode> response)
			{
			throw new Exception ("The method or operation is not implemented.");
			}

		/// <summary>
		/// Returns a collection of IECInstances of a given view.
		/// </summary>
		/// <param name="connection">The connection.</param>
		/// <param name="whereCriteria">The where criteria.</param>
		/// <param name="viewId">The id of the view to retrieve.</param>
		/// <returns></returns>
		private List<IECInstance> GetView (RepositoryConnection connection, WhereCriteria whereCriteria, string viewId)
			{
			// Check for a doclib query
			if (!Query.ExtendedData.ContainsKey (SPConstants.EXT_DATA_DOCLIB_LIST))
				{
				return new List<IECInstance> ();
				}

			Lists service = CreateListService (connection);
			List<string> idStringList = Query.ExtendedData[SPConstants.EXT_DATA_DOCLIB_LIST] as List<string>; // Should only be 1
			XmlElement view = service.GetListAndView (idStringList[0], viewId) as XmlElement;
			
			//create the namespace manager used to define an xpath to all descending Field nodes
			XmlNamespaceManager nm = new XmlNamespaceManager (new NameTable ());
			nm.AddNamespace ("sps", "http://schemas.microsoft.com/sharepoint/soap/");

			XmlElement viewItem = view.SelectSingleNode (@"//sps:View", nm) as XmlElement;

			List<IECInstance> instanceList = new List<IECInstance> ();
			IECInstance instance = ParseElementToInstance (viewItem, ForClass.Schema);

			instance.InstanceId = idStringList[0] + ":" + instance[SPConstants.PROP_NAME].StringValue;
			m_response[ForClass.Name + ":" + instance.InstanceId] = viewItem;

			ECArrayValue fields = instance["ViewFields"] as ECArrayValue;
			Bentley.ECObjects.Schema.IECRelationshipClass fieldRelationshipClass = ForClass.Schema.GetClass (SPConstants.REL_CLASS_FIELD_IN_VIEW) as Bentley.ECObjects.Schema.IECRelationshipClass;
			for (int i = 0; i < fields.Count; i++)
				{
				string fieldName = fields[i].StringValue;
				// Get the individual fields
				XmlElement field = view.SelectSingleNode (@"//sps:Fields/sps:Field[@Name='" + fieldName + "']", nm) as XmlElement;
				if (field == null)
					continue;

				IECInstance fieldInstance = ParseElementToInstance (field, ForClass.Schema);
				fieldInstance.InstanceId = fieldInstance[SPConstants.PROP_ID].StringValue;
				instance.GetRelationshipInstances ().Add (fieldRelationshipClass, RelatedInstanceDirection.Forward,
				  fieldInstance, instance.InstanceId + "_" + i.ToString ());
				}
			instanceList.Add (instance);

			return instanceList;
			}

		/// <summary>
		/// Gets the view collection.
		/// </summary>
		/// <param name="connection">The connection.</param>
		/// <param name="whereCriteria">The where criteria.</param>
		/// <returns></returns>
		private List<IECInstance> GetViewCollection (RepositoryConnection connection, WhereCriteria whereCriteria)
			{
			List<IECInstance> instanceList = new List<IECInstance> ();
			if (!Query.ExtendedData.ContainsKey (SPConstants.EXT_DATA_DOCLIB_LIST))		// List is obtained from the Tied-to relationships
				{
				// Retrieve the views of every cached list
				ListCache cache = ListCache.GetInstance (connection);
				XmlNode xmlns = cache.Get ();
				foreach (XmlElement list in xmlns)
					{
					instanceList.AddRange (GetViewCollection (connection, whereCriteria, list.GetAttribute ("Name")));
					}
				}
			else
				{
				// Get the particular list they specified
				List<string> idStringList = Query.ExtendedData[SPConstants.EXT_DATA_DOCLIB_LIST] as List<string>; // Should only be 1
				foreach (string idString in idStringList)
					{
					instanceList.AddRange (GetViewCollection (connection, whereCriteria, idString));
					}
				}
			return instanceList;
			}

		/// <summary>
		/// Gets the view collection for the associated list
		/// </summary>
		/// <param name="connection">The connection.</param>
		/// <param name="whereCriteria">The where criteria.</param>
		/// <param name="listId">The id of the list</param>
		/// <returns></returns>
		private List<IECInstance> GetViewCollection (RepositoryConnection connection, WhereCriteria whereCriteria, string listId)
			{
			Views service = CreateService (connection);
			XmlNode fl = service.GetViewCollection (listId) as XmlElement;

			List<IECInstance> instanceList = new List<IECInstance> ();
			foreach (XmlElement item in fl)
				{
				IECInstance instance = ParseElementToInstance (item, ForClass.Schema);
				instance.InstanceId = listId + ":" + instance[SPConstants.PROP_NAME].StringValue;
				instanceList.Add (instance);
				}

			return instanceList;
			}


		/// <summary>
		/// Create a Views Webservice to be used by the Web Project to interface with SharePoint.
		/// </summary>
		/// <param name="connection">The connection associated to the repository.</param>
		/// <returns></returns>
		private Views CreateService (RepositoryConnection connection)
			{
			ICredentials credentials = SharePointRepositoryProvider.GetNetworkCredentials (connection);
			if (null == credentials)
				{
				throw ThrowingPolicy.Apply (new ClosedRepositoryException (connection.Session, connection.RepositoryIdentifier));
				}

			Views ws = new Views ();
			ws.Url = connection.RepositoryIdentifier.Location + "/_vti_bin/Views.asmx";

			string hash = null;
			if (connection.ExtendedData.ContainsKey (SPConstants.ECSESSION_CREDENTIALHASH))
				{
				hash = connection.ExtendedData[SPConstants.ECSESSION_CREDENTIALHASH] as string;
				}

			WebRequestConfiguration.ApplySettings (ws, hash, credentials);

			return ws;
			}


		/// <summary>
		/// Create a list service
		/// </summary>
		/// <param name="connection">The connection associated to the repository.</param>
		/// <returns>WebService object</returns>
		internal global::Lists CreateListService (RepositoryConnection connection)
			{
			ICredentials credentials = SharePointRepositoryProvider.GetNetworkCredentials (connection);
			if (null == credentials)
				{
				throw ThrowingPolicy.Apply (new ClosedRepositoryException (connection.Session, connection.RepositoryIdentifier));
				}
			var ws = new global::Lists ();

			ws.Url = connection.RepositoryIdentifier.Location + "/_vti_bin/Lists.asmx";

			string hash = null;
			if (connection.ExtendedData.ContainsKey (SPConstants.ECSESSION_CREDENTIALHASH))
				{
				hash = connection.ExtendedData[SPConstants.ECSESSION_CREDENTIALHASH] as string;
				}

			WebRequestConfiguration.ApplySettings (ws, hash, credentials);

			return ws;
			}
		}
	}
