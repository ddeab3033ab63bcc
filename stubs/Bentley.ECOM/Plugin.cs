// Stand-in for the EC framework's plug-in and presentation interfaces (Bentley.EC.Plugin, Bentley.EC.Presentation.*,
// Bentley.ECObjects.UI): the provider base classes a plug-in overrides, their policies, and plain holders for
// navigation nodes, views, content groups, field display information and images.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using Bentley.Collections;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Operations;
using Bentley.EC.Persistence.Query;
using Bentley.EC.Presentation;
using Bentley.EC.Presentation.Content;
using Bentley.EC.Presentation.Image;
using Bentley.EC.Presentation.Navigation;
using Bentley.EC.Presentation.View;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;

namespace Bentley.EC.Plugin
{
    public abstract class ECProvider<TPolicy>
    {
        public abstract ECPluginIdentifier GetECPluginIdentifier(ECSession session);
        public abstract void GetProviderPolicy(TPolicy policy, ICollection<string> policyAssertions, IExtendedParameters extendedParameters);
        public abstract void GetRepositoryPolicy(TPolicy policy, RepositoryIdentifier repositoryIdentifier, ICollection<string> policyAssertions, IExtendedParameters extendedParameters);
        public abstract void GetRepositoryConnectionPolicy(TPolicy policy, RepositoryConnection repositoryConnection, ICollection<string> policyAssertions, IExtendedParameters extendedParameters);
        public abstract void GetClassPolicy(TPolicy policy, RepositoryConnection repositoryConnection, IECClass ecClass, ICollection<string> policyAssertions, IExtendedParameters extendedParameters);
        public abstract void GetInstancePolicy(TPolicy policy, RepositoryConnection repositoryConnection, IECInstance instance, ICollection<string> policyAssertions, IExtendedParameters extendedParameters);
        public abstract void GetInstancePolicy(TPolicy policy, RepositoryConnection repositoryConnection, ECTypedKey typedKey, ICollection<string> policyAssertions, IExtendedParameters extendedParameters);
    }

    public class RepositoryConnectionServicePolicy
    {
        public static class PolicyAssertionNames { public const string Openable = "Openable", SupportsWindowsIntegratedAuthentication = "SupportsWindowsIntegratedAuthentication"; }
        public PolicyAssertion Openable, SupportsWindowsIntegratedAuthentication;
    }
    public class NavigationServicePolicy { }
    public class ViewServicePolicy { }
    public class ContentServicePolicy { }
    public class ImageServicePolicy { }

    public abstract class RepositoryConnectionProvider : ECProvider<RepositoryConnectionServicePolicy>
    {
        public abstract ConnectionFormatInfo GetConnectionFormat(ECSession session, bool includeValues, IExtendedParameters extendedParameters);
        public abstract RepositoryConnection Open(ECSession session, string location, ConnectionInfo connectionInfo, IExtendedParameters extendedParameters);
        public abstract void Close(RepositoryConnection connection, IExtendedParameters extendedParameters);
        public abstract ICollection<RepositoryIdentifier> GetKnownRepositories(ECSession session, IExtendedParameters extendedParameters);
        public abstract ICollection<RepositoryConnection> GetOpenConnections(ECSession session, IExtendedParameters extendedParameters);
        public abstract ICollection<RepositoryConnection> GetOpenConnections(ECSession session, RepositoryIdentifier repository, IExtendedParameters extendedParameters);
        public abstract RepositoryIdentifier GetIdentifier(ECSession session, string location, IExtendedParameters extendedParameters);
        public abstract Bentley.ECSystem.Repository.ConnectionState GetState(RepositoryConnection connection, IExtendedParameters extendedParameters);
    }

