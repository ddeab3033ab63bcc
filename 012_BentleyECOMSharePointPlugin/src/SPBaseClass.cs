/*
 * Abstract base for handlers that read EC instances from SharePoint. It holds the target EC class,
 * the current query, a list of required property names and a response cache that derived classes
 * fill with fetched XML nodes, keyed "ClassName:InstanceId". Derived classes fetch items and turn
 * instance ids and relationships into where criteria. The base renders those criteria as CAML
 * query XML through ParseWhereClauseToCAML and GetCriterionNode, which call each other for nested
 * criteria, id sets, monikers and array values. ParseElementToInstance maps an XML element into a
 * new instance and reads Query's select clause, so Query must be set before parsing. Write and
 * lock operations throw NotSupportedException unless the caller's ignore flag is set.
 */
using System;
using System.Collections.Generic;

using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

using Bentley.ECSystem;
using Bentley.ECSystem.Repository;

using Bentley.Exceptions;
using System.Xml;

namespace Bentley.ECOM.SharePointPlugin
{
    abstract internal class SPBaseClass
    {
        internal SPBaseClass()
        {
            // Starting with an empty array lets the required-property loop in
            // ParseElementToInstance run zero times without a null check.
            m_requiredProperties = new string[0];
            m_response = new Dictionary<string, XmlNode>();

        }

        private IECClass m_forClass;
        public IECClass ForClass
        {
            get { return m_forClass; }
            set { m_forClass = value; }
        }

        private ECQuery m_query;
        public ECQuery Query
        {
            get { return m_query; }
            set { m_query = value; }
        }

        /// <summary>
        /// Keys are ForClass.Name + ":" + instance id; GetValueFromResponse reads entries back with
        /// the same key shape.
        /// </summary>
        protected Dictionary<string, XmlNode> m_response;
        public Dictionary<string, XmlNode> Response
        {
            get { return m_response; }
            set { m_response = value; }
        }

        private IECInstance m_instance;
        public IECInstance Instance
        {
            get { return m_instance; }
            set { m_instance = value; }
        }

        /// <summary>
        /// Names of properties that ParseElementToInstance fills even when the query's select
        /// clause does not include them.
        /// </summary>
        private string[] m_requiredProperties;
        public string[] RequiredProperties
        {
            get { return m_requiredProperties; }
            set { m_requiredProperties = value; }
        }

        #region abstract methods
        internal abstract List<IECInstance> GetItems(RepositoryConnection connection, WhereCriteria whereCriteria, LoadModifiers loadModifiers);

        internal abstract WhereCriteria GetPropertyExpressionFromInstanceId(ECInstanceIdExpression instanceIdExpr);

        internal abstract WhereCriteria GetExpressionsFromRelated(ECQuery query, List<IECInstance> results, IECClass forClass,
            IECRelationshipClass relationshipClass, Dictionary<string, XmlNode> response);
        #endregion

        #region virtual methods that may be overriden by derived classes

        /// <summary>
        /// The default rejects moniker criteria. GetCriterionNode calls this with a null
        /// connection, so an override reached from CAML rendering must not depend on the
        /// connection.
        /// </summary>
        internal virtual WhereCriteria GetPropertyExpressionFromMoniker(RepositoryConnection connection, MonikerExpression moniker)
        {
            throw ThrowingPolicy.Apply(new NotSupportedException());
        }

        internal virtual bool NeedsEvaluation
        {
            get { return true; }
        }


        /// <summary>
        /// By default the base reports that nothing exists; only overrides can report true.
        /// </summary>
        internal virtual bool Exists(RepositoryConnection connection)
        {
            return false;
        }


        #endregion
        #region helper functions that are simply using the abstract/virtual methods above
        /// <summary>
        /// Only the instance-id part of each key is kept and the class part is dropped; the
        /// resulting id set goes to the derived class's id-to-criteria translation.
        /// </summary>
        internal WhereCriteria GetPropertyExpressionFromECKey(ECKeyExpression keyExpression)
        {
            List<string> instanceIds = new List<string>();
            foreach (ECKey key in keyExpression.ECKeySet)
                instanceIds.Add(key.InstanceId);
            ECInstanceIdExpression instIdExpr = new ECInstanceIdExpression(instanceIds.ToArray());
            return GetPropertyExpressionFromInstanceId(instIdExpr);
        }

