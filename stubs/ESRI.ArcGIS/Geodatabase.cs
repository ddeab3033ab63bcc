// Stand-in for the GIS desktop program's geodatabase library (ESRI.ArcGIS.Geodatabase, .DataSourcesOleDB):
// tables of an OLE DB workspace, kept here in a SQLite file (Mono.Data.Sqlite): the workspace's connection
// string names the file by "Initial Catalog" (a server database) or else by "Data Source" (a database file).
// An XY event source makes a point feature class of a table's X/Y fields; a query filter's where clause is the
// SQL the workspace runs. A FeatureClass can also be made in memory (lines such as a baseline).
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;
using Mono.Data.Sqlite;

namespace ESRI.ArcGIS.Geodatabase
{
    public interface IQueryFilter { string WhereClause { get; set; } }

    public class QueryFilterClass : IQueryFilter
    {
        public string WhereClause { get; set; }
    }

    public enum esriSpatialRelEnum { esriSpatialRelUndefined = 0, esriSpatialRelIntersects = 1, esriSpatialRelEnvelopeIntersects = 2 }

    public interface ISpatialFilter : IQueryFilter
    {
        IGeometry Geometry { get; set; }
        esriSpatialRelEnum SpatialRel { get; set; }
    }

    public class SpatialFilterClass : ISpatialFilter
    {
        public string WhereClause { get; set; }
        public IGeometry Geometry { get; set; }
        public esriSpatialRelEnum SpatialRel { get; set; }
    }

    public interface IFields
    {
        int FieldCount { get; }
        int FindField(string Name);
        string get_FieldName(int index);
    }

    internal class Fields : IFields
    {
        private readonly string[] _names;
        internal Fields(IEnumerable<string> names) { _names = names.ToArray(); }
        public int FieldCount { get { return _names.Length; } }
        public int FindField(string Name) { return Array.FindIndex(_names, n => string.Equals(n, Name, StringComparison.OrdinalIgnoreCase)); }
        public string get_FieldName(int index) { return _names[index]; }
    }

    public interface IRow
    {
        IFields Fields { get; }
        int OID { get; }
        object get_Value(int index);
        void set_Value(int index, object value);
        void Store();
    }

    public interface IFeature : IRow
    {
        IGeometry Shape { get; set; }
    }

    internal class Feature : IFeature
    {
        private readonly object[] _values;
        internal Feature(IFields fields, int oid, object[] values, IGeometry shape)
        {
            Fields = fields; OID = oid; _values = values; Shape = shape;
        }
        public IFields Fields { get; private set; }
        public int OID { get; private set; }
        public IGeometry Shape { get; set; }
        public object get_Value(int index) { return _values[index]; }
        public void set_Value(int index, object value) { _values[index] = value; }
        /// <summary>
        /// Empty. Values set with set_Value already sit in the row's own array and nothing is
        /// written anywhere, where the library's Store writes the row to its table.
        /// </summary>
        public void Store() { }
    }

    public interface ICursor { IRow NextRow(); }

    public interface IFeatureCursor { IFeature NextFeature(); }

    internal class FeatureCursor : IFeatureCursor, ICursor
    {
        private readonly IEnumerator<IFeature> _features;
        /// <summary>
        /// The features are copied into a list when the cursor is made. Each NextFeature gives its
        /// own object whatever Recycling says, where a recycling cursor in the library hands back
        /// one reused row object.
        /// </summary>
        internal FeatureCursor(IEnumerable<IFeature> features) { _features = features.ToList().GetEnumerator(); }
        public IFeature NextFeature() { return _features.MoveNext() ? _features.Current : null; }
        public IRow NextRow() { return NextFeature(); }
    }

    public interface ISelectionSet
    {
        int Count { get; }
        void Search(IQueryFilter QueryFilter, bool Recycling, out ICursor Cursor);
    }

    public interface IFeatureClass
    {
        string AliasName { get; }
        esriGeometryType ShapeType { get; }
        IFields Fields { get; }
        IFeatureCursor Search(IQueryFilter filter, bool Recycling);
        IFeature CreateFeature();
    }

    /// <summary>A feature class held in memory; a where clause is not supported on it, a spatial filter is.</summary>
    public class FeatureClass : IFeatureClass
    {
        private readonly List<IFeature> _features = new List<IFeature>();
        private readonly Fields _fields;

        public FeatureClass(string name, esriGeometryType shapeType, params string[] fieldNames)
        {
            AliasName = name; ShapeType = shapeType;
            _fields = new Fields(new[] { "OBJECTID" }.Concat(fieldNames));
        }

        public string AliasName { get; private set; }
        public esriGeometryType ShapeType { get; private set; }
        public IFields Fields { get { return _fields; } }