    public abstract class PersistenceProvider : ECProvider<PersistenceServicePolicy>
    {
        public abstract void CommitChangeSet(RepositoryConnection connection, ChangeSet changeSet, string comments, WriteModifiers writeModifiers,
            IList<ECOperation> preCommitSequence, IList<ECOperation> postCommitSequence, BatchExecutionController<IECInstance> batchExecutionController, IExtendedParameters extendedParameters);
        public abstract void ExecuteOperations(RepositoryConnection connection, ECQuery query, string comments, IList<ECOperation> operationSequence,
            LoadModifiers loadModifiers, WriteModifiers writeModifiers, BatchExecutionController<IECInstance> batchExecutionController, IExtendedParameters extendedParameters);
        public abstract void ExecuteOperations(RepositoryConnection connection, PageableContainer<IECInstance> container, string comments, IList<ECOperation> operationSequence,
            LoadModifiers loadModifiers, WriteModifiers writeModifiers, BatchExecutionController<IECInstance> batchExecutionController, IExtendedParameters extendedParameters);
        public abstract QueryResults ExecuteQuery(RepositoryConnection connection, ECQuery query, int pageSize, LoadModifiers loadModifiers, IExtendedParameters extendedParameters);
        public abstract string[] GetLocalSchemaNames(RepositoryConnection connection);
        public abstract IECSchema GetSchema(RepositoryConnection connection, string schemaFullName);
    }

    public abstract class NavigationProvider : ECProvider<NavigationServicePolicy>
    {
        public abstract PageableContainer<NavNode> GetChildren(RepositoryConnection connection, NavNode ecNavNode, int pageSize, IExtendedParameters extendedParameters);
        public abstract string GetMonikerByNode(RepositoryConnection connection, NavNode navNode, IExtendedParameters extendedParameters);
        public abstract NavNode GetNodeByMoniker(RepositoryConnection connection, string moniker, IExtendedParameters extendedParameters);
        public abstract NavNode GetNodeFromKey(RepositoryConnection connection, ECTypedKey key, IExtendedParameters extendedParameters);
        public abstract NavNode GetParent(RepositoryConnection connection, NavNode ecNavNode, IExtendedParameters extendedParameters);
        public abstract PageableContainer<NavNode> GetRootNodes(RepositoryConnection connection, IExtendedParameters extendedParameters);
    }

    public abstract class ViewProvider : ECProvider<ViewServicePolicy>
    {
        public abstract void GetView(RepositoryConnection connection, ECView ecView, NavNode navNode, string[] requiredFields, IExtendedParameters extendedParameters);
    }

    public abstract class ContentProvider : ECProvider<ContentServicePolicy>
    {
        public abstract int GetContents(RepositoryConnection connection, IList<ContentProviderPageableContainer> contentProviderPageableContainers, ContentGroup contentGroup,
            NavNode navNode, int pageSize, IExtendedParameters extendedParameters);
    }

    public abstract class ImageProvider : ECProvider<ImageServicePolicy>
    {
        public abstract ECImage GetImage(RepositoryConnection connection, ImageKey imageKey, IExtendedParameters extendedParameters);
        public abstract ImageKey GetKeyFromClass(RepositoryConnection connection, IECClass ecClass, Size size, IExtendedParameters extendedParameters);
    }
}

namespace Bentley.EC.Presentation
{
    public static class PresentationConstants
    {
        public const string ACCESSORSYNTAX_ECEXPRESSION = "ECExpression";
        public const string FIELDATTRIBUTE_IMAGEMONIKER = "ImageMoniker";
    }

    public enum ECAlign { Left, Center, Right }

    public class FieldDisplayInfo
    {
        public FieldDisplayInfo() { CustomAttributes = new Hashtable(); Visible = true; AllowShowHide = true; }
        public FieldDisplayInfo(string name, string label, bool visible, bool readOnly, string propertyAccessor, string accessorSyntax, Type type) : this()
        {
            Name = name; Label = label; Visible = visible; ReadOnly = readOnly; PropertyAccessor = propertyAccessor; PropertyAccessorSyntax = accessorSyntax; Type = type;
        }
        public string Name { get; set; }
        public string Label { get; set; }
        public bool Visible { get; set; }
        public bool ReadOnly { get; set; }
        public bool AllowShowHide { get; set; }
        public Type Type { get; set; }
        public string PropertyAccessor { get; set; }
        public string PropertyAccessorSyntax { get; set; }
        public Hashtable CustomAttributes { get; private set; }
        public Hashtable FieldDisplayInfoTable { get; set; }
        public ECAlign Align { get; set; }
        public int Width { get; set; }
        public override bool Equals(object obj) { FieldDisplayInfo o = obj as FieldDisplayInfo; return o != null && o.Name == Name; }
        public override int GetHashCode() { return (Name ?? "").GetHashCode(); }
    }