        /// <summary>
        /// The default returns every property of the given class, added one by one to a new list.
        /// </summary>
        internal virtual IEnumerable<IECProperty> GetRelatedWhereProperties(IECClass forClass)
        {
            List<IECProperty> properties = new List<IECProperty>();
            foreach (IECProperty prop in forClass)
            {
                properties.Add(prop);
            }
            return properties;
        }

        internal virtual void Update(RepositoryConnection connection, ChangeSet changeSet, WriteModifiers writeModifiers, string comments,
            Bentley.EC.Persistence.Operations.UpdateOperation updateOperation, Bentley.EC.Persistence.Operations.ManageLockOperation manageLockOperation,Bentley.Collections.IExtendedParameters extendedParameters)
        {
            // When the operation allows it, an unsupported update is skipped silently; otherwise
            // the NotSupportedException goes through ThrowingPolicy.
            if (updateOperation.IgnoreIfNotSupported)
                return;

            throw ThrowingPolicy.Apply(new NotSupportedException());
        }

        internal virtual void ObtainLock(RepositoryConnection connection, bool ignoreIfNotSupported)
        {
            if (ignoreIfNotSupported)
                return;
            throw ThrowingPolicy.Apply(new NotSupportedException());
        }

        internal virtual void ManageLock(RepositoryConnection connection, Bentley.EC.Persistence.Operations.ManageLockOperation manageLockOperation, string comments)
        {
            if (manageLockOperation.IgnoreIfNotSupported)
                return;
            throw ThrowingPolicy.Apply(new NotSupportedException());
        }

        internal virtual void Insert(RepositoryConnection connection, WriteModifiers writeModifiers, string comments,
            Bentley.EC.Persistence.Operations.InsertOperation insertOperation)
        {
            if (insertOperation.IgnoreIfNotSupported)
                return;
            throw ThrowingPolicy.Apply(new NotSupportedException());
        }

        internal virtual void Delete(RepositoryConnection connection, bool ignoreIfNotSupported)
        {
            if (ignoreIfNotSupported)
                return;
            throw ThrowingPolicy.Apply(new NotSupportedException());
        }

        /// <summary>
        /// Unlike the other write defaults, this one has no ignore flag and always throws.
        /// </summary>
        internal virtual void SetFileDescriptor(RepositoryConnection connection, bool refresh)
        {
            throw ThrowingPolicy.Apply(new NotSupportedException());
        }

        #endregion
        #region helper functions that parse the xml provided and setup ECInstances
        /**
         * Parse a XmlElement resultant of a SharePoint request to a IECInstance, 
         * provided a ECSchema for the class represented in the element and a list of selected properties
         * to be used as filling criteria for the instances returned
         */
        protected IECInstance ParseElementToInstance(XmlElement element, IECSchema schema)
        {
            // The element's tag name is used as the EC class name, so the tag must match a class
            // in the schema or the overload returns null.
            string identifier = element.Name;
            return ParseElementToInstance(identifier, element, schema);
        }
        /// <summary>
        /// Similar as above but allows to specify the class name of the element explicitly
        /// </summary>
        /// <param name="className">Name of the class </param>
        /// <param name="element">Xml element result of SharePoint query</param>
        /// <param name="schema">Given EC schema</param>
        /// <returns></returns>

