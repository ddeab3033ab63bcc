// Stand-in for the EC framework's data model (Bentley.ECObjects): schemas, classes, properties, instances,
// relationship instances, the schema XML reader and schema location. Holds state honestly; only what the plug-in calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using Bentley.Collections;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects
{
    public static class ECObjects
    {
        public static readonly IECType StringType = new ECPrimitiveType("string", typeof(string));
        public static readonly IECType IntegerType = new ECPrimitiveType("int", typeof(int));
        public static readonly IECType LongType = new ECPrimitiveType("long", typeof(long));
        public static readonly IECType DoubleType = new ECPrimitiveType("double", typeof(double));
        public static readonly IECType BooleanType = new ECPrimitiveType("boolean", typeof(bool));
        public static readonly IECType DateTimeType = new ECPrimitiveType("dateTime", typeof(DateTime));
        public static readonly IECType BinaryType = new ECPrimitiveType("binary", typeof(string));

        internal static IECType PrimitiveType(string name)
        {
            foreach (IECType t in new[] { StringType, IntegerType, LongType, DoubleType, BooleanType, DateTimeType, BinaryType })
                if (string.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase)) return t;
            return null;
        }

        public static string FormatFullSchemaName(string name, int major, int minor)
        {
            return string.Format(CultureInfo.InvariantCulture, "{0}.{1:00}.{2:00}", name, major, minor);
        }

        /// <summary>Asks the schema context (the persistence service for a connection) for the schema.</summary>
        public static IECSchema LocateSchema(string name, int major, int minor, SchemaMatchType matchType, IECSchema referencingSchema, object schemaContext)
        {
            // The matchType and referencingSchema arguments are ignored in this stub. The context
            // is asked only for the exact name.major.minor, so Latest or a compatible match finds
            // a schema only when that exact version is held. The EC framework also accepts other
            // versions of the named schema under those match types.
            ISchemaLocater locater = schemaContext as ISchemaLocater;
            return locater == null ? null : locater.LocateSchema(FormatFullSchemaName(name, major, minor));
        }
    }

    public interface ISchemaLocater { IECSchema LocateSchema(string fullName); }

    public class ECObjectsException : Bentley.Exceptions.ECException
    {
        public ECObjectsException(string message) : base(message) { }
        public class ClassHasNoSchema : ECObjectsException
        {
            public ClassHasNoSchema(string className) : base("Class " + className + " has no schema") { }
        }
    }
}

namespace Bentley.ECObjects.Schema
{
    public enum SchemaMatchType { Exact, Latest, LatestCompatible, LatestWriteCompatible, LatestReadCompatible }
    public enum RelatedInstanceDirection { Forward, Backward }

    public interface IECType { string Name { get; } }
    public interface IECPrimitiveType : IECType { Type NativeCLRType { get; } }

    public class ECPrimitiveType : IECPrimitiveType
    {
        public ECPrimitiveType(string name, Type clrType) { Name = name; NativeCLRType = clrType; }
        public string Name { get; private set; }
        public Type NativeCLRType { get; private set; }
    }

    public class ECArrayType : IECType
    {
        public ECArrayType(IECType elementType) { ElementType = elementType; }
        public IECType ElementType { get; private set; }
        public string Name { get { return ElementType.Name + "[]"; } }
    }

    public interface IECCustomAttributeHolder
    {
        IECInstance GetCustomAttributes(string className);
        void SetCustomAttribute(IECInstance attribute);
    }

    public interface IECProperty : IECCustomAttributeHolder
    {
        string Name { get; }
        IECType Type { get; }
        string DisplayLabel { get; set; }
        bool IsReadOnly { get; set; }
        IECClass ClassDefinition { get; }
    }

    public class ECProperty : IECProperty
    {
        private readonly List<IECInstance> m_attributes = new List<IECInstance>();
        private string m_label;
        public ECProperty(string name, IECType type) { Name = name; Type = type; }
        public string Name { get; private set; }
        public IECType Type { get; private set; }
        public string DisplayLabel { get { return m_label ?? Name; } set { m_label = value; } }
        public bool IsReadOnly { get; set; }
        public IECClass ClassDefinition { get; internal set; }
        public IECInstance GetCustomAttributes(string className) { return m_attributes.FirstOrDefault(a => a.ClassDefinition.Name == className); }
        public void SetCustomAttribute(IECInstance attribute)
        {
            m_attributes.RemoveAll(a => a.ClassDefinition.Name == attribute.ClassDefinition.Name);
            m_attributes.Add(attribute);
        }
        public override string ToString() { return Name; }
    }