        public IFeature CreateFeature()
        {
            int oid = _features.Count + 1;
            object[] values = new object[_fields.FieldCount];
            values[0] = oid;
            Feature f = new Feature(_fields, oid, values, null);
            _features.Add(f);
            return f;
        }

        public IFeatureCursor Search(IQueryFilter filter, bool Recycling)
        {
            // The library's feature classes accept a where clause; this in-memory one throws
            // NotSupportedException for any non-empty one.
            if (filter != null && !string.IsNullOrEmpty(filter.WhereClause))
                throw new NotSupportedException("The in-memory feature class takes no where clause.");
            return new FeatureCursor(Filter(_features, filter));
        }

        internal static IEnumerable<IFeature> Filter(IEnumerable<IFeature> features, IQueryFilter filter)
        {
            ISpatialFilter sf = filter as ISpatialFilter;
            if (sf == null || sf.Geometry == null) return features;
            EnvelopeClass env = (EnvelopeClass)sf.Geometry.Envelope;
            // Only envelopes are compared and SpatialRel is ignored, so a line whose envelope
            // meets the filter's envelope passes even when the shapes themselves do not meet,
            // unlike the library's intersects test; a feature with no shape never passes.
            return features.Where(f => f.Shape != null && env.Intersects(f.Shape.Envelope));
        }
    }

    public interface ITable
    {
        bool HasOID { get; }
        IFields Fields { get; }
    }

    public interface IDataset
    {
        string Name { get; }
        IName FullName { get; }
    }

    public interface IWorkspace { string ConnectionString { get; } }

    public interface IFeatureWorkspace
    {
        ITable OpenTable(string Name);
    }

    public interface IWorkspaceFactory
    {
        IWorkspace Open(IPropertySet ConnectionProperties, int hWnd);
    }

    /// <summary>A workspace over one SQLite file.</summary>
    internal class SqliteWorkspace : IWorkspace, IFeatureWorkspace
    {
        internal SqliteWorkspace(string connectionString, string file) { ConnectionString = connectionString; File = file; }
        public string ConnectionString { get; private set; }
        internal string File { get; private set; }

        internal SqliteConnection Connect()
        {
            if (!System.IO.File.Exists(File)) throw new System.Runtime.InteropServices.COMException("Database not found: " + File);
            SqliteConnection c = new SqliteConnection("Data Source=" + File + ";Version=3;Read Only=True");
            c.Open();
            return c;
        }

        public ITable OpenTable(string Name)
        {
            // A table name that SQLite does not know surfaces as a SqliteException from
            // ExecuteReader, not as the COMException the library's OpenTable raises.
            using (SqliteConnection c = Connect())
            using (SqliteCommand cmd = new SqliteCommand("SELECT * FROM [" + Name + "] LIMIT 0", c))
            using (SqliteDataReader r = cmd.ExecuteReader())
            {
                List<string> names = new List<string>();
                for (int i = 0; i < r.FieldCount; i++) names.Add(r.GetName(i));
                return new Table(this, Name, new Fields(names));
            }
        }

        internal static string FileOf(string connectionString)
        {
            var parts = connectionString.Split(';').Select(p => p.Split(new[] { '=' }, 2)).Where(p => p.Length == 2)
                .ToDictionary(p => p[0].Trim(), p => p[1].Trim(), StringComparer.OrdinalIgnoreCase);
            string file;
            if (parts.TryGetValue("Initial Catalog", out file) || parts.TryGetValue("Data Source", out file)) return file;
            throw new System.Runtime.InteropServices.COMException("The connection string names no database.");
        }
    }

    internal class Table : ITable, IDataset
    {
        internal Table(SqliteWorkspace ws, string name, IFields fields) { Workspace = ws; Name = name; Fields = fields; }
        internal SqliteWorkspace Workspace { get; private set; }
        public string Name { get; private set; }
        public IFields Fields { get; private set; }
        /// <summary>
        /// Decided by a field named ObjectID in any letter case, where the library's HasOID goes by
        /// whether the table has a field of the OID type.
        /// </summary>
        public bool HasOID { get { return Fields.FindField("ObjectID") >= 0; } }
        public IName FullName { get { return new TableName(Workspace.ConnectionString, Name); } }