        protected IECInstance ParseElementToInstance(string className, XmlElement element, IECSchema schema)
        {
            // A null name, or a name the schema does not know, produces null rather than an
            // instance.
            if (className == null)
                return null;

            IECClass ecClass = schema.GetClass(className);

            if (ecClass == null)
                return null;


            IECInstance retInstance = ecClass.CreateInstance();

            List<IECProperty> properties;
            // With select-all, every property of the new instance's class is read; otherwise the
            // query's own selected-property list is used.
            if (m_query.SelectClause.SelectAllProperties)
            {
                properties = new List<IECProperty>();
                foreach (IECProperty prop in retInstance.ClassDefinition)
                    properties.Add(prop);
            }
            else
            {
                properties = m_query.SelectClause.SelectedProperties;
            }

            // Required properties missing from the list are appended, so they are filled even when
            // the select clause omits them.
            foreach (string requiredPropName in m_requiredProperties)
            {
                IECProperty requiredProp = ecClass[requiredPropName];
                if (!properties.Contains(requiredProp))
                    properties.Add(requiredProp);
            }

            // The SharePoint SOAP namespace is registered under the prefix "sps" so the XPath
            // lookups below can match namespaced child elements.
            XmlNamespaceManager nsmgr = new XmlNamespaceManager(new NameTable());
            nsmgr.AddNamespace("sps", "http://schemas.microsoft.com/sharepoint/soap/");

            foreach (IECProperty prop in properties)
            {
                // Each property is resolved again by name on the target class; names that class
                // does not define are skipped.
                IECProperty curProperty = ecClass[prop.Name];

                if (curProperty == null)
                    continue;

                //complex properties require handler depending on XML structure

                //if it is an array, things are more complex. There are two types of arrays that we are currently supporting
                // - string lists
                // - complex types
                // both of the types require additional information about the name of the element and attributes (if any)
                if (curProperty.Type is ECArrayType)
                {
                    // An array's container element is looked up first in the sps namespace and
                    // then without a namespace; if neither exists, the array is set to null.
                    XmlNode node = element.SelectSingleNode("sps:" + curProperty.Name, nsmgr);

                    if (node == null)
                    {
                        node = element.SelectSingleNode(curProperty.Name);

                        if (node == null)
                        {
                            retInstance[curProperty.Name].SetToNull();
                            continue;
                        }
                    }

                    IECInstance arrayCADef = curProperty.GetCustomAttributes(SPConstants.CA_SP_ARRAY_XML_DEF);
                    ECArrayType arrayType = curProperty.Type as ECArrayType;
                    // An array can be read only if it has an array-XML-definition custom attribute
                    // or struct elements; any other array is set to null.
                    if (arrayCADef == null && !(arrayType.ElementType is ECClass))
                    {
                        retInstance[curProperty.Name].SetToNull();
                        continue;
                    }

                    IECArrayValue arrayValue = retInstance[curProperty.Name] as IECArrayValue;

                    if (arrayCADef != null)
                    {
                        // With the custom attribute, each sps child named ElementName adds one
                        // entry, taken from its AttributeName attribute. For example, with
                        // ElementName "Item" and AttributeName "V", children <Item V="a"/><Item
                        // V="b"/> give two entries, "a" and "b".
                        string elementName = arrayCADef["ElementName"].StringValue;
                        string attributeName = arrayCADef["AttributeName"].StringValue;

                        XmlNodeList nodeList = node.SelectNodes("sps:" + elementName, nsmgr);

                        foreach (XmlNode childNode in nodeList)
                        {
                            // A child without the attribute still adds an entry, which
                            // SetPropertyValue sets to null.
                            XmlAttribute attribute = childNode.Attributes[attributeName];

                            IECPropertyValue pv = arrayValue.Add();
                            SetPropertyValue(pv.Type, pv, attribute);
                        }
                        continue;
                    }
                    

                    // For struct arrays, each child element named after the struct class becomes
                    // one struct entry. Children are matched in the sps namespace first and, if
                    // none are found, without a namespace.
                    ECClass typeClass = arrayType.ElementType as ECClass; //structure element specification for the nodes inside the list

                    XmlNodeList elementList = node.SelectNodes("sps:" + typeClass.Name, nsmgr);
                    if (elementList.Count == 0) //if the provided element doesnt have namespace
                        elementList = node.SelectNodes(typeClass.Name);

                    foreach (XmlNode complexPropNode in elementList)
                    {
                        IECStructValue structVal = arrayValue.Add() as IECStructValue;
                        foreach (IECProperty complexProp in typeClass)
                        {
                            // Every struct member is read from the attribute of the same name on
                            // that child; a missing attribute gives a null member.
                            XmlAttribute attribute = complexPropNode.Attributes[complexProp.Name];

                            SetPropertyValue(complexProp.Type, structVal[complexProp.Name], attribute);
                        }

                    }
                    continue;//avoids executing at the end

                }
                // if it is just a property of type string and none of the properties before
                XmlAttribute attr = element.GetAttributeNode(prop.Name);

                // Scalar properties come from the element's attribute of the same name; a missing
                // attribute gives null.
                SetPropertyValue(curProperty.Type, retInstance[prop.Name], attr);
            }

            return retInstance;
        }