    public interface IECClass : IECType, IEnumerable<IECProperty>, IECCustomAttributeHolder
    {
        IECSchema Schema { get; }
        IECProperty this[string propertyName] { get; }
        IList<IECClass> BaseClasses { get; }
        bool Is(IECClass other);
        IECInstance CreateInstance();
    }

    public interface IECRelationshipClass : IECClass
    {
        IList<IECClass> SourceClasses { get; }
        IList<IECClass> TargetClasses { get; }
    }

    public class ECClass : IECClass
    {
        private readonly List<IECProperty> m_properties = new List<IECProperty>();
        private readonly List<IECInstance> m_attributes = new List<IECInstance>();
        private readonly List<IECClass> m_baseClasses = new List<IECClass>();

        public ECClass(string name) { Name = name; }
        public ECClass(string name, IECClass baseClass) : this(name) { if (baseClass != null) m_baseClasses.Add(baseClass); }

        public string Name { get; private set; }
        public IECSchema Schema { get; internal set; }
        public IList<IECClass> BaseClasses { get { return m_baseClasses; } }

        public void Add(ECProperty property) { property.ClassDefinition = this; m_properties.Add(property); }

        /// <summary>The class's own properties and those of its base classes; null when the class has no such property.</summary>
        public IECProperty this[string propertyName]
        {
            get
            {
                if (propertyName == null) return null;
                IECProperty p = m_properties.FirstOrDefault(x => x.Name == propertyName);
                if (p != null) return p;
                foreach (IECClass b in m_baseClasses)
                    if ((p = b[propertyName]) != null) return p;
                return null;
            }
        }

        public IEnumerator<IECProperty> GetEnumerator()
        {
            List<IECProperty> all = new List<IECProperty>();
            foreach (IECClass b in m_baseClasses)
                foreach (IECProperty p in b)
                    if (!m_properties.Any(x => x.Name == p.Name) && !all.Any(x => x.Name == p.Name)) all.Add(p);
            all.AddRange(m_properties);
            return all.GetEnumerator();
        }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }

        public bool Is(IECClass other)
        {
            if (other == null) return false;
            if (ReferenceEquals(this, other) || (other.Name == Name && other.Schema == Schema)) return true;
            return m_baseClasses.Any(b => b.Is(other));
        }

        public IECInstance GetCustomAttributes(string className)
        {
            IECInstance a = m_attributes.FirstOrDefault(x => x.ClassDefinition.Name == className);
            return a;
        }
        public void SetCustomAttribute(IECInstance attribute)
        {
            m_attributes.RemoveAll(a => a.ClassDefinition.Name == attribute.ClassDefinition.Name);
            m_attributes.Add(attribute);
        }

