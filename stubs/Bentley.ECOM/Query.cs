// Stand-in for the EC framework's query model (Bentley.EC.Persistence.Query): queries, select and where
// criteria, expressions, related-class specifiers, the query helper and the evaluation of where criteria.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Bentley.Collections;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;

namespace Bentley.EC.Persistence.Query
{
    public enum RelationalOperator { None, Equal, EQ = Equal, Equals = Equal, NotEqual, GreaterThan, GreaterThanOrEqual, LessThan, LessThanOrEqual, Contains, LIKE }
    public enum LogicalOperator { And, AND = And, Or, OR = Or }

    public abstract class WhereCriterion { }

    public class ECKey : Bentley.ECSystem.ECTypedKey
    {
        public ECKey(string typeSystem, string schemaName, string className, string instanceId) : base(typeSystem, schemaName, className, instanceId) { }
    }


    /// <summary>A list of criteria joined by logical operators (And where none is set).</summary>
    public class WhereCriteria : WhereCriterion, IEnumerable<WhereCriterion>
    {
        private readonly List<WhereCriterion> m_items = new List<WhereCriterion>();
        private readonly List<LogicalOperator> m_operators = new List<LogicalOperator>();
        public int Count { get { return m_items.Count; } }
        public WhereCriterion this[int index] { get { return m_items[index]; } }
        public void Add(WhereCriterion criterion) { m_items.Add(criterion); m_operators.Add(LogicalOperator.And); }
        public LogicalOperator GetLogicalOperatorBefore(int index) { return m_operators[index]; }
        public void SetLogicalOperatorBefore(int index, LogicalOperator op) { m_operators[index] = op; }
        public IEnumerator<WhereCriterion> GetEnumerator() { return m_items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class Expression : WhereCriterion
    {
        public Expression(RelationalOperator op, string leftSide, object rightSide) { Operator = op; LeftSideString = leftSide; RightSide = rightSide; }
        public RelationalOperator Operator { get; protected set; }
        public virtual string LeftSideString { get; protected set; }
        public object RightSide { get; protected set; }
        public string RightSideString
        {
            get
            {
                object v = RightSide is IECPropertyValue ? ((IECPropertyValue)RightSide).NativeValue : RightSide;
                return v == null ? null : Convert.ToString(v, CultureInfo.InvariantCulture);
            }
        }
    }

    public class PropertyExpression : Expression
    {
        public PropertyExpression(RelationalOperator op, IECProperty property, object value)
            : base(op, property == null ? null : property.Name, value) { LeftSideProperty = property; }
        public IECProperty LeftSideProperty { get; private set; }
    }

    public class ECInstanceIdExpression : Expression
    {
        public ECInstanceIdExpression(params string[] instanceIds) : base(RelationalOperator.None, "ECInstanceId", instanceIds) { InstanceIdSet = instanceIds; }
        public string[] InstanceIdSet { get; private set; }
    }

    public class ECKeyExpression : Expression
    {
        public ECKeyExpression(params ECKey[] keys) : base(RelationalOperator.None, "ECKey", keys) { ECKeySet = keys; }
        public ECKey[] ECKeySet { get; private set; }
    }

    public class MonikerExpression : Expression
    {
        public MonikerExpression(params string[] monikers) : base(RelationalOperator.None, "Moniker", monikers) { MonikerSet = monikers; }
        public string[] MonikerSet { get; private set; }
    }

    /// <summary>A relationship class, its direction and the class at its other end.</summary>
    public class RelatedClassSpecifier
    {
        public RelatedClassSpecifier(IECRelationshipClass relationshipClass, RelatedInstanceDirection direction, IECClass relatedClass)
        {
            RelationshipClass = relationshipClass; RelatedDirection = direction; RelatedClass = relatedClass;
        }
        public IECRelationshipClass RelationshipClass { get; private set; }
        public RelatedInstanceDirection RelatedDirection { get; private set; }
        public IECClass RelatedClass { get; private set; }

        public static string FormatString(string relationshipClass, RelatedInstanceDirection direction, string relatedClass)
        {
            return relationshipClass + ":" + direction + ":" + relatedClass;
        }
        public static string FormatString(string schema, string relationshipClass, RelatedInstanceDirection direction, string relatedSchema, string relatedClass)
        {
            return schema + ":" + relationshipClass + ":" + direction + ":" + relatedSchema + ":" + relatedClass;
        }

        /// <summary>Reads a specifier made by FormatString; schema names are looked up in the context.</summary>
        internal static RelatedClassSpecifier Parse(string text, IECSchema schema, object context)
        {
            string[] p = text.Split(':');
            IECSchema relSchema = schema, relatedSchema = schema;
            string rel, dir, related;
            if (p.Length == 5)
            {
                relSchema = Locate(p[0], schema, context); relatedSchema = Locate(p[3], schema, context);
                rel = p[1]; dir = p[2]; related = p[4];
            }
            else { rel = p[0]; dir = p[1]; related = p[2]; }
            return new RelatedClassSpecifier(relSchema.GetClass(rel) as IECRelationshipClass,
                (RelatedInstanceDirection)Enum.Parse(typeof(RelatedInstanceDirection), dir), relatedSchema.GetClass(related));
        }

        private static IECSchema Locate(string name, IECSchema fallback, object context)
        {
            if (fallback != null && fallback.Name == name) return fallback;
            return Bentley.ECObjects.ECObjects.LocateSchema(name, 1, 0, SchemaMatchType.Latest, null, context) ?? fallback;
        }
    }

    public class QueryRelatedClassSpecifier : RelatedClassSpecifier
    {
        public QueryRelatedClassSpecifier(IECSchema schema, IECSchema relatedSchema, string relationshipClass, RelatedInstanceDirection direction, string relatedClass)
            : base(schema.GetClass(relationshipClass) as IECRelationshipClass, direction, (relatedSchema ?? schema).GetClass(relatedClass)) { }
    }

    public class RelatedCriterion : WhereCriterion
    {
        public RelatedCriterion(RelatedClassSpecifier specifier, WhereCriteria relatedWhereCriteria)
        {
            RelatedClassSpecifier = specifier; RelatedWhereCriteria = relatedWhereCriteria ?? new WhereCriteria();
        }
        public RelatedClassSpecifier RelatedClassSpecifier { get; private set; }
        public WhereCriteria RelatedWhereCriteria { get; private set; }
    }

    public class RelatedInstanceSelectCriteria
    {
        public RelatedInstanceSelectCriteria(RelatedClassSpecifier specifier, bool selectAllProperties)
        {
            RelatedClassSpecifier = specifier; SelectAllProperties = selectAllProperties; SelectedProperties = new List<IECProperty>();
        }
        public RelatedClassSpecifier RelatedClassSpecifier { get; private set; }
        public bool SelectAllProperties { get; set; }
        public List<IECProperty> SelectedProperties { get; set; }
    }

    public class SelectCriteria
    {
        private List<IECProperty> m_selected = new List<IECProperty>();
        public bool SelectAllProperties { get; set; }
        public List<IECProperty> SelectedProperties { get { return m_selected; } set { m_selected = value ?? new List<IECProperty>(); } }
        public List<RelatedInstanceSelectCriteria> SelectedRelatedInstances { get; } = new List<RelatedInstanceSelectCriteria>();
    }

    public class SearchClass
    {
        public SearchClass(IECClass ecClass) { Class = ecClass; }
        public IECClass Class { get; private set; }
    }

    public class ECQuery : IExtendedDataHolder
    {
        private readonly NamedValues m_data = new NamedValues();
        private WhereCriteria m_where = new WhereCriteria();
        public ECQuery(params IECClass[] classes)
        {
            SearchClasses = new List<SearchClass>();
            SelectClause = new SelectCriteria();
            foreach (IECClass c in classes) AddSearchClass(c);
        }
        public List<SearchClass> SearchClasses { get; private set; }
        public void AddSearchClass(IECClass ecClass) { if (ecClass != null) SearchClasses.Add(new SearchClass(ecClass)); }
        public WhereCriteria WhereClause { get { return m_where; } set { m_where = value ?? new WhereCriteria(); } }
        public SelectCriteria SelectClause { get; private set; }
        public IReadAndRemoveNamedValues<object> ExtendedData { get { return m_data; } }
        public INamedValueSetter<object> ExtendedDataValueSetter { get { return m_data; } }
    }

    public static class QueryHelper
    {
        public static ECQuery CreateQuery(IECSchema schema, params string[] classNames)
        {
            return new ECQuery(classNames.Select(n => schema.GetClass(n)).Where(c => c != null).ToArray());
        }

        public static ECQuery CreateQueryForInstanceId(IECInstance instance)
        {
            ECQuery q = new ECQuery(instance.ClassDefinition);
            q.WhereClause.Add(new ECInstanceIdExpression(instance.InstanceId));
            return q;
        }

        /// <summary>Adds criteria given as (property, operator, value) triples, optionally joined by logical operators,
        /// or as ready criteria.</summary>
        public static void WherePropertyExpressions(ECQuery query, params object[] terms) { AddTerms(query.WhereClause, query, terms); }

        private static void AddTerms(WhereCriteria where, ECQuery query, object[] terms)
        {
            LogicalOperator next = LogicalOperator.And;
            for (int i = 0; i < terms.Length; i++)
            {
                WhereCriterion c;
                if (terms[i] is LogicalOperator) { next = (LogicalOperator)terms[i]; continue; }
                if (terms[i] is WhereCriterion) c = (WhereCriterion)terms[i];
                else
                {
                    string name = (string)terms[i];
                    IECProperty p = query.SearchClasses.Select(s => s.Class[name]).FirstOrDefault(x => x != null);
                    c = p != null ? new PropertyExpression((RelationalOperator)terms[i + 1], p, terms[i + 2])
                                  : new Expression((RelationalOperator)terms[i + 1], name, terms[i + 2]);
                    i += 2;
                }
                where.Add(c);
                if (where.Count > 1) where.SetLogicalOperatorBefore(where.Count - 1, next);
                next = LogicalOperator.And;
            }
        }

        public static void WhereRelatedAccessorPropertyExpressions(ECQuery query, IECSchema schema, string relatedClassSpecifier, object[] terms)
        {
            RelatedClassSpecifier spec = RelatedClassSpecifier.Parse(relatedClassSpecifier, schema, null);
            ECQuery related = new ECQuery(spec.RelatedClass);
            RelatedCriterion c = new RelatedCriterion(spec, new WhereCriteria());
            AddTerms(c.RelatedWhereCriteria, related, terms);
            query.WhereClause.Add(c);
        }

        public static void SelectProperties(ECQuery query, params string[] accessors) { SelectProperties(query, (IEnumerable<string>)accessors); }

        public static void SelectProperties(ECQuery query, IEnumerable<string> accessors)
        {
            foreach (string a in accessors)
            {
                IECProperty p = query.SearchClasses.Select(s => s.Class[a]).FirstOrDefault(x => x != null);
                if (p != null && !query.SelectClause.SelectedProperties.Contains(p)) query.SelectClause.SelectedProperties.Add(p);
            }
        }

        public static void SelectRelatedProperties(ECQuery query, object schemaContext, string relatedClassSpecifier, bool selectAll)
        {
            IECSchema schema = query.SearchClasses.Count > 0 ? query.SearchClasses[0].Class.Schema : null;
            query.SelectClause.SelectedRelatedInstances.Add(new RelatedInstanceSelectCriteria(RelatedClassSpecifier.Parse(relatedClassSpecifier, schema, schemaContext), selectAll));
        }

        public static void SelectRelatedProperties(ECQuery query, object schemaContext, string relatedClassSpecifier, string[] properties)
        {
            IECSchema schema = query.SearchClasses.Count > 0 ? query.SearchClasses[0].Class.Schema : null;
            RelatedInstanceSelectCriteria c = new RelatedInstanceSelectCriteria(RelatedClassSpecifier.Parse(relatedClassSpecifier, schema, schemaContext), false);
            foreach (string name in properties)
            {
                IECProperty p = c.RelatedClassSpecifier.RelatedClass[name];
                if (p != null) c.SelectedProperties.Add(p);
            }
            query.SelectClause.SelectedRelatedInstances.Add(c);
        }

        /// <summary>Turns "select all" into the explicit list of the search classes' properties.</summary>
        public static void ExpandSelectAllCriteria(ECQuery query, bool includeRelated)
        {
            if (!query.SelectClause.SelectAllProperties) return;
            foreach (SearchClass s in query.SearchClasses)
                foreach (IECProperty p in s.Class)
                    if (!query.SelectClause.SelectedProperties.Contains(p)) query.SelectClause.SelectedProperties.Add(p);
            query.SelectClause.SelectAllProperties = false;
        }
    }

    /// <summary>Evaluates where criteria against an instance.</summary>
    public static class EvaluationHelper
    {
        public static bool IsMatch(object context, IECInstance instance, WhereCriteria criteria)
        {
            bool result = true;
            for (int i = 0; i < criteria.Count; i++)
            {
                bool value = IsMatch(context, instance, criteria[i]);
                if (i == 0) result = value;
                else if (criteria.GetLogicalOperatorBefore(i) == LogicalOperator.Or) result = result || value;
                else result = result && value;
            }
            return result;
        }

        private static bool IsMatch(object context, IECInstance instance, WhereCriterion criterion)
        {
            if (criterion is WhereCriteria) return IsMatch(context, instance, (WhereCriteria)criterion);
            if (criterion is ECInstanceIdExpression) return ((ECInstanceIdExpression)criterion).InstanceIdSet.Contains(instance.InstanceId);
            if (criterion is ECKeyExpression) return ((ECKeyExpression)criterion).ECKeySet.Any(k => k.InstanceId == instance.InstanceId && k.ClassName == instance.ClassDefinition.Name);
            if (criterion is MonikerExpression)
            {
                if (!LocationMonikerDescriptorAccessor.IsContainedIn(instance.ExtendedData)) return false;
                string moniker = LocationMonikerDescriptorAccessor.GetFrom(instance.ExtendedData).Moniker;
                return ((MonikerExpression)criterion).MonikerSet.Any(m => string.Equals(m.TrimEnd('/'), moniker, StringComparison.OrdinalIgnoreCase));
            }
            if (criterion is RelatedCriterion)
            {
                RelatedCriterion r = (RelatedCriterion)criterion;
                return instance.GetRelationshipInstances().GetRelatedInstances(r.RelatedClassSpecifier.RelationshipClass, r.RelatedClassSpecifier.RelatedDirection, r.RelatedClassSpecifier.RelatedClass)
                    .Any(x => IsMatch(context, x, r.RelatedWhereCriteria));
            }
            Expression e = (Expression)criterion;
            IECPropertyValue pv = instance.GetPropertyValue(e.LeftSideString);
            object left = pv == null || pv.IsNull ? null : pv.NativeValue;
            if (e.RightSide is Array && !(e.RightSide is string))
                return ((Array)e.RightSide).Cast<object>().Any(v => Compare(left, RelationalOperator.Equal, v));
            object right = e.RightSide is IECPropertyValue ? ((IECPropertyValue)e.RightSide).NativeValue : e.RightSide;
            return Compare(left, e.Operator, right);
        }

        private static bool Compare(object left, RelationalOperator op, object right)
        {
            if (left == null || right == null)
                return op == RelationalOperator.NotEqual ? (left == null) != (right == null) : (op == RelationalOperator.Equal || op == RelationalOperator.None) && left == null && right == null;
            string ls = Text(left), rs = Text(right);
            double ld, rd;
            int cmp = double.TryParse(ls, NumberStyles.Float, CultureInfo.InvariantCulture, out ld) && double.TryParse(rs, NumberStyles.Float, CultureInfo.InvariantCulture, out rd)
                ? ld.CompareTo(rd) : string.Compare(ls, rs, StringComparison.OrdinalIgnoreCase);
            switch (op)
            {
                case RelationalOperator.None:
                case RelationalOperator.Equal: return cmp == 0;
                case RelationalOperator.NotEqual: return cmp != 0;
                case RelationalOperator.GreaterThan: return cmp > 0;
                case RelationalOperator.GreaterThanOrEqual: return cmp >= 0;
                case RelationalOperator.LessThan: return cmp < 0;
                case RelationalOperator.LessThanOrEqual: return cmp <= 0;
                case RelationalOperator.Contains: return ls.IndexOf(rs, StringComparison.OrdinalIgnoreCase) >= 0;
                case RelationalOperator.LIKE:
                    if (rs.IndexOf('%') < 0) return ls.IndexOf(rs, StringComparison.OrdinalIgnoreCase) >= 0;
                    return Regex.IsMatch(ls, "^" + Regex.Escape(rs).Replace("%", ".*") + "$", RegexOptions.IgnoreCase);
            }
            return false;
        }

        private static string Text(object v)
        {
            if (v is DateTime) return ((DateTime)v).ToString("o", CultureInfo.InvariantCulture);
            return Convert.ToString(v, CultureInfo.InvariantCulture);
        }
    }
}