        /// <summary>
        /// Returns the named attribute of a cached node, so it depends on GetItems having stored
        /// that class/id pair in the response map earlier.
        /// </summary>
        protected string GetValueFromResponse(Dictionary<string, XmlNode> response, string instanceId, string valueName)
        {
            XmlNode node = response[ForClass.Name + ":" + instanceId];

            if (node == null)
                throw ThrowingPolicy.Apply(new ArgumentOutOfRangeException());

            if (node != null)
                return node.Attributes[valueName].Value;

            return null;
        }

        /// <summary>
        /// Converts attribute text according to the EC type. A missing attribute sets the value to
        /// null. Boolean, integer and DateTime values are parsed, and text that fails to parse
        /// leaves the value unchanged; for example, "yes" for a boolean is skipped. Binary values
        /// keep the raw text as their native value, and any other type is stored as a string.
        /// </summary>
        private void SetPropertyValue(IECType type, IECPropertyValue propVal, XmlAttribute attr)
        {
            if (attr == null)
            {
                propVal.SetToNull();
                return;
            }
            if (type == ECObjects.ECObjects.BooleanType)
            {
                bool lolo;
                if (!Boolean.TryParse(attr.Value, out lolo))
                    return;
                propVal.NativeValue = lolo;
                return;
            }
            if (type == ECObjects.ECObjects.IntegerType)
            {
                int intVal;
                if (!int.TryParse(attr.Value, out intVal))
                    return;
                propVal.IntValue = intVal;
                return;
            }
            if (type == ECObjects.ECObjects.DateTimeType)
            {
                DateTime dateTime;
                if (!DateTime.TryParse(attr.Value, out dateTime))
                    return;
                propVal.NativeValue = dateTime;
                return;
            }
            if (type == ECObjects.ECObjects.BinaryType)
            {
                propVal.NativeValue = attr.Value;
                return;
            }
            propVal.StringValue = attr.Value; //just treat it as a string
        }

        #endregion

        #region helper functions for parsing WhereClauses to CAML
        /// <summary>
        /// Folds criteria from left to right into a single CAML tree. For terms A op1 B op2 C:
        /// after B the list holds op1(A,B), and after C it holds op2(op1(A,B),C). At most one node
        /// remains after each step, and that node is the result.
        /// </summary>
        internal XmlNode ParseWhereClauseToCAML(WhereCriteria whereCriteria, XmlNode ndQuery)
        {
            List<XmlNode> list = new List<XmlNode>();

            for (int i = 0; i < whereCriteria.Count; ++i)
            {
                WhereCriterion whereCriterion = whereCriteria[i];

                // Create the node for the current WhereCriterion 
                XmlNode ndW = this.GetCriterionNode(whereCriterion, ndQuery);

                // Insert the current node at the beginning of the list
                list.Insert(0, ndW);

                // If we already have two nodes in the list, join them using the operator
                if (list.Count > 1)
                {
                    // What logical operator comes before the current WhereCriterion
                    LogicalOperator lop = whereCriteria.GetLogicalOperatorBefore(i);
                    // Create the Join node using the logical operator
                    XmlNode join = ndQuery.OwnerDocument.CreateNode(XmlNodeType.Element, lop == LogicalOperator.And ? "And" : "Or", "");


                    // Fetch the children nodes from the given node list
                    XmlNode leftNode = list[0];
                    XmlNode rightNode = list[1];

                    // We only need to remove two nodes; the ones we joined above and put at the front of the list
                    list.RemoveAt(1);
                    // Index 1 is removed before index 0 so that the first removal does not shift
                    // the second node's position.
                    list.RemoveAt(0);

                    // Insert the children nodes in the join node
                    join.AppendChild(rightNode);
                    // The earlier node is appended first, so the join's children keep the original
                    // criteria order.
                    join.AppendChild(leftNode);

                    // Insert the new join node at the beginning of the list
                    list.Insert(0, join);
                }
            }

            // Empty criteria produce null instead of an element.
            if (list.Count > 0)
                return list[0];

            return null;
        }