    public class ContentGroup
    {
        public string Name { get; set; }
        public string Label { get; set; }
        public string DisplayType { get; set; }
        public List<ECQuery> Queries { get; set; }
        public List<FieldDisplayInfo> FieldDisplayInfos { get; set; }
    }
}

namespace Bentley.EC.Presentation.Navigation
{
    public class NavNode : IExtendedDataHolder
    {
        private readonly NamedValues m_data = new NamedValues();
        public NavNode(string typeSystem, string schemaName, string className, string instanceId) { Key = new ECKey(typeSystem, schemaName, className, instanceId); }
        public ECTypedKey Key { get; private set; }
        public string Label { get; set; }
        public string Description { get; set; }
        public bool HasChildren { get; set; }
        public bool IsFileBacked { get; set; }
        public string CollapsedImageID { get; set; }
        public string ExpandedImageID { get; set; }
        public IReadAndRemoveNamedValues<object> ExtendedData { get { return m_data; } }
        public INamedValueSetter<object> ExtendedDataValueSetter { get { return m_data; } }
        public override string ToString() { return Label; }
    }

    /// <summary>Maps navigation nodes to rows: key, node and label.</summary>
    public class NavNodeViewMapper : IElementToDatasetMapper
    {
        public void AddElementToDataset(RepositoryConnection connection, ContentGroup contentGroup, object element, DataSet dataSet)
        {
            NavNode node = element as NavNode;
            if (node == null) return;
            DataTable t = dataSet.Tables.Contains("NavNodes") ? dataSet.Tables["NavNodes"] : dataSet.Tables.Add("NavNodes");
            if (t.Columns.Count == 0) { t.Columns.Add("ECSYSTEM_KEY", typeof(object)); t.Columns.Add("ECPRESENTATION_NAVNODE", typeof(object)); t.Columns.Add("Label", typeof(string)); }
            t.Rows.Add(node.Key, node, node.Label);
        }
    }
}

namespace Bentley.EC.Presentation.View
{
    public class ECView
    {
        public string Label { get; set; }
        public List<ContentGroup> ContentGroups { get; set; }
    }

    public static class ECViewHelper
    {
        public const string NAVNODE_CONTENTGROUP = "Bentley.EC.Presentation:NavNodeContentGroup";

        /// <summary>Gives the view one content group that lists navigation nodes.</summary>
        public static void BuildNavNodeView(ECSession session, ECView view, IExtendedParameters extendedParameters)
        {
            ContentGroup g = new ContentGroup { Name = NAVNODE_CONTENTGROUP, Label = "Nodes", DisplayType = "FlexibleList", Queries = new List<ECQuery>(), FieldDisplayInfos = new List<FieldDisplayInfo>() };
            g.FieldDisplayInfos.Add(new FieldDisplayInfo("Label", "Name", true, true, "Label", PresentationConstants.ACCESSORSYNTAX_ECEXPRESSION, typeof(string)));
            view.ContentGroups = new List<ContentGroup> { g };
        }
    }
}

namespace Bentley.EC.Presentation.Image
{
    public class ImageKey
    {
        public ImageKey(string type, string id) : this(type, id, new Size(16, 16)) { }
        public ImageKey(string type, string id, Size size) { Type = type; ID = id; Size = size; }
        public string Type { get; private set; }
        public string ID { get; private set; }
        public Size Size { get; set; }
        public override string ToString() { return Type + "://" + ID; }
    }

    public class ECImage
    {
        public ECImage() { }
        public ECImage(string type, string id) { Type = type; ID = id; }
        public string Type { get; private set; }
        public string ID { get; private set; }
        public System.Drawing.Image Image { get; set; }
        public bool IsDefault { get; set; }
        public string SuggestedFileName { get; set; }
    }
}

namespace Bentley.EC.Presentation.Content
{
    public interface IElementToDatasetMapper
    {
        void AddElementToDataset(RepositoryConnection connection, ContentGroup contentGroup, object element, DataSet dataSet);
    }

