// Replacement for the gInt8d DAO wrapper library: table definitions, fields, indexes, relations and queries,
// read from and written to the SQLite schema (see Core.cs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace gInt8d
{
    public class DTabledefs : DCollectionBase<DTabledef>
    {
        private readonly DDataBase _db;
        internal DTabledefs(DDataBase db) { _db = db; Load(); }

        internal override void Load()
        {
            List = _db.Rows("SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite\\_%' ESCAPE '\\' ORDER BY name")
                .Select(r => new DTabledef(_db, (string)r[0], true)).ToList();
        }

        // Creates the table with its fields and indexes.
        public void Append(DTabledef td)
        {
            if (_db.ReadOnly) throw Dao.Err(3027);
            if (td.Fields.Count == 0) throw Dao.Err(3264);
            var cols = td.Fields.List.Select(f =>
            {
                bool auto = (f.Attributes & Dao.dbAutoIncrField) != 0;
                string def = Dao.Q(f.Name) + " " + (auto ? "INTEGER PRIMARY KEY AUTOINCREMENT" : Dao.DeclType(f.FieldType, f.Size));
                if (f.Required) def += " NOT NULL";
                if (!string.IsNullOrEmpty(f.DefaultValue)) def += " DEFAULT " + DField.DefaultSql(f.DefaultValue);
                return def;
            });
            _db.Exec("CREATE TABLE " + Dao.Q(td.Name) + " (" + string.Join(", ", cols) + ")");
            _db.SetMeta("T", "", td.Name, "DateCreated", DDataBase.Now);
            _db.SetMeta("T", "", td.Name, "LastUpdated", DDataBase.Now);
            foreach (var p in new[] { "Attributes", "Connect", "SourceTableName", "ValidationRule", "ValidationText" })
                _db.SetMeta("T", "", td.Name, p, typeof(DTabledef).GetProperty(p).GetValue(td));
            foreach (DField f in td.Fields.List) f.SaveMeta(_db, td.Name);
            td.Db = _db;
            td.Appended = true;
            var indexes = td.Indexes.List.ToList();
            td.Fields.Load();
            td.Indexes.List.Clear();
            foreach (DIndex ix in indexes) td.Indexes.Append(ix);
            List.Add(td);
        }

        public void Delete(string name)
        {
            DTabledef td = this[name];
            if (_db.Relations.List.Any(r => string.Equals(r.Table, td.Name, StringComparison.OrdinalIgnoreCase)
                                          || string.Equals(r.ForeignTable, td.Name, StringComparison.OrdinalIgnoreCase)))
                throw Dao.Err(3303);
            _db.Exec("DROP TABLE " + Dao.Q(td.Name));
            _db.DropMeta("T", "", td.Name);
            if (_db.HasTable("MSysDaoMeta")) _db.Exec("DELETE FROM MSysDaoMeta WHERE Owner=@p0", td.Name);
            List.Remove(td);
        }
    }

    public class DTabledef : INamed
    {
        internal DDataBase Db;
        internal bool Appended;
        private string _name;
        private int _attributes;
        private string _connect = "", _sourceTableName = "", _validationRule = "", _validationText = "";

        internal DTabledef(DDataBase db, string name, bool appended)
        {
            Db = db; _name = name; Appended = appended;
            Fields = new DFields { Table = this };
            Indexes = new DIndexes(this);
            if (appended) { Fields.Load(); Indexes.Load(); }
        }

        private object Get(string prop, object local) => Appended ? Db.Meta("T", "", _name, prop) ?? local : local;

        private bool Set(string prop, object value)
        {
            if (!Appended) return false;
            Db.SetMeta("T", "", _name, prop, value);
            return true;
        }

        public string Name
        {
            get => _name;
            set
            {
                if (Appended)
                {
                    Db.Exec("ALTER TABLE " + Dao.Q(_name) + " RENAME TO " + Dao.Q(value));
                    if (Db.HasTable("MSysDaoMeta"))
                    {
                        Db.Exec("UPDATE MSysDaoMeta SET Name=@p1 WHERE Kind='T' AND Name=@p0", _name, value);
                        Db.Exec("UPDATE MSysDaoMeta SET Owner=@p1 WHERE Owner=@p0", _name, value);
                    }
                    if (Db.HasTable("MSysRelationships"))
                    {
                        Db.Exec("UPDATE MSysRelationships SET szObject=@p1 WHERE szObject=@p0", _name, value);
                        Db.Exec("UPDATE MSysRelationships SET szReferencedObject=@p1 WHERE szReferencedObject=@p0", _name, value);
                    }
                }
                _name = value;
            }
        }

        public int Attributes
        {
            get => (_name.StartsWith("MSys", StringComparison.OrdinalIgnoreCase) ? Dao.dbSystemObject : 0)
                   | Convert.ToInt32(Get("Attributes", _attributes), CultureInfo.InvariantCulture);
            set { if (!Set("Attributes", value)) _attributes = value; }
        }

        public string Connect { get => Convert.ToString(Get("Connect", _connect)); set { if (!Set("Connect", value)) _connect = value; } }
        public string SourceTableName { get => Convert.ToString(Get("SourceTableName", _sourceTableName)); set { if (!Set("SourceTableName", value)) _sourceTableName = value; } }
        public string ValidationRule { get => Convert.ToString(Get("ValidationRule", _validationRule)); set { if (!Set("ValidationRule", value)) _validationRule = value; } }
        public string ValidationText { get => Convert.ToString(Get("ValidationText", _validationText)); set { if (!Set("ValidationText", value)) _validationText = value; } }

        public object DateCreated => Appended ? Db.MetaDate("T", "", _name, "DateCreated") : null;
        public object LastUpdated => Appended ? Db.MetaDate("T", "", _name, "LastUpdated") : null;
        public int RecordCount => Appended ? Convert.ToInt32(Db.Scalar("SELECT count(*) FROM " + Dao.Q(_name))) : 0;
        public bool Updatable => !Db.ReadOnly;

        public DFields Fields { get; }
        public DIndexes Indexes { get; }
        public DProperties Properties => new DProperties(this, "Name", "Updatable", "DateCreated", "LastUpdated", "Connect", "Attributes",
            "SourceTableName", "RecordCount", "ValidationRule", "ValidationText");

        public DField CreateField(string name = null, int type = -1, int size = -1) => new DField(name, type, size);
        public DIndex CreateIndex(string name = null) => new DIndex(name ?? "");
        public DProperty CreateProperty(string name = null, int type = -1, object value = null, bool ddl = false) => new DProperty(name ?? "", type, value);

        public DRecordset OpenRecordset(int type = 0, int options = 0)
        {
            if (!Appended) throw Dao.Err(3219);
            return new DRecordset(Db, _name, type == 0 ? Dao.dbOpenTable : type, options);
        }
    }

    public class DFields : DCollectionBase<DField>
    {
        internal DTabledef Table;
        internal DRelation Relation;
        internal bool Fixed;

        internal override void Load()
        {
            if (Table == null || !Table.Appended) return;
            DDataBase db = Table.Db;
            string sql = Convert.ToString(db.Scalar("SELECT sql FROM sqlite_master WHERE type='table' AND name=@p0", Table.Name)) ?? "";
            bool autoTable = sql.IndexOf("AUTOINCREMENT", StringComparison.OrdinalIgnoreCase) >= 0;
            List = db.Rows("PRAGMA table_info(" + Dao.Q(Table.Name) + ")").Select(r =>
            {
                int type = Dao.ParseType(r[2] as string, out int size);
                bool auto = autoTable && Convert.ToInt64(r[5]) == 1 && string.Equals(r[2] as string, "INTEGER", StringComparison.OrdinalIgnoreCase);
                var f = new DField((string)r[1], type, size)
                {
                    Table = Table,
                    OrdinalPos = Convert.ToInt16(r[0]),
                    Attrs = (Dao.Variable(type) ? Dao.dbVariableField : Dao.dbFixedField) | (auto ? Dao.dbAutoIncrField : Dao.dbUpdatableField),
                    Req = Convert.ToInt64(r[3]) != 0,
                    Default = r[4] is DBNull ? "" : (string)r[4],
                };
                f.LoadMeta(db, Table.Name);
                return f;
            }).ToList();
        }

        public void Append(DField f)
        {
            if (Fixed || (Relation != null && Relation.Appended)) throw Dao.Err(3219);
            if (List.Any(o => string.Equals(o.Name, f.Name, StringComparison.OrdinalIgnoreCase)))
                throw new DaoException(3191, "Cannot define field more than once.");
            if (Table != null && Table.Appended)
            {
                string def = Dao.Q(f.Name) + " " + Dao.DeclType(f.FieldType, f.Size);
                if (!string.IsNullOrEmpty(f.DefaultValue)) def += " DEFAULT " + DField.DefaultSql(f.DefaultValue);
                if (f.Required) def += " NOT NULL";
                if ((f.Attributes & Dao.dbAutoIncrField) != 0) throw Dao.Err(3219);
                Table.Db.Exec("ALTER TABLE " + Dao.Q(Table.Name) + " ADD COLUMN " + def);
                f.SaveMeta(Table.Db, Table.Name);
                Load();
                return;
            }
            f.Table = Table;
            List.Add(f);
        }

        public void Delete(string name)
        {
            DField f = this[name];
            if (Fixed || (Relation != null && Relation.Appended)) throw Dao.Err(3219);
            if (Table != null && Table.Appended)
            {
                DDataBase db = Table.Db;
                if (db.HasTable("MSysRelationships") && Convert.ToInt64(db.Scalar(
                        "SELECT count(*) FROM MSysRelationships WHERE (szObject=@p0 AND szColumn=@p1) OR (szReferencedObject=@p0 AND szReferencedColumn=@p1)",
                        Table.Name, f.Name)) > 0)
                    throw Dao.Err(3303);
                db.Exec("ALTER TABLE " + Dao.Q(Table.Name) + " DROP COLUMN " + Dao.Q(f.Name));
                db.DropMeta("F", Table.Name, f.Name);
                Load();
                return;
            }
            List.Remove(f);
        }
    }

    // A field of a table, index, relation, query or recordset.
    public class DField : INamed
    {
        internal DTabledef Table;
        internal DRecordset Rs;
        internal int Ord;
        private string _name;
        private short _type;
        private int _size;
        internal int Attrs;
        internal short OrdinalPos;
        internal bool Req;
        internal string Default = "";
        private bool _allowZeroLength;
        private string _validationRule = "", _validationText = "", _foreignName = "";
        internal string SrcTable = "", SrcField = "";

        internal DField(string name, int type, int size)
        {
            _name = name ?? "";
            _type = (short)(type < 0 ? Dao.dbText : type);
            _size = size < 0 ? Dao.DefaultSize(_type) : size;
            Attrs = Dao.Variable(_type) ? Dao.dbVariableField : Dao.dbFixedField;
        }

        private bool Bound => Table != null && Table.Appended;

        private void Fix() { if (Bound || Rs != null) throw Dao.Err(3219); }

        public string Name
        {
            get => _name;
            set
            {
                if (Rs != null) throw Dao.Err(3219);
                if (Bound)
                {
                    DDataBase db = Table.Db;
                    db.Exec("ALTER TABLE " + Dao.Q(Table.Name) + " RENAME COLUMN " + Dao.Q(_name) + " TO " + Dao.Q(value));
                    if (db.HasTable("MSysDaoMeta")) db.Exec("UPDATE MSysDaoMeta SET Name=@p2 WHERE Kind='F' AND Owner=@p0 AND Name=@p1", Table.Name, _name, value);
                    if (db.HasTable("MSysRelationships"))
                    {
                        db.Exec("UPDATE MSysRelationships SET szColumn=@p2 WHERE szObject=@p0 AND szColumn=@p1", Table.Name, _name, value);
                        db.Exec("UPDATE MSysRelationships SET szReferencedColumn=@p2 WHERE szReferencedObject=@p0 AND szReferencedColumn=@p1", Table.Name, _name, value);
                    }
                }
                _name = value;
            }
        }

        public short FieldType { get => _type; set { Fix(); _type = value; if (_size == 0 || !Dao.Variable(value)) _size = Dao.DefaultSize(value); } }
        public int Size { get => _size; set { Fix(); _size = value; } }
        public int Attributes { get => Attrs; set { Fix(); Attrs = value; } }
        public short OrdinalPosition { get => OrdinalPos; set { Fix(); OrdinalPos = value; } }
        public bool Required { get => Req; set { Fix(); Req = value; } }
        public string DefaultValue { get => Default; set { Fix(); Default = value ?? ""; } }
        public bool AllowZeroLength { get => _allowZeroLength; set { _allowZeroLength = value; Keep("AllowZeroLength", value); } }
        public string ValidationRule { get => _validationRule; set { _validationRule = value ?? ""; Keep("ValidationRule", _validationRule); } }
        public string ValidationText { get => _validationText; set { _validationText = value ?? ""; Keep("ValidationText", _validationText); } }
        public string ForeignName { get => _foreignName; set { if (Bound || Rs != null) throw Dao.Err(3219); _foreignName = value ?? ""; } }
        public bool ValidateOnSet { get; set; }
        public string SourceTable => Bound ? Table.Name : SrcTable;
        public string SourceField => Bound ? _name : SrcField;
        public bool DataUpdatable => Rs != null && Rs.Updatable && (Attrs & Dao.dbAutoIncrField) == 0 && SrcField != "";

        public int FieldSize
        {
            get
            {
                if (Rs == null) throw Dao.Err(3219);
                object v = Value;
                return v is string s ? s.Length : v is byte[] b ? b.Length : v is DBNull ? 0 : _size;
            }
        }

        public object Value
        {
            get => Rs != null ? Rs.GetValue(Ord) : throw Dao.Err(3219);
            set { if (Rs == null) throw Dao.Err(3219); Rs.SetValue(Ord, value); }
        }

        public object ValueAsObject { get => Value; set => Value = value; }

        public DProperty CreateProperty(string name = null, int type = -1, string value = null, bool ddl = false) => new DProperty(name ?? "", type, value);

        public DProperties Properties => Rs != null
            ? new DProperties(this, "Value", "Name", "Type:FieldType", "Size", "Attributes", "OrdinalPosition", "SourceField", "SourceTable", "DataUpdatable", "ValidateOnSet")
            : new DProperties(this, "Name", "Type:FieldType", "Size", "Attributes", "OrdinalPosition", "Required", "AllowZeroLength",
                "DefaultValue", "ValidationRule", "ValidationText", "SourceField", "SourceTable", "ForeignName");

        // What SQLite cannot keep for a column goes to MSysDaoMeta.
        private void Keep(string prop, object value) { if (Bound) Table.Db.SetMeta("F", Table.Name, _name, prop, value); }

        internal void SaveMeta(DDataBase db, string table)
        {
            db.SetMeta("F", table, _name, "AllowZeroLength", _allowZeroLength);
            db.SetMeta("F", table, _name, "ValidationRule", _validationRule);
            db.SetMeta("F", table, _name, "ValidationText", _validationText);
            db.SetMeta("F", table, _name, "DefaultValue", Default);
        }

        internal void LoadMeta(DDataBase db, string table)
        {
            _allowZeroLength = Convert.ToBoolean(db.Meta("F", table, _name, "AllowZeroLength") ?? false);
            _validationRule = Convert.ToString(db.Meta("F", table, _name, "ValidationRule") ?? "");
            _validationText = Convert.ToString(db.Meta("F", table, _name, "ValidationText") ?? "");
            Default = Convert.ToString(db.Meta("F", table, _name, "DefaultValue") ?? Default);
        }

        // A DAO default-value expression as a SQLite DEFAULT: numbers stay, "text" becomes 'text'.
        internal static string DefaultSql(string dao)
        {
            string d = dao.Trim();
            if (double.TryParse(d, NumberStyles.Float, CultureInfo.InvariantCulture, out _) || d.StartsWith("'")) return d;
            if (d.Length > 1 && d.StartsWith("\"") && d.EndsWith("\"")) d = d.Substring(1, d.Length - 2);
            return "'" + d.Replace("'", "''") + "'";
        }
    }

    public class DIndexes : DCollectionBase<DIndex>
    {
        private readonly DTabledef _table;
        internal DIndexes(DTabledef table) { _table = table; }

        internal override void Load()
        {
            if (!_table.Appended) return;
            DDataBase db = _table.Db;
            List = db.Rows("PRAGMA index_list(" + Dao.Q(_table.Name) + ")").Select(r =>
            {
                string name = (string)r[1];
                var ix = new DIndex(name)
                {
                    Table = _table,
                    Uniq = Convert.ToInt64(r[2]) != 0,
                    Prim = (string)r[3] == "pk" || Convert.ToBoolean(db.Meta("I", _table.Name, name, "Primary") ?? false),
                    Flags = new[] { "Clustered", "IgnoreNulls", "Required", "Foreign" }
                        .ToDictionary(p => p, p => Convert.ToBoolean(db.Meta("I", _table.Name, name, p) ?? false)),
                };
                foreach (object[] c in db.Rows("PRAGMA index_xinfo(" + Dao.Q(name) + ")").Where(c => Convert.ToInt64(c[5]) == 1))
                    ix.Fields.List.Add(new DField((string)c[2], -1, -1) { Attrs = Convert.ToInt64(c[3]) != 0 ? Dao.dbDescending : 0 });
                return ix;
            }).ToList();
        }

        public void Append(DIndex ix)
        {
            if (ix.Fields.Count == 0) throw Dao.Err(3264);
            if (ix.Primary && List.Any(o => o.Primary)) throw new DaoException(3283, "Primary key already exists.");
            if (_table.Appended)
            {
                DDataBase db = _table.Db;
                string cols = string.Join(", ", ix.Fields.List.Select(f => Dao.Q(f.Name) + ((f.Attributes & Dao.dbDescending) != 0 ? " DESC" : "")));
                string where = ix.IgnoreNulls ? " WHERE " + string.Join(" AND ", ix.Fields.List.Select(f => Dao.Q(f.Name) + " IS NOT NULL")) : "";
                db.Exec("CREATE " + (ix.Unique || ix.Primary ? "UNIQUE " : "") + "INDEX " + Dao.Q(ix.Name) + " ON " + Dao.Q(_table.Name) + " (" + cols + ")" + where);
                db.SetMeta("I", _table.Name, ix.Name, "Primary", ix.Primary);
                foreach (var p in ix.Flags) db.SetMeta("I", _table.Name, ix.Name, p.Key, p.Value);
                Load();
                return;
            }
            List.Add(ix);
        }

        public void Delete(string name)
        {
            DIndex ix = this[name];
            if (_table.Appended)
            {
                _table.Db.Exec("DROP INDEX " + Dao.Q(ix.Name));
                _table.Db.DropMeta("I", _table.Name, ix.Name);
                Load();
                return;
            }
            List.Remove(ix);
        }
    }

    public class DIndex : INamed
    {
        internal DTabledef Table;
        private string _name;
        internal bool Prim, Uniq;
        internal Dictionary<string, bool> Flags = new Dictionary<string, bool> { { "Clustered", false }, { "IgnoreNulls", false }, { "Required", false }, { "Foreign", false } };

        internal DIndex(string name) { _name = name; Fields = new DIndexFields(this); }

        internal bool Appended => Table != null && Table.Appended;
        private void Fix() { if (Appended) throw Dao.Err(3219); }

        public string Name { get => _name; set { Fix(); _name = value; } }
        public bool Primary { get => Prim; set { Fix(); Prim = value; } }
        public bool Unique { get => Uniq || Prim; set { Fix(); Uniq = value; } }
        public bool Clustered { get => Flags["Clustered"]; set { Fix(); Flags["Clustered"] = value; } }
        public bool IgnoreNulls { get => Flags["IgnoreNulls"]; set { Fix(); Flags["IgnoreNulls"] = value; } }
        public bool Required { get => Flags["Required"]; set { Fix(); Flags["Required"] = value; } }
        public bool Foreign => Flags["Foreign"];
        public DIndexFields Fields { get; }

        public int DistinctCount => Appended
            ? Convert.ToInt32(Table.Db.Scalar("SELECT count(*) FROM (SELECT DISTINCT " + string.Join(", ", Fields.List.Select(f => Dao.Q(f.Name))) + " FROM " + Dao.Q(Table.Name) + ")"))
            : 0;

        public DField CreateField(string name = null, int type = -1, int size = -1) => new DField(name, type, size);

        public DProperties Properties => new DProperties(this, "Name", "Primary", "Unique", "Clustered", "IgnoreNulls", "Required", "Foreign", "DistinctCount");
    }

    public interface _DIndexFields
    {
        int Count { get; }
        void Append(DField field);
        void Delete(string name);
        DField this[object index] { get; }
        IEnumerable Items { get; }
        void Refresh();
    }

    // The fields of an index: a 1-based collection, as the library's own collections are.
    public class DIndexFields : DCollectionBase<DField>, _DIndexFields
    {
        private readonly DIndex _index;
        internal DIndexFields(DIndex index) { _index = index; }
        internal override int Base => 1;

        public IEnumerable Items => List.ToList();

        public void Append(DField field)
        {
            if (_index.Appended) throw Dao.Err(3219);
            List.Add(field);
        }

        public void Delete(string name)
        {
            DField f = this[name];
            if (_index.Appended) throw Dao.Err(3219);
            List.Remove(f);
        }
    }

    public class DRelations : DCollectionBase<DRelation>
    {
        private readonly DDataBase _db;
        internal DRelations(DDataBase db) { _db = db; Load(); }

        internal override void Load()
        {
            if (!_db.HasTable("MSysRelationships")) { List = new List<DRelation>(); return; }
            List = _db.Rows("SELECT szRelationship, szReferencedObject, szObject, grbit, szReferencedColumn, szColumn FROM MSysRelationships ORDER BY szRelationship, icolumn")
                .GroupBy(r => (string)r[0]).Select(g =>
                {
                    object[] first = g.First();
                    var rel = new DRelation(_db, g.Key) { Table = (string)first[1], ForeignTable = (string)first[2], Attributes = Convert.ToInt32(first[3]) };
                    foreach (object[] r in g) rel.Fields.List.Add(new DField((string)r[4], -1, -1) { ForeignName = (string)r[5] });
                    rel.Appended = true;
                    return rel;
                }).ToList();
        }

        // Stores the relation as Jet does and, unless dbRelationDontEnforce, keeps it with triggers.
        public void Append(DRelation rel)
        {
            if (rel.Fields.Count == 0) throw Dao.Err(3264);
            DTabledef parent = _db.TableDefs[rel.Table], child = _db.TableDefs[rel.ForeignTable];
            foreach (DField f in rel.Fields.List) { var unused = parent.Fields[f.Name]; unused = child.Fields[f.ForeignName]; }
            _db.EnsureMeta();
            int i = 0, n = rel.Fields.Count;
            foreach (DField f in rel.Fields.List)
                _db.Exec("INSERT INTO MSysRelationships (ccolumn, grbit, icolumn, szColumn, szObject, szReferencedColumn, szReferencedObject, szRelationship) " +
                         "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", n, rel.Attributes, i++, f.ForeignName, child.Name, f.Name, parent.Name, rel.Name);
            if ((rel.Attributes & Dao.dbRelationDontEnforce) == 0) Enforce(rel, parent.Name, child.Name);
            rel.Appended = true;
            List.Add(rel);
        }

        private void Enforce(DRelation rel, string parent, string child)
        {
            var fs = rel.Fields.List;
            string T(int k) => Dao.Q("dao_rel_" + rel.Name + "_" + k);
            string childCols = string.Join(", ", fs.Select(f => Dao.Q(f.ForeignName)));
            string parentCols = string.Join(", ", fs.Select(f => Dao.Q(f.Name)));
            string notNull = string.Join(" AND ", fs.Select(f => "NEW." + Dao.Q(f.ForeignName) + " IS NOT NULL"));
            string parentHas = "EXISTS (SELECT 1 FROM " + Dao.Q(parent) + " WHERE " + string.Join(" AND ", fs.Select(f => Dao.Q(parent) + "." + Dao.Q(f.Name) + " = NEW." + Dao.Q(f.ForeignName))) + ")";
            string need = "SELECT RAISE(ABORT, 'You cannot add or change a record because a related record is required in table ''" + parent.Replace("'", "''") + "''.')";
            string childHas = "EXISTS (SELECT 1 FROM " + Dao.Q(child) + " WHERE " + string.Join(" AND ", fs.Select(f => Dao.Q(f.ForeignName) + " = OLD." + Dao.Q(f.Name))) + ")";
            string has = "SELECT RAISE(ABORT, 'The record cannot be deleted or changed because table ''" + child.Replace("'", "''") + "'' includes related records.')";
            string childWhere = string.Join(" AND ", fs.Select(f => Dao.Q(f.ForeignName) + " = OLD." + Dao.Q(f.Name)));
            _db.Exec("CREATE TRIGGER " + T(1) + " BEFORE INSERT ON " + Dao.Q(child) + " WHEN " + notNull + " AND NOT " + parentHas + " BEGIN " + need + "; END");
            _db.Exec("CREATE TRIGGER " + T(2) + " BEFORE UPDATE OF " + childCols + " ON " + Dao.Q(child) + " WHEN " + notNull + " AND NOT " + parentHas + " BEGIN " + need + "; END");
            _db.Exec((rel.Attributes & Dao.dbRelationDeleteCascade) != 0
                ? "CREATE TRIGGER " + T(3) + " AFTER DELETE ON " + Dao.Q(parent) + " BEGIN DELETE FROM " + Dao.Q(child) + " WHERE " + childWhere + "; END"
                : "CREATE TRIGGER " + T(3) + " BEFORE DELETE ON " + Dao.Q(parent) + " WHEN " + childHas + " BEGIN " + has + "; END");
            _db.Exec((rel.Attributes & Dao.dbRelationUpdateCascade) != 0
                ? "CREATE TRIGGER " + T(4) + " AFTER UPDATE OF " + parentCols + " ON " + Dao.Q(parent) + " BEGIN UPDATE " + Dao.Q(child) + " SET " +
                  string.Join(", ", fs.Select(f => Dao.Q(f.ForeignName) + " = NEW." + Dao.Q(f.Name))) + " WHERE " + childWhere + "; END"
                : "CREATE TRIGGER " + T(4) + " BEFORE UPDATE OF " + parentCols + " ON " + Dao.Q(parent) + " WHEN " + childHas + " AND NOT (" +
                  string.Join(" AND ", fs.Select(f => "OLD." + Dao.Q(f.Name) + " IS NEW." + Dao.Q(f.Name))) + ") BEGIN " + has + "; END");
        }

        public void Delete(string name)
        {
            DRelation rel = this[name];
            _db.Exec("DELETE FROM MSysRelationships WHERE szRelationship=@p0", rel.Name);
            for (int k = 1; k <= 4; k++) _db.Exec("DROP TRIGGER IF EXISTS " + Dao.Q("dao_rel_" + rel.Name + "_" + k));
            List.Remove(rel);
        }
    }

    public class DRelation : INamed
    {
        private readonly DDataBase _db;
        internal bool Appended;
        private string _name, _table = "", _foreignTable = "";
        private int _attributes;

        internal DRelation(DDataBase db, string name) { _db = db; _name = name; Fields = new DFields { Relation = this }; }

        private void Fix() { if (Appended) throw Dao.Err(3219); }

        public string Name { get => _name; set { Fix(); _name = value; } }
        public string Table { get => _table; set { Fix(); _table = value; } }
        public string ForeignTable { get => _foreignTable; set { Fix(); _foreignTable = value; } }
        public int Attributes { get => _attributes; set { Fix(); _attributes = value; } }
        public DFields Fields { get; }
        public DProperties Properties => new DProperties(this, "Name", "Table", "ForeignTable", "Attributes");

        public DField CreateField(string name = null, int type = -1, int size = -1) => new DField(name, type, size);
    }

    public class DQuerydefs : DCollectionBase<DQuerydef>
    {
        private readonly DDataBase _db;
        internal DQuerydefs(DDataBase db) { _db = db; Load(); }

        internal override void Load()
        {
            if (!_db.HasTable("MSysDaoMeta")) { List = new List<DQuerydef>(); return; }
            List = _db.Rows("SELECT Name FROM MSysDaoMeta WHERE Kind='Q' AND Prop='SQL' ORDER BY Name")
                .Select(r => new DQuerydef(_db, (string)r[0], null) { Appended = true }).ToList();
        }

        internal string SqlOf(string source)
        {
            DQuerydef q = List.FirstOrDefault(o => string.Equals(o.Name, source, StringComparison.OrdinalIgnoreCase));
            return q != null ? q.SQL : source;
        }

        public void Append(DQuerydef q)
        {
            if (List.Any(o => string.Equals(o.Name, q.Name, StringComparison.OrdinalIgnoreCase)))
                throw new DaoException(3012, "Object '" + q.Name + "' already exists.");
            _db.SetMeta("Q", "", q.Name, "SQL", q.SQL);
            _db.SetMeta("Q", "", q.Name, "Connect", q.Connect);
            _db.SetMeta("Q", "", q.Name, "DateCreated", DDataBase.Now);
            _db.SetMeta("Q", "", q.Name, "LastUpdated", DDataBase.Now);
            q.Appended = true;
            List.Add(q);
        }

        public void Delete(string name)
        {
            DQuerydef q = this[name];
            _db.DropMeta("Q", "", q.Name);
            List.Remove(q);
        }
    }

    public interface _DQuerydef
    {
        void QuerydefClose();
        string Connect { get; set; }
        DProperty CreateProperty(string name, int type, string value, bool ddl);
        DateTime DateCreated { get; }
        void Execute(object options);
        DFields Fields { get; }
        DateTime LastUpdated { get; }
        string Name { get; set; }
        DRecordset OpenRecordset(string source, object type, object options, object lockEdits);
        DProperties Properties { get; }
        string SQL { get; set; }
        int QuerydefType { get; }
        bool Updatable { get; }
    }

    public class DQuerydef : _DQuerydef, INamed
    {
        private readonly DDataBase _db;
        internal bool Appended;
        private string _name, _sql, _connect = "";
        private readonly DateTime _created = DateTime.Now;

        internal DQuerydef(DDataBase db, string name, string sql) { _db = db; _name = name; _sql = sql; }

        private object Get(string prop, object local) => Appended ? _db.Meta("Q", "", _name, prop) ?? local : local;

        private void Set(string prop, object value)
        {
            if (!Appended) return;
            _db.SetMeta("Q", "", _name, prop, value);
            _db.SetMeta("Q", "", _name, "LastUpdated", DDataBase.Now);
        }

        public string Name
        {
            get => _name;
            set
            {
                if (Appended) _db.Exec("UPDATE MSysDaoMeta SET Name=@p1 WHERE Kind='Q' AND Name=@p0", _name, value);
                _name = value;
            }
        }

        public string SQL { get => Convert.ToString(Get("SQL", _sql)); set { _sql = value; Set("SQL", value); } }
        public string Connect { get => Convert.ToString(Get("Connect", _connect)); set { _connect = value; Set("Connect", value); } }
        public DateTime DateCreated => Appended ? (DateTime)_db.MetaDate("Q", "", _name, "DateCreated") : _created;
        public DateTime LastUpdated => Appended ? (DateTime)_db.MetaDate("Q", "", _name, "LastUpdated") : _created;
        public bool Updatable => !_db.ReadOnly;

        // DAO's QueryDefTypeEnum, from the statement's first word.
        public int QuerydefType
        {
            get
            {
                string w = (SQL ?? "").TrimStart().Split(' ', '\t', '\r', '\n')[0].ToUpperInvariant();
                switch (w)
                {
                    case "SELECT": return SQL.IndexOf(" INTO ", StringComparison.OrdinalIgnoreCase) > 0 ? 80 : 0;
                    case "TRANSFORM": return 16;
                    case "DELETE": return 32;
                    case "UPDATE": return 48;
                    case "INSERT": return 64;
                    case "CREATE": case "ALTER": case "DROP": return 96;
                    default: return 240;
                }
            }
        }

        public DFields Fields
        {
            get
            {
                var fields = new DFields { Fixed = true };
                if (QuerydefType != 0) return fields;
                using (var c = _db.Cmd(SQL))
                using (var r = c.ExecuteReader())
                    for (int i = 0; i < r.FieldCount; i++)
                    {
                        int type = Dao.ParseType(r.GetDataTypeName(i), out int size);
                        fields.List.Add(new DField(r.GetName(i), type, size) { OrdinalPos = (short)i });
                    }
                return fields;
            }
        }

        public DProperties Properties => new DProperties(this, "Name", "SQL", "Type:QuerydefType", "Connect", "DateCreated", "LastUpdated", "Updatable");

        public DProperty CreateProperty(string name, int type, string value, bool ddl) => new DProperty(name ?? "", type, value);

        public void Execute(object options)
        {
            if (QuerydefType == 0) throw Dao.Err(3065);
            if (_db.ReadOnly) throw Dao.Err(3027);
            _db.Exec(SQL);
        }

        public DRecordset OpenRecordset(string source, object type, object options, object lockEdits)
            => new DRecordset(_db, string.IsNullOrEmpty(source) ? SQL : source, Convert.ToInt32(type ?? 0), Convert.ToInt32(options ?? 0));

        public void QuerydefClose() { }
    }
}