        /// <summary>The rows the where clause selects, each value as the GIS types it (Int32, Double, String).</summary>
        internal IEnumerable<object[]> Rows(string where)
        {
            List<object[]> rows = new List<object[]>();
            // The where clause is pasted into SQLite's own SQL, so it follows SQLite's syntax
            // rather than that of the OLE DB provider the library would pass it to.
            string sql = "SELECT * FROM [" + Name + "]" + (string.IsNullOrEmpty(where) ? "" : " WHERE " + where);
            using (SqliteConnection c = Workspace.Connect())
            using (SqliteCommand cmd = new SqliteCommand(sql, c))
            using (SqliteDataReader r = cmd.ExecuteReader())
            {
                while (r.Read())
                {
                    object[] values = new object[r.FieldCount];
                    r.GetValues(values);
                    for (int i = 0; i < values.Length; i++)
                    {
                        string type = r.GetDataTypeName(i).ToUpperInvariant();
                        if (values[i] is DBNull) continue;
                        if (type.Contains("REAL") || type.Contains("FLOA") || type.Contains("DOUB")) values[i] = Convert.ToDouble(values[i]);
                        else if (values[i] is long) values[i] = Convert.ToInt32(values[i]);
                    }
                    rows.Add(values);
                }
            }
            return rows;
        }
    }

    /// <summary>The name of a table: opening it opens the workspace again and the table in it.</summary>
    public class TableName : IName
    {
        public TableName(string connectionString, string tableName) { ConnectionString = connectionString; Name = tableName; }
        public string ConnectionString { get; private set; }
        public string Name { get; private set; }

        public object Open()
        {
            return new SqliteWorkspace(ConnectionString, SqliteWorkspace.FileOf(ConnectionString)).OpenTable(Name);
        }
    }

    public interface IXYEvent2FieldsProperties
    {
        string XFieldName { get; set; }
        string YFieldName { get; set; }
        string ZFieldName { get; set; }
    }

    public class XYEvent2FieldsPropertiesClass : IXYEvent2FieldsProperties
    {
        public string XFieldName { get; set; }
        public string YFieldName { get; set; }
        public string ZFieldName { get; set; }
    }

    public interface IXYEventSourceName
    {
        IXYEvent2FieldsProperties EventProperties { get; set; }
        ISpatialReference SpatialReference { get; set; }
        IName EventTableName { get; set; }
    }

    public class XYEventSourceNameClass : IXYEventSourceName, IName
    {
        public IXYEvent2FieldsProperties EventProperties { get; set; }
        public ISpatialReference SpatialReference { get; set; }
        public IName EventTableName { get; set; }

        public object Open()
        {
            return new XYEventSource((Table)EventTableName.Open(), EventProperties, SpatialReference);
        }
    }

    public interface IXYEventSource
    {
        ITable EventTable { get; }
    }

    /// <summary>Point features made from the X and Y fields of each row of the event table.</summary>
    public class XYEventSource : IXYEventSource, IFeatureClass
    {
        private readonly Table _table;
        internal XYEventSource(Table table, IXYEvent2FieldsProperties props, ISpatialReference sr)
        {
            _table = table; Properties = props; SpatialReference = sr;
        }

        public ITable EventTable { get { return _table; } }
        public IXYEvent2FieldsProperties Properties { get; private set; }
        public ISpatialReference SpatialReference { get; private set; }
        public TableName TableName { get { return (TableName)_table.FullName; } }
        public string AliasName { get { return _table.Name + " Events"; } }
        public esriGeometryType ShapeType { get { return esriGeometryType.esriGeometryPoint; } }
        public IFields Fields { get { return _table.Fields; } }
        public IFeature CreateFeature() { throw new NotSupportedException("An XY event source is read-only."); }

        public IFeatureCursor Search(IQueryFilter filter, bool Recycling)
        {
            int x = Fields.FindField(Properties.XFieldName), y = Fields.FindField(Properties.YFieldName);
            int oidField = Fields.FindField("ObjectID");
            List<IFeature> features = new List<IFeature>();
            int n = 0;
            foreach (object[] row in _table.Rows(filter == null ? null : filter.WhereClause))
            {
                n++;
                IPoint shape = new PointClass(Convert.ToDouble(row[x]), Convert.ToDouble(row[y])) { SpatialReference = SpatialReference };
                features.Add(new Feature(Fields, oidField >= 0 ? Convert.ToInt32(row[oidField]) : n, row, shape));
            }
            return new FeatureCursor(FeatureClass.Filter(features, filter));
        }
    }
}

namespace ESRI.ArcGIS.DataSourcesOleDB
{
    using ESRI.ArcGIS.Geodatabase;

    public interface OLEDBWorkspaceFactory : IWorkspaceFactory { }

    /// <summary>Opens the SQLite file that the CONNECTSTRING property names.</summary>
    public class OLEDBWorkspaceFactoryClass : OLEDBWorkspaceFactory
    {
        public IWorkspace Open(IPropertySet ConnectionProperties, int hWnd)
        {
            string cs = (string)ConnectionProperties.GetProperty("CONNECTSTRING");
            return new SqliteWorkspace(cs, SqliteWorkspace.FileOf(cs));
        }
    }
}