    /// <summary>Rows of one content group: the elements and the mapper (assembly and type name) that turns them into rows.</summary>
    public class ContentProviderPageableContainer : PageableContainer<object>
    {
        public ContentProviderPageableContainer(ContentGroup contentGroup, RepositoryConnection connection, int count, int pageSize,
            ForwardCursorDataSupplier<object> supplier, string mapperAssemblyName, string mapperTypeName)
            : base(connection.Session, count, pageSize, supplier)
        {
            ContentGroup = contentGroup; Connection = connection; MapperAssemblyName = mapperAssemblyName; MapperTypeName = mapperTypeName;
        }
        public ContentGroup ContentGroup { get; private set; }
        public RepositoryConnection Connection { get; private set; }
        public string MapperAssemblyName { get; private set; }
        public string MapperTypeName { get; private set; }

        /// <summary>Fills a data set with the container's rows through its mapper.</summary>
        public DataSet ToDataSet(DataSet dataSet)
        {
            IElementToDatasetMapper mapper = (IElementToDatasetMapper)Activator.CreateInstance(MapperAssemblyName, MapperTypeName).Unwrap();
            foreach (object e in ElementsInAllPages) mapper.AddElementToDataset(Connection, ContentGroup, e, dataSet);
            return dataSet;
        }
    }

    public static class ContentServicePageableContainer
    {
        public static void AddColumnsByFieldInfo(DataTable table, List<FieldDisplayInfo> fieldDisplayInfos)
        {
            if (fieldDisplayInfos == null) return;
            foreach (FieldDisplayInfo f in fieldDisplayInfos)
                if (f.Name != null && !table.Columns.Contains(f.Name))
                    table.Columns.Add(f.Name, f.Type == typeof(string) || f.Type == null ? typeof(string) : typeof(object));
        }
    }
}

namespace Bentley.ECObjects.UI
{
    /// <summary>Categories and extended types of the property pane, as instances of a small built-in schema.</summary>
    public static class ECPropertyPane
    {
        public enum PropertyExtendedType { Undefined, Size, FileSizeSuffixed }

        private static readonly ECSchema s_schema = MakeSchema();
        private static ECSchema MakeSchema()
        {
            ECSchema schema = new ECSchema("EditorCustomAttributes", 1, 0, "beca");
            ECClass category = new ECClass("Category");
            foreach (string p in new[] { "Name", "DisplayLabel", "Description" }) category.Add(new ECProperty(p, Bentley.ECObjects.ECObjects.StringType));
            category.Add(new ECProperty("Priority", Bentley.ECObjects.ECObjects.IntegerType));
            schema.AddClass(category);
            ECClass extended = new ECClass("ExtendType");
            extended.Add(new ECProperty("Name", Bentley.ECObjects.ECObjects.StringType));
            extended.Add(new ECProperty("Standard", Bentley.ECObjects.ECObjects.IntegerType));
            schema.AddClass(extended);
            return schema;
        }

        public static IECInstance CreateCategory(string name, string label, string description, int priority)
        {
            IECInstance c = s_schema.GetClass("Category").CreateInstance();
            c["Name"].StringValue = name; c["DisplayLabel"].StringValue = label; c["Description"].StringValue = description; c["Priority"].IntValue = priority;
            return c;
        }

        public static IECInstance CreateExtendedType(string name)
        {
            IECInstance t = s_schema.GetClass("ExtendType").CreateInstance();
            t["Name"].StringValue = name;
            return t;
        }

        public static PropertyExtendedType GetExtendedType(IECProperty property)
        {
            IECInstance t = property == null ? null : property.GetCustomAttributes("ExtendType");
            return t == null || t["Standard"].IsNull ? PropertyExtendedType.Undefined : (PropertyExtendedType)t["Standard"].IntValue;
        }
    }

    public static class ECMultiInstancePropertyAdapter
    {
        /// <summary>The display text of a value, sizes with a byte suffix.</summary>
        public static string GetDefaultDisplayString(IECPropertyValue value)
        {
            if (value == null || value.IsNull) return "";
            if (ECPropertyPane.GetExtendedType(value.Property) == ECPropertyPane.PropertyExtendedType.FileSizeSuffixed)
            {
                double size = Convert.ToDouble(value.NativeValue, System.Globalization.CultureInfo.InvariantCulture);
                string[] units = { "B", "KB", "MB", "GB" };
                int u = 0;
                while (size >= 1024 && u < units.Length - 1) { size /= 1024; u++; }
                return size.ToString(u == 0 ? "0" : "0.0", System.Globalization.CultureInfo.InvariantCulture) + " " + units[u];
            }
            return value.StringValue;
        }
    }
}
