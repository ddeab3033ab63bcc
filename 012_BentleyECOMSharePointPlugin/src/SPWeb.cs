using System;
using System.Xml;
using System.Collections.Generic;
using System.Net;

using System.Xml.XPath;
using System.IO;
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
	class SPWeb : SPBaseClass
		{
		/// <summary>
		/// Initializes a new instance of the <see cref="SPWeb"/> class.
		/// </summary>
		public SPWeb ()
			{
			RequiredProperties = new string[] { SPConstants.PROP_URL };
			}

		/// <summary>
		/// Retrieves a collection of ECInstances
		/// </summary>
		/// <param name="connection">The connection.</param>
		/// <param name="whereCriteria">The where criteria.</param>
		/// <param name="loadModifiers">The load modifiers.</param>
		/// <returns></returns>
		internal override List<IECInstance> GetItems (RepositoryConnection connection, WhereCriteria whereCriteria, LoadModifiers loadModifiers)
			{
			Webs ws = CreateService (connection);
			XmlElement vw = ws.GetWeb (".") as XmlElement;

			List<IECInstance> instanceList = new List<IECInstance> ();
			IECInstance instance = ParseElementToInstance (vw, ForClass.Schema);

			instance.InstanceId = vw.GetAttribute (SPConstants.PROP_URL);
			m_response[ForClass.Name + ":" + instance.InstanceId] = vw;
			instanceList.Add (instance);

			return instanceList;
			}

		/// <summary>
		/// Retrieve a dictionary mapping content type IDs to some kind of related file
		/// </summary>
		/// <param name="connection">The connection.</param>
		/// <returns></returns>
		internal Dictionary <string, string> GetContentTypeTemplates (RepositoryConnection connection)
			{
			Webs ws = CreateService (connection);
			Dictionary<string, string> contentTypeMap = new Dictionary<string, string> ();
			string contentType = GetContentType (ws, SPConstants.CONTENT_TYPE_DESIGN_DOCUMENT);
			if (null != contentType)
				contentTypeMap["DesignDocument"] = contentType;
			contentType = GetContentType (ws, SPConstants.CONTENT_TYPE_AUTOCAD_DOC);
			if (null != contentType)
				contentTypeMap["AutoCAD"] = contentType;
			return contentTypeMap;
			}

		/// <summary>
		/// Get the Web items.
		/// </summary>
		/// <returns></returns>
		internal XmlElement GetItems (RepositoryConnection connection)
			{
			Webs ws = CreateService (connection);
			XmlElement vw = ws.GetWeb (".") as XmlElement;
			return vw;
			}

		/// <summary>
		/// Query The Web.  Should not do anything, as Web items are self-contained.
		/// </summary>
		/// <param name="query">The query.</param>
		/// <param name="results">The results.</param>
		/// <param name="forClass">The class for which to retrieve items.</param>
		/// <param name="relationshipClass">The relationship class.</param>
		/// <param name="response">The response.</param>
		internal override WhereCriteria GetExpressionsFromRelated (ECQuery query, List<IECInstance> results, Bentley.ECObjects.Schema.IECClass forClass,
			IECRelationshipClass relationshipClass, Dictionary<string, XmlNode> response)
			{
			return new WhereCriteria ();
			}

		/// <summary>
		/// Get the ECExpression from an IECInstanceId.
		/// </summary>
		/// <param name="instanceIdExpr">The ECInstanceIdExpression containing the query items.</param>
		/// <returns></returns>
		internal override WhereCriteria GetPropertyExpressionFromInstanceId (ECInstanceIdExpression instanceIdExpr)
			{
			throw new Exception ("The method or operation is not implemented.");
			}
		/// <summary>
		/// Get the PropertyExpression from an IMonikerExpressionSet.
		/// </summary>
		/// <param name="connection">The connection.</param>
		/// <param name="monikerExpr">The moniker expression.</param>
		/// <returns></returns>
		internal override WhereCriteria GetPropertyExpressionFromMoniker (RepositoryConnection connection, MonikerExpression monikerExpr)
			{
			IECProperty prop = ForClass[SPConstants.PROP_URL];

			// Convert moniker set
			WhereCriteria propertyExpression = new WhereCriteria ();

			foreach (string value in monikerExpr.MonikerSet)
				{
				PropertyExpression expression = new PropertyExpression (RelationalOperator.EQ, prop, value);
				propertyExpression.Add (expression);
				if (propertyExpression.Count > 1)
					{
					propertyExpression.SetLogicalOperatorBefore (propertyExpression.Count - 1, LogicalOperator.OR);
					}
				}
			return propertyExpression;
			}

		private string GetContentType (Webs webService, string contentType)
			{
			XmlNamespaceManager nm = new XmlNamespaceManager (new NameTable ());
			nm.AddNamespace ("sps", "http://schemas.microsoft.com/sharepoint/soap/");

			try
				{
				XmlNode contentTypeNode = webService.GetContentType (contentType);

				if (null == contentTypeNode)
					return null;

				XmlElement docTemplate = contentTypeNode.SelectSingleNode (@"sps:DocumentTemplate", nm) as XmlElement;
				if (null == docTemplate)
					{
					return null;
					}
				if (!docTemplate.HasAttribute ("TargetName"))
					{
					return null;
					}
				string templateTarget = docTemplate.GetAttribute ("TargetName");
				string templateDoc = contentTypeNode.Attributes["Name"].Value + "/" + Path.GetFileName (templateTarget);

				return templateDoc;
				}
			catch
				{
				return null;
				}
			}

		private Webs CreateService (RepositoryConnection connection)
			{
			Webs ws = new Webs ();
			ICredentials credentials = SharePointRepositoryProvider.GetNetworkCredentials (connection);
			if (null == credentials)
				{
				throw ThrowingPolicy.Apply (new ClosedRepositoryException (connection.Session, connection.RepositoryIdentifier));
				}

			ws.Url = connection.RepositoryIdentifier.Location + "/_vti_bin/Webs.asmx";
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