        public virtual IECInstance CreateInstance() { return new ECInstance(this); }
        public override string ToString() { return Name; }
    }

    public class ECRelationshipClass : ECClass, IECRelationshipClass
    {
        private readonly List<IECClass> m_sources = new List<IECClass>();
        private readonly List<IECClass> m_targets = new List<IECClass>();
        public ECRelationshipClass(string name) : base(name) { }
        public IList<IECClass> SourceClasses { get { return m_sources; } }
        public IList<IECClass> TargetClasses { get { return m_targets; } }
        public override IECInstance CreateInstance() { return new ECRelationshipInstance(this); }
    }

    public interface IECSchema : IEnumerable<IECClass>
    {
        string Name { get; }
        string FullName { get; }
        int VersionMajor { get; }
        int VersionMinor { get; }
        IECClass GetClass(string name);
        void AddClass(IECClass ecClass);
    }

    public class ECSchema : IECSchema
    {
        private readonly List<IECClass> m_classes = new List<IECClass>();
        public ECSchema(string name, int major, int minor, string namespacePrefix)
        {
            Name = name; VersionMajor = major; VersionMinor = minor; NamespacePrefix = namespacePrefix;
        }
        public string Name { get; private set; }
        public int VersionMajor { get; private set; }
        public int VersionMinor { get; private set; }
        public string NamespacePrefix { get; private set; }
        public string FullName { get { return Bentley.ECObjects.ECObjects.FormatFullSchemaName(Name, VersionMajor, VersionMinor); } }
        public IECClass GetClass(string name) { return m_classes.FirstOrDefault(c => c.Name == name); }
        public void AddClass(IECClass ecClass)
        {
            ECClass c = ecClass as ECClass;
            if (c != null) c.Schema = this;
            m_classes.RemoveAll(x => x.Name == ecClass.Name);
            m_classes.Add(ecClass);
        }
        public IEnumerator<IECClass> GetEnumerator() { return m_classes.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}

namespace Bentley.ECObjects.Instance
{
    public interface IECPropertyValue
    {
        IECProperty Property { get; }
        IECType Type { get; }
        string AccessString { get; }
        bool IsNull { get; }
        void SetToNull();
        object NativeValue { get; set; }
        string StringValue { get; set; }
        int IntValue { get; set; }
        bool IsReadOnly { get; }
        bool IsPrimitive { get; }
        bool IsArray { get; }
        bool IsStruct { get; }
    }

    public interface IECArrayValue : IECPropertyValue
    {
        int Count { get; }
        IECPropertyValue this[int index] { get; }
        IECPropertyValue Add();
    }

    public interface IECStructValue : IECPropertyValue, IEnumerable<IECPropertyValue>
    {
        IECPropertyValue this[string name] { get; }
    }

    /// <summary>A primitive value; also the base of array and struct values.</summary>
    public class ECPropertyValue : IECPropertyValue
    {
        private object m_value;
        public ECPropertyValue(IECProperty property, IECType type, string accessString)
        {
            Property = property; Type = type; AccessString = accessString;
        }
        public IECProperty Property { get; private set; }
        public IECType Type { get; private set; }
        public string AccessString { get; private set; }
        public virtual bool IsNull { get { return m_value == null; } }
        public virtual void SetToNull() { m_value = null; }
        public bool IsReadOnly { get { return Property != null && Property.IsReadOnly; } }
        public bool IsPrimitive { get { return Type is IECPrimitiveType; } }
        public bool IsArray { get { return Type is ECArrayType; } }
        public bool IsStruct { get { return Type is IECClass; } }

        public object NativeValue
        {
            get { return m_value; }
            set { m_value = Convert(value); }
        }
        public string StringValue
        {
            get { return m_value == null ? null : System.Convert.ToString(m_value, CultureInfo.InvariantCulture); }
            set { NativeValue = value; }
        }
        public int IntValue
        {
            get { return m_value == null ? 0 : System.Convert.ToInt32(m_value, CultureInfo.InvariantCulture); }
            set { NativeValue = value; }
        }

        /// <summary>Stores the value as the property's CLR type where it converts; else as given.</summary>
        private object Convert(object value)
        {
            IECPrimitiveType pt = Type as IECPrimitiveType;
            if (value == null || pt == null || pt.NativeCLRType.IsInstanceOfType(value)) return value;
            try
            {
                if (pt.NativeCLRType == typeof(DateTime) && value is string) return DateTime.Parse((string)value, CultureInfo.InvariantCulture);
                return System.Convert.ChangeType(value, pt.NativeCLRType, CultureInfo.InvariantCulture);
            }
            catch (Exception) { return value; }
        }
        public override string ToString() { return StringValue; }
    }

    public class ECArrayValue : ECPropertyValue, IECArrayValue
    {
        private readonly List<IECPropertyValue> m_items = new List<IECPropertyValue>();
        public ECArrayValue(IECProperty property, ECArrayType type, string accessString) : base(property, type, accessString) { }
        public int Count { get { return m_items.Count; } }
        public IECPropertyValue this[int index] { get { return m_items[index]; } }
        public override bool IsNull { get { return m_items.Count == 0; } }
        public override void SetToNull() { m_items.Clear(); }
        public IECPropertyValue Add()
        {
            IECType element = ((ECArrayType)Type).ElementType;
            string access = AccessString + "[" + m_items.Count + "]";
            IECPropertyValue v = element is IECClass ? (IECPropertyValue)new ECStructValue(null, (IECClass)element, access) : new ECPropertyValue(Property, element, access);
            m_items.Add(v);
            return v;
        }
    }

    public class ECStructValue : ECPropertyValue, IECStructValue
    {
        private readonly Dictionary<string, IECPropertyValue> m_members = new Dictionary<string, IECPropertyValue>();
        public ECStructValue(IECProperty property, IECClass type, string accessString) : base(property, type, accessString) { }
        public IECPropertyValue this[string name]
        {
            get
            {
                IECPropertyValue v;
                if (!m_members.TryGetValue(name, out v))
                {
                    IECProperty p = ((IECClass)Type)[name];
                    if (p == null) return null;
                    m_members[name] = v = ECInstance.CreateValue(p, AccessString + "." + name);
                }
                return v;
            }
        }
        public override bool IsNull { get { return m_members.Values.All(v => v.IsNull); } }
        public IEnumerator<IECPropertyValue> GetEnumerator() { return m_members.Values.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public interface IECInstance : IEnumerable<IECPropertyValue>, IExtendedDataHolder
    {
        IECClass ClassDefinition { get; }
        string InstanceId { get; set; }
        IECPropertyValue this[string accessString] { get; }
        IECPropertyValue GetPropertyValue(string accessString);
        void RemoveValue(IECPropertyValue value);
        ECRelationshipInstanceCollection GetRelationshipInstances();
    }

    public interface IECRelationshipInstance : IECInstance
    {
        IECInstance Source { get; set; }
        IECInstance Target { get; set; }
    }

    /// <summary>An instance of a class: the values set on it, its extended data and its relationship instances.</summary>
    public class ECInstance : IECInstance
    {
        private readonly Dictionary<string, IECPropertyValue> m_values = new Dictionary<string, IECPropertyValue>();
        private readonly NamedValues m_extendedData = new NamedValues();
        private ECRelationshipInstanceCollection m_relationships;

        public ECInstance(IECClass ecClass) { ClassDefinition = ecClass; }
        public IECClass ClassDefinition { get; private set; }
        public string InstanceId { get; set; }
        public IReadAndRemoveNamedValues<object> ExtendedData { get { return m_extendedData; } }
        public INamedValueSetter<object> ExtendedDataValueSetter { get { return m_extendedData; } }

        internal static IECPropertyValue CreateValue(IECProperty p, string access)
        {
            if (p.Type is ECArrayType) return new ECArrayValue(p, (ECArrayType)p.Type, access);
            if (p.Type is IECClass) return new ECStructValue(p, (IECClass)p.Type, access);
            return new ECPropertyValue(p, p.Type, access);
        }

        /// <summary>The value for an access string ("Name", "List[2]", "Struct.Member"), made when first asked for.</summary>
        public IECPropertyValue this[string accessString]
        {
            get
            {
                IECPropertyValue v = GetPropertyValue(accessString);
                if (v != null) return v;
                string name = accessString;
                int cut = name.IndexOfAny(new[] { '[', '.' });
                if (cut >= 0) name = name.Substring(0, cut);
                IECProperty p = ClassDefinition[name];
                if (p == null) throw new ArgumentException("Class " + ClassDefinition.Name + " has no property " + name, "accessString");
                if (!m_values.TryGetValue(name, out v)) m_values[name] = v = CreateValue(p, name);
                return cut < 0 ? v : Resolve(v, accessString.Substring(cut), true);
            }
        }

        /// <summary>The value for an access string if it has been set or read; else null.</summary>
        public IECPropertyValue GetPropertyValue(string accessString)
        {
            string name = accessString;
            int cut = name.IndexOfAny(new[] { '[', '.' });
            if (cut >= 0) name = name.Substring(0, cut);
            IECPropertyValue v;
            if (!m_values.TryGetValue(name, out v)) return null;
            return cut < 0 ? v : Resolve(v, accessString.Substring(cut), false);
        }

        private static IECPropertyValue Resolve(IECPropertyValue v, string rest, bool create)
        {
            while (v != null && rest.Length > 0)
            {
                if (rest[0] == '[')
                {
                    int end = rest.IndexOf(']');
                    int index = int.Parse(rest.Substring(1, end - 1), CultureInfo.InvariantCulture);
                    IECArrayValue a = v as IECArrayValue;
                    if (a == null) return null;
                    while (create && a.Count <= index) a.Add();
                    v = index < a.Count ? a[index] : null;
                    rest = rest.Substring(end + 1);
                }
                else
                {
                    int end = rest.IndexOfAny(new[] { '[', '.' }, 1);
                    string member = end < 0 ? rest.Substring(1) : rest.Substring(1, end - 1);
                    IECStructValue s = v as IECStructValue;
                    v = s == null ? null : s[member];
                    rest = end < 0 ? "" : rest.Substring(end);
                }
            }
            return v;
        }

        public void RemoveValue(IECPropertyValue value)
        {
            if (value == null) return;
            foreach (var pair in m_values.Where(p => ReferenceEquals(p.Value, value)).ToList()) m_values.Remove(pair.Key);
        }

        public ECRelationshipInstanceCollection GetRelationshipInstances()
        {
            return m_relationships ?? (m_relationships = new ECRelationshipInstanceCollection(this));
        }

        public IEnumerator<IECPropertyValue> GetEnumerator() { return m_values.Values.ToList().GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class ECRelationshipInstance : ECInstance, IECRelationshipInstance
    {
        public ECRelationshipInstance(IECRelationshipClass relationshipClass) : base(relationshipClass) { }
        public IECInstance Source { get; set; }
        public IECInstance Target { get; set; }
    }

    /// <summary>The relationship instances an instance takes part in.</summary>
    public class ECRelationshipInstanceCollection : IEnumerable<IECRelationshipInstance>
    {
        private readonly IECInstance m_owner;
        private readonly List<IECRelationshipInstance> m_items = new List<IECRelationshipInstance>();
        internal ECRelationshipInstanceCollection(IECInstance owner) { m_owner = owner; }

        public void Add(IECRelationshipInstance relationship) { m_items.Add(relationship); }

        public IECRelationshipInstance Add(IECRelationshipClass relationshipClass, RelatedInstanceDirection direction, IECInstance related, string instanceId)
        {
            ECRelationshipInstance r = new ECRelationshipInstance(relationshipClass);
            r.InstanceId = instanceId;
            if (direction == RelatedInstanceDirection.Forward) { r.Source = m_owner; r.Target = related; }
            else { r.Source = related; r.Target = m_owner; }
            m_items.Add(r);
            return r;
        }

        private IECInstance Other(IECRelationshipInstance r) { return ReferenceEquals(r.Source, m_owner) ? r.Target : r.Source; }

        public List<IECInstance> GetRelatedInstances() { return m_items.Select(Other).ToList(); }

        public List<IECInstance> GetRelatedInstances(IECRelationshipClass relationshipClass, RelatedInstanceDirection direction, IECClass relatedClass)
        {
            List<IECInstance> result = new List<IECInstance>();
            foreach (IECRelationshipInstance r in m_items)
            {
                if (relationshipClass != null && r.ClassDefinition.Name != relationshipClass.Name) continue;
                IECInstance other = direction == RelatedInstanceDirection.Forward ? (ReferenceEquals(r.Source, m_owner) ? r.Target : null)
                                                                                : (ReferenceEquals(r.Target, m_owner) ? r.Source : null);
                if (other != null && (relatedClass == null || other.ClassDefinition.Is(relatedClass))) result.Add(other);
            }
            return result;
        }

        public IEnumerator<IECRelationshipInstance> GetEnumerator() { return m_items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}

namespace Bentley.ECObjects.XML
{
    /// <summary>Reads a schema in the ECSchema XML format: classes, base classes, (array) properties,
    /// relationship classes and custom attributes.</summary>
    public class ECSchemaXmlStreamReader : IDisposable
    {
        private readonly Stream m_stream;
        public ECSchemaXmlStreamReader(Stream stream) { m_stream = stream; }
        public object SchemaContext { get; set; }
        public void Dispose() { }

        public IECSchema Deserialize()
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(m_stream);
            XmlElement root = doc.DocumentElement;
            string[] version = root.GetAttribute("version").Split('.');
            ECSchema schema = new ECSchema(root.GetAttribute("schemaName"), int.Parse(version[0], CultureInfo.InvariantCulture),
                                           int.Parse(version[1], CultureInfo.InvariantCulture), root.GetAttribute("nameSpacePrefix"));
            // Only the schema's own ECClass and ECRelationshipClass elements are read, and
            // SchemaContext is never used. ECSchemaReference elements are therefore not followed,
            // unlike in the EC framework's reader, which locates referenced schemas through the
            // context. Types and custom-attribute classes from other schemas are not found here:
            // an unknown property type falls back to string, and an unknown attribute is skipped.
            List<XmlElement> classElements = root.ChildNodes.OfType<XmlElement>().Where(e => e.LocalName == "ECClass" || e.LocalName == "ECRelationshipClass").ToList();
            foreach (XmlElement e in classElements)
                schema.AddClass(e.LocalName == "ECRelationshipClass" ? new ECRelationshipClass(e.GetAttribute("typeName")) : new ECClass(e.GetAttribute("typeName")));
            foreach (XmlElement e in classElements)
            {
                ECClass c = (ECClass)schema.GetClass(e.GetAttribute("typeName"));
                foreach (XmlElement child in e.ChildNodes.OfType<XmlElement>())
                {
                    switch (child.LocalName)
                    {
                        case "BaseClass": c.BaseClasses.Add(schema.GetClass(child.InnerText.Trim())); break;
                        case "ECProperty":
                        case "ECArrayProperty":
                        case "ECStructProperty":
                            {
                                string typeName = child.GetAttribute("typeName");
                                IECType type = Bentley.ECObjects.ECObjects.PrimitiveType(typeName) ?? (IECType)schema.GetClass(typeName) ?? Bentley.ECObjects.ECObjects.StringType;
                                if (child.LocalName == "ECArrayProperty") type = new ECArrayType(type);
                                ECProperty p = new ECProperty(child.GetAttribute("propertyName"), type);
                                if (child.HasAttribute("displayLabel")) p.DisplayLabel = child.GetAttribute("displayLabel");
                                p.IsReadOnly = string.Equals(child.GetAttribute("readOnly"), "True", StringComparison.OrdinalIgnoreCase);
                                c.Add(p);
                                foreach (IECInstance ca in ReadAttributes(schema, child)) p.SetCustomAttribute(ca);
                                break;
                            }
                        case "ECCustomAttributes":
                            foreach (IECInstance ca in ReadAttributes(schema, e)) c.SetCustomAttribute(ca);
                            break;
                        case "Source":
                        case "Target":
                            foreach (XmlElement cls in child.ChildNodes.OfType<XmlElement>().Where(x => x.LocalName == "Class"))
                                (child.LocalName == "Source" ? ((ECRelationshipClass)c).SourceClasses : ((ECRelationshipClass)c).TargetClasses).Add(schema.GetClass(cls.GetAttribute("class")));
                            break;
                    }
                }
            }
            return schema;
        }

        private static IEnumerable<IECInstance> ReadAttributes(IECSchema schema, XmlElement owner)
        {
            foreach (XmlElement holder in owner.ChildNodes.OfType<XmlElement>().Where(x => x.LocalName == "ECCustomAttributes"))
                foreach (XmlElement attr in holder.ChildNodes.OfType<XmlElement>())
                {
                    IECClass cls = schema.GetClass(attr.LocalName);
                    if (cls == null) continue;
                    IECInstance instance = cls.CreateInstance();
                    foreach (XmlElement value in attr.ChildNodes.OfType<XmlElement>())
                    {
                        IECPropertyValue pv = instance[value.LocalName];
                        IECArrayValue array = pv as IECArrayValue;
                        if (array != null)
                            foreach (XmlElement item in value.ChildNodes.OfType<XmlElement>()) array.Add().StringValue = item.InnerText;
                        else
                            pv.StringValue = value.InnerText;
                    }
                    yield return instance;
                }
        }
    }
}

namespace Bentley.ECObjects.Standards
{
    public static class StandardClassesHelper
    {
        public static readonly IECClass InstanceCountClass = new ECClass("InstanceCount");
    }
}