        /// <summary>
        /// Builds the CAML node for one criterion. Nested criteria, id sets, monikers and array
        /// values recurse back into ParseWhereClauseToCAML; plain expressions become a comparison
        /// element holding FieldRef and Value children.
        /// </summary>
        private XmlNode GetCriterionNode(WhereCriterion where, XmlNode parent)
        {
            if (where is Expression)
            {
                String whereStr = "";

                // Select the comparison operator
                Expression expr = where as Expression;

                // Id and moniker expressions are first turned into property criteria by the
                // derived class and then rendered like any other criteria.
                if (expr is ECInstanceIdExpression)
                {
                    return ParseWhereClauseToCAML(GetPropertyExpressionFromInstanceId(where as ECInstanceIdExpression), parent);
                }
                else if (expr is MonikerExpression)
                {
                    return ParseWhereClauseToCAML(GetPropertyExpressionFromMoniker(null, where as MonikerExpression), parent);
                }

                switch (expr.Operator)
                {
                    case RelationalOperator.Equal:
                        whereStr = "Eq";
                        break;
                    case RelationalOperator.GreaterThan:
                        whereStr = "Gt";
                        break;
                    case RelationalOperator.GreaterThanOrEqual:
                        whereStr = "Geq";
                        break;
                    case RelationalOperator.Contains:
                        whereStr = "Contains";
                        break;
                    case RelationalOperator.LessThan:
                        whereStr = "Lt";
                        break;
                    case RelationalOperator.LessThanOrEqual:
                        whereStr = "Leq";
                        break;
                    case RelationalOperator.NotEqual:
                        whereStr = "Neq";
                        break;
                    case RelationalOperator.None:
                        // With no operator, a scalar right side means equality. An array right
                        // side expands into equality terms joined by Or; for example, field F with
                        // {1,2} becomes Or(Eq F 1, Eq F 2).
                        if (!expr.RightSide.GetType().IsArray)
                            whereStr = "Eq";
                        else
                        {
                            Array array = expr.RightSide as Array;
                            WhereCriteria sublWhere = new WhereCriteria();

                            foreach (object obj in array)
                            {                            
                                WhereCriterion e = new Expression(RelationalOperator.Equal, expr.LeftSideString, obj);
                                sublWhere.Add(e);
                                if (sublWhere.Count != 1)
                                    sublWhere.SetLogicalOperatorBefore(sublWhere.Count - 1, LogicalOperator.Or);
                            }
                            return ParseWhereClauseToCAML(sublWhere, parent);
                        }
                        break;
                    default:
                        break;
                }

                string leftSideStr = null;
                string rightSideStr = null;

                // A typed-key right side compares the ID field with the text after the first colon
                // of the instance id; for example, "Doc:42" gives "42".
                if (expr.RightSide is ECTypedKey)
                {
                    leftSideStr = SPConstants.PROP_ID;
                    rightSideStr = (expr.RightSide as ECTypedKey).InstanceId;

                    if (rightSideStr.IndexOf(":") != -1)
                        rightSideStr = rightSideStr.Substring(rightSideStr.IndexOf(':') + 1);

                }
                else
                {
                    leftSideStr = expr.LeftSideString;
                    rightSideStr = expr.RightSideString;

                }

                // Generate the XML tag
                XmlElement whereElement = parent.OwnerDocument.CreateElement(whereStr);

                // Generate the left operand tag containing the property name
                XmlElement fieldRef = parent.OwnerDocument.CreateElement("FieldRef");
                fieldRef.SetAttribute("Name", leftSideStr);
                whereElement.AppendChild(fieldRef);

                XmlElement value = parent.OwnerDocument.CreateElement("Value");
                // Every comparison value is typed as Text, whatever the EC property type.
                value.SetAttribute("Type", "Text");
                value.InnerText = rightSideStr;
                whereElement.AppendChild(value);

                return whereElement;
            }

            // if none of the above is true, then it must be of type WhereCriteria
            return ParseWhereClauseToCAML(where as WhereCriteria, parent);
        }
        #endregion
    }
}
