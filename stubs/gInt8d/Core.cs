// Replacement for the gInt8d DAO wrapper library (DDatabaseManager, DDataBase and its collections): the DAO
// object model kept in a SQLite file through Mono.Data.Sqlite. Tables, columns and indexes are SQLite's own;
// what SQLite has no place for (table and query dates, validation texts, primary-key flags, query SQL) is kept
// in the table MSysDaoMeta, relations in MSysRelationships with the columns Jet gives that table.
// DAO's conventions hold: collections are 0-based (the index fields 1-based), DataTypeEnum codes, field
// Attributes bits, DAO error texts.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using Mono.Data.Sqlite;

namespace gInt8d
{
    /// <summary>
    /// Imitates a DAO object model over a SQLite file. DDatabaseManager opens or creates DDataBase
    /// objects, each holding its own SQLite connection, and runs workspace transactions as numbered
    /// savepoints on every open database. Dao converts between DAO type codes, declared SQLite
    /// column types and .NET values, and writes dates as sortable text so that criteria compare
    /// them as text. Collections find an item by 0-based position or by name regardless of case,
    /// and throw error 3265 otherwise. What SQLite cannot hold, such as user-defined database
    /// properties, goes into MSysDaoMeta, which is created on the first write.
    /// </summary>
    public class DaoException : Exception
    {
        public int Number { get; }
        public DaoException(int number, string message) : base(message) { Number = number; }
    }

    internal interface INamed { string Name { get; } }

    internal static class Dao
    {
        internal const int dbBoolean = 1, dbByte = 2, dbInteger = 3, dbLong = 4, dbCurrency = 5, dbSingle = 6, dbDouble = 7,
            dbDate = 8, dbBinary = 9, dbText = 10, dbLongBinary = 11, dbMemo = 12, dbGUID = 15, dbBigInt = 16,
            dbVarBinary = 17, dbChar = 18, dbNumeric = 19, dbDecimal = 20, dbFloat = 21, dbTime = 22, dbTimeStamp = 23;
        internal const int dbFixedField = 1, dbVariableField = 2, dbAutoIncrField = 16, dbUpdatableField = 32, dbDescending = 1;
        internal const int dbRelationDontEnforce = 2, dbRelationUpdateCascade = 256, dbRelationDeleteCascade = 4096;
        internal const int dbSystemObject = unchecked((int)0x80000002);
        internal const int dbOpenTable = 1, dbOpenDynaset = 2, dbOpenSnapshot = 4, dbOpenForwardOnly = 8, dbReadOnly = 4, dbAppendOnly = 8;

        internal static DaoException Err(int n)
        {
            switch (n)
            {
                case 3001: return new DaoException(n, "Invalid argument.");
                case 3019: return new DaoException(n, "Operation invalid without a current index.");
                case 3020: return new DaoException(n, "Update or CancelUpdate without AddNew or Edit.");
                case 3021: return new DaoException(n, "No current record.");
                case 3027: return new DaoException(n, "Cannot update. Database or object is read-only.");
                case 3034: return new DaoException(n, "You tried to commit or rollback a transaction without first beginning a transaction.");
                case 3065: return new DaoException(n, "Cannot execute a select query.");
                case 3163: return new DaoException(n, "The field is too small to accept the amount of data you attempted to add.");
                case 3164: return new DaoException(n, "Field cannot be updated.");
                case 3167: return new DaoException(n, "Record is deleted.");
                case 3204: return new DaoException(n, "Database already exists.");
                case 3219: return new DaoException(n, "Invalid operation.");
                case 3251: return new DaoException(n, "Operation is not supported for this type of object.");
                case 3264: return new DaoException(n, "No field defined--cannot append TableDef or Index.");
                case 3265: return new DaoException(n, "Item not found in this collection.");
                case 3270: return new DaoException(n, "Property not found.");
                case 3367: return new DaoException(n, "Cannot append. An object with that name already exists in the collection.");
                case 3303: return new DaoException(n, "Cannot delete this field or table. It is part of one or more relationships.");
                case 3384: return new DaoException(n, "You can't delete a built-in property.");
                case 3421: return new DaoException(n, "Data type conversion error.");
                default: return new DaoException(n, "DAO error " + n + ".");
            }
        }

        internal static string Q(string name) => "[" + name.Replace("]", "]]") + "]";

        internal static int DefaultSize(int type)
        {
            switch (type)
            {
                case dbBoolean: case dbByte: return 1;
                case dbInteger: return 2;
                case dbLong: case dbSingle: return 4;
                case dbCurrency: case dbDouble: case dbDate: case dbBigInt: case dbFloat: case dbTime: case dbTimeStamp: return 8;
                case dbGUID: return 16;
                case dbText: case dbChar: case dbBinary: case dbVarBinary: return 255;
                case dbDecimal: case dbNumeric: return 16;
                default: return 0;
            }
        }

        internal static bool Variable(int type) => type == dbText || type == dbMemo || type == dbBinary || type == dbVarBinary || type == dbLongBinary;

        // The declared SQLite column type that stands for a DAO type (Jet's DDL names, so the affinity fits).
        internal static string DeclType(int type, int size)
        {
            switch (type)
            {
                case dbBoolean: return "BIT";
                case dbByte: return "BYTE";
                case dbInteger: return "SHORT";
                case dbLong: return "LONG";
                case dbCurrency: return "CURRENCY";
                case dbSingle: return "SINGLE";
                case dbDouble: return "DOUBLE";
                case dbDate: return "DATETIME";
                case dbBinary: return "BINARY(" + size + ")";
                case dbText: return "TEXT(" + size + ")";
                case dbLongBinary: return "LONGBINARY";
                case dbMemo: return "LONGTEXT";
                case dbGUID: return "GUID";
                case dbBigInt: return "BIGINT";
                case dbVarBinary: return "VARBINARY(" + size + ")";
                case dbChar: return "CHAR(" + size + ")";
                case dbNumeric: return "NUMERIC";
                case dbDecimal: return "DECIMAL";
                case dbFloat: return "FLOAT";
                case dbTime: return "TIME";
                case dbTimeStamp: return "TIMESTAMP";
                default: throw Err(3421);
            }
        }

        // A declared type back to the DAO type and size; also reads the names other SQLite tools write.
        internal static int ParseType(string decl, out int size)
        {
            size = 0;
            string d = (decl ?? "").Trim().ToUpperInvariant();
            int p = d.IndexOf('(');
            if (p >= 0)
            {
                int.TryParse(new string(d.Substring(p + 1).TakeWhile(char.IsDigit).ToArray()), out size);
                d = d.Substring(0, p).Trim();
            }
            int t;
            switch (d)
            {
                case "BIT": case "BOOLEAN": case "BOOL": case "YESNO": t = dbBoolean; break;
                case "BYTE": case "TINYINT": t = dbByte; break;
                case "SHORT": case "SMALLINT": t = dbInteger; break;
                case "LONG": case "INT": case "INTEGER": case "COUNTER": t = dbLong; break;
                case "CURRENCY": case "MONEY": t = dbCurrency; break;
                case "SINGLE": t = dbSingle; break;
                case "DOUBLE": case "REAL": case "DOUBLE PRECISION": t = dbDouble; break;
                case "DATETIME": case "DATE": t = dbDate; break;
                case "BINARY": t = dbBinary; break;
                case "TEXT": case "VARCHAR": case "NVARCHAR": t = size > 0 ? dbText : dbMemo; break;
                case "LONGTEXT": case "MEMO": case "CLOB": case "NTEXT": t = dbMemo; break;
                case "GUID": case "UNIQUEIDENTIFIER": t = dbGUID; break;
                case "BIGINT": t = dbBigInt; break;
                case "VARBINARY": t = dbVarBinary; break;
                case "CHAR": case "NCHAR": t = dbChar; break;
                case "NUMERIC": t = dbNumeric; break;
                case "DECIMAL": t = dbDecimal; break;
                case "FLOAT": t = dbFloat; break;
                case "TIME": t = dbTime; break;
                case "TIMESTAMP": t = dbTimeStamp; break;
                default: t = dbLongBinary; break;
            }
            if (size == 0) size = DefaultSize(t);
            return t;
        }

        internal static int TypeOfValue(object v)
        {
            switch (Type.GetTypeCode(v?.GetType()))
            {
                case TypeCode.Boolean: return dbBoolean;
                case TypeCode.Byte: return dbByte;
                case TypeCode.Int16: return dbInteger;
                case TypeCode.Int32: return dbLong;
                case TypeCode.Int64: return dbBigInt;
                case TypeCode.Single: return dbSingle;
                case TypeCode.Double: return dbDouble;
                case TypeCode.Decimal: return dbDecimal;
                case TypeCode.DateTime: return dbDate;
                case TypeCode.String: return dbText;
                default: return v is byte[] ? dbLongBinary : v is Guid ? dbGUID : dbText;
            }
        }

        // A value in the .NET type that DAO hands out for the field type; Null stays DBNull.
        internal static object To(int type, object v, CultureInfo ci = null)
        {
            if (v == null || v is DBNull) return DBNull.Value;
            ci = ci ?? CultureInfo.InvariantCulture;
            try
            {
                switch (type)
                {
                    case dbBoolean:
                        if (v is string s) return bool.TryParse(s, out bool b) ? b : Convert.ToDouble(s, ci) != 0;
                        return Convert.ToDouble(v, ci) != 0;
                    case dbByte: return Convert.ToByte(v, ci);
                    case dbInteger: return Convert.ToInt16(v, ci);
                    case dbLong: return Convert.ToInt32(v, ci);
                    case dbBigInt: return Convert.ToInt64(v, ci);
                    case dbCurrency: case dbDecimal: case dbNumeric: return Convert.ToDecimal(v, ci);
                    case dbSingle: return Convert.ToSingle(v, ci);
                    case dbDouble: case dbFloat: return Convert.ToDouble(v, ci);
                    case dbDate: case dbTime: case dbTimeStamp:
                        if (v is string ds) return DateTime.Parse(ds, ci);
                        return v is double od ? DateTime.FromOADate(od) : Convert.ToDateTime(v, ci);
                    case dbBinary: case dbVarBinary: case dbLongBinary:
                        if (v is byte[]) return v;
                        if (v is Guid g) return g.ToByteArray();
                        return System.Text.Encoding.UTF8.GetBytes(Convert.ToString(v, ci));
                    case dbGUID:
                        Guid guid = v is Guid gg ? gg : v is byte[] gb ? new Guid(gb) : new Guid(Convert.ToString(v, ci));
                        return guid.ToString("B").ToUpperInvariant();
                    default:
                        if (v is byte[] tb) return System.Text.Encoding.UTF8.GetString(tb);
                        if (v is DateTime dt) return dt.ToString(ci);
                        return Convert.ToString(v, ci);
                }
            }
            catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException || ex is ArgumentException)
            {
                throw Err(3421);
            }
        }

        // The value written to SQLite: dates as sortable text, so criteria on them compare as text does.
        internal static object ToDb(int type, object v)
        {
            object o = To(type, v);
            if (o is DateTime d) return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
            return o;
        }

        internal static int Compare(object a, object b)
        {
            bool na = a == null || a is DBNull, nb = b == null || b is DBNull;
            if (na || nb) return na == nb ? 0 : na ? -1 : 1;
            if (a is string sa && b is string sb) return string.Compare(sa, sb, StringComparison.CurrentCultureIgnoreCase);
            if (a is DateTime da && b is DateTime db) return da.CompareTo(db);
            if (a is bool ba && b is bool bb) return ba.CompareTo(bb);
            if (a is IConvertible && b is IConvertible && !(a is string) && !(b is string))
                return Convert.ToDecimal(a).CompareTo(Convert.ToDecimal(b));
            return string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCultureIgnoreCase);
        }

        // Jet criteria text in SQLite's words: #dates# become quoted sortable text, LIKE's * and ? become % and _.
        internal static string Criteria(string jet)
        {
            string s = System.Text.RegularExpressions.Regex.Replace(jet, "#([^#]+)#", m =>
                "'" + DateTime.Parse(m.Groups[1].Value, CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "'");
            return System.Text.RegularExpressions.Regex.Replace(s, @"(\bLIKE\s+)(['""])(.*?)\2", m =>
                m.Groups[1].Value + "'" + m.Groups[3].Value.Replace('*', '%').Replace('?', '_') + "'",
                System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        }
    }

    // The base of the DAO collections: 0-based by position, or by name without regard to case.
    public abstract class DCollectionBase<T> : IEnumerable where T : class
    {
        internal List<T> List = new List<T>();
        internal virtual int Base => 0;
        internal virtual void Load() { }

        public int Count => List.Count;

        public T this[object index]
        {
            get
            {
                if (index is string name)
                {
                    T found = List.FirstOrDefault(o => string.Equals(((INamed)o).Name, name, StringComparison.OrdinalIgnoreCase));
                    return found ?? throw Dao.Err(3265);
                }
                int i;
                try { i = Convert.ToInt32(index, CultureInfo.InvariantCulture) - Base; }
                catch (Exception) { throw Dao.Err(3265); }
                if (i < 0 || i >= List.Count) throw Dao.Err(3265);
                return List[i];
            }
        }

        public void Refresh() => Load();

        public IEnumerator GetEnumerator() => List.ToList().GetEnumerator();
    }

    public class DDatabaseManager
    {
        private readonly DDatabases _databases = new DDatabases();
        private int _level;

        public DDatabases Databases() => _databases;

        /// <summary>
        /// In this stub, connect is only stored and read back through Connect. DAO uses the connect
        /// string, for example to pass a database password or an ODBC source.
        /// </summary>
        public DDataBase OpenDatabase(string name, bool exclusive = false, bool readOnly = false, string connect = "")
        {
            if (!File.Exists(name)) throw new DaoException(3024, "Could not find file '" + name + "'.");
            var db = new DDataBase(this, name, readOnly, connect ?? "");
            if (exclusive) db.Exec("PRAGMA locking_mode=EXCLUSIVE");
            _databases.List.Add(db);
            return db;
        }

        public DDataBase CreateDatabase(string name, int locale, int options = 32)
        {
            if (File.Exists(name)) throw Dao.Err(3204);
            var db = new DDataBase(this, name, false, "");
            db.EnsureMeta();
            db.SetMeta("D", "", "", "Locale", locale);
            _databases.List.Add(db);
            return db;
        }

        /// <summary>
        /// In this stub, locale and options are ignored and the file is only copied with VACUUM
        /// INTO. DAO's CompactDatabase uses them to set the new file's collating order, version and
        /// encryption.
        /// </summary>
        public void CompactDatabase(string srcName, string dstName, string locale = null, int options = -1)
        {
            if (!File.Exists(srcName)) throw new DaoException(3024, "Could not find file '" + srcName + "'.");
            if (File.Exists(dstName)) throw Dao.Err(3204);
            using (var cn = new SqliteConnection("Data Source=" + srcName + ";Version=3;FailIfMissing=True"))
            {
                cn.Open();
                var cmd = cn.CreateCommand();
                cmd.CommandText = "VACUUM INTO @p0";
                cmd.Parameters.AddWithValue("@p0", Path.GetFullPath(dstName));
                cmd.ExecuteNonQuery();
            }
        }

        // Workspace transactions span every open database; savepoints let them nest as DAO's do.
        public void BeginTrans()
        {
            _level++;
            foreach (DDataBase db in _databases.List) db.Exec("SAVEPOINT dao" + _level);
        }

        public void CommitTrans()
        {
            if (_level == 0) throw Dao.Err(3034);
            foreach (DDataBase db in _databases.List) db.Exec("RELEASE dao" + _level);
            _level--;
        }

        public void Rollback()
        {
            if (_level == 0) throw Dao.Err(3034);
            foreach (DDataBase db in _databases.List)
            {
                db.Exec("ROLLBACK TO dao" + _level);
                db.Exec("RELEASE dao" + _level);
                db.TableDefs.Refresh();
                db.Relations.Refresh();
                db.QueryDefs.Refresh();
            }
            _level--;
        }

        internal void Closed(DDataBase db) => _databases.List.Remove(db);
    }

    public class DDatabases : DCollectionBase<DDataBase> { }

    public class DDataBase : INamed
    {
        private readonly DDatabaseManager _manager;
        internal SqliteConnection Cn;
        internal bool ReadOnly;
        private DTabledefs _tabledefs;
        private DRelations _relations;
        private DQuerydefs _querydefs;
        private readonly DRecordsets _recordsets = new DRecordsets();

        internal DDataBase(DDatabaseManager manager, string name, bool readOnly, string connect)
        {
            _manager = manager;
            Name = name;
            Connect = connect;
            ReadOnly = readOnly;
            Cn = new SqliteConnection("Data Source=" + name + ";Version=3" + (readOnly ? ";Read Only=True" : ""));
            Cn.Open();
        }

        public string Name { get; }
        public string Connect { get; }
        public bool Transactions => true;
        public bool Updatable => !ReadOnly;
        public string Version => Cn.ServerVersion;
        public int RecordsAffected { get; private set; }

        public DTabledefs TableDefs => _tabledefs ?? (_tabledefs = new DTabledefs(this));
        public DRelations Relations => _relations ?? (_relations = new DRelations(this));
        public DQuerydefs QueryDefs => _querydefs ?? (_querydefs = new DQuerydefs(this));
        public DRecordsets Recordsets => _recordsets;
        public DProperties Properties => new DProperties(this, "Name", "Connect", "Transactions", "Updatable", "Version", "RecordsAffected");

        public void Close()
        {
            foreach (DRecordset rs in _recordsets.List.ToList()) rs.CloseRecordset();
            Cn.Close();
            _manager.Closed(this);
        }

        public DTabledef CreateTableDef(string name = null) => new DTabledef(this, name ?? "", false);

        public DRelation CreateRelation(string name = null, string table = null, string foreignTable = null, int attributes = 0)
            => new DRelation(this, name ?? "") { Table = table ?? "", ForeignTable = foreignTable ?? "", Attributes = attributes };

        public DProperty CreateProperty(string name = null, int type = -1, object value = null, bool ddl = false)
            => new DProperty(name ?? "", type, value);

        // A named query is saved at once, as DAO does; an unnamed one stays temporary.
        public DQuerydef CreateQueryDef(string name = "", string sql = "")
        {
            var q = new DQuerydef(this, name ?? "", sql ?? "");
            if (!string.IsNullOrEmpty(name)) QueryDefs.Append(q);
            return q;
        }

        /// <summary>
        /// In this stub, options is ignored. In DAO, values such as dbFailOnError change how errors
        /// during the statement are handled.
        /// </summary>
        public void Execute(string source, object options = null)
        {
            if (ReadOnly) throw Dao.Err(3027);
            RecordsAffected = Exec(QueryDefs.SqlOf(source));
        }

        public DRecordset OpenRecordset(string source, int type = 0, int options = 0)
            => new DRecordset(this, source, type, options);

        /// <summary>
        /// Always throws 3251 in this stub. DAO's NewPassword changes the database password.
        /// </summary>
        public void NewPassword(string oldPassword, string newPassword) => throw Dao.Err(3251);

        // --- SQLite access ---------------------------------------------------------------------------------

        internal SqliteCommand Cmd(string sql, params object[] args)
        {
            var c = Cn.CreateCommand();
            c.CommandText = sql;
            for (int i = 0; i < args.Length; i++) c.Parameters.AddWithValue("@p" + i, args[i] ?? DBNull.Value);
            return c;
        }

        internal int Exec(string sql, params object[] args)
        {
            using (var c = Cmd(sql, args)) return c.ExecuteNonQuery();
        }

        internal object Scalar(string sql, params object[] args)
        {
            using (var c = Cmd(sql, args)) return c.ExecuteScalar();
        }

        internal List<object[]> Rows(string sql, params object[] args)
        {
            var rows = new List<object[]>();
            using (var c = Cmd(sql, args))
            using (var r = c.ExecuteReader())
                while (r.Read())
                {
                    var v = new object[r.FieldCount];
                    for (int i = 0; i < v.Length; i++) v[i] = r.IsDBNull(i) ? DBNull.Value : r.GetValue(i);
                    rows.Add(v);
                }
            return rows;
        }

        internal bool HasTable(string name)
            => Convert.ToInt64(Scalar("SELECT count(*) FROM sqlite_master WHERE type='table' AND name=@p0 COLLATE NOCASE", name)) > 0;

        internal void EnsureMeta()
        {
            if (ReadOnly) throw Dao.Err(3027);
            Exec("CREATE TABLE IF NOT EXISTS MSysDaoMeta (Kind TEXT COLLATE NOCASE, Owner TEXT COLLATE NOCASE, " +
                 "Name TEXT COLLATE NOCASE, Prop TEXT COLLATE NOCASE, Value, PRIMARY KEY (Kind, Owner, Name, Prop))");
            Exec("CREATE TABLE IF NOT EXISTS MSysRelationships (ccolumn LONG, grbit LONG, icolumn LONG, szColumn TEXT(64), " +
                 "szObject TEXT(64), szReferencedColumn TEXT(64), szReferencedObject TEXT(64), szRelationship TEXT(64))");
        }

        internal object Meta(string kind, string owner, string name, string prop)
        {
            if (!HasTable("MSysDaoMeta")) return null;
            object v = Scalar("SELECT Value FROM MSysDaoMeta WHERE Kind=@p0 AND Owner=@p1 AND Name=@p2 AND Prop=@p3", kind, owner, name, prop);
            return v is DBNull ? null : v;
        }

        internal void SetMeta(string kind, string owner, string name, string prop, object value)
        {
            EnsureMeta();
            Exec("INSERT OR REPLACE INTO MSysDaoMeta (Kind, Owner, Name, Prop, Value) VALUES (@p0, @p1, @p2, @p3, @p4)", kind, owner, name, prop, value);
        }

        internal void DropMeta(string kind, string owner, string name)
        {
            if (HasTable("MSysDaoMeta")) Exec("DELETE FROM MSysDaoMeta WHERE Kind=@p0 AND Owner=@p1 AND Name=@p2", kind, owner, name);
        }

        internal static string Now => DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);

        internal object MetaDate(string kind, string owner, string name, string prop)
        {
            object v = Meta(kind, owner, name, prop);
            return v == null ? null : (object)DateTime.Parse(Convert.ToString(v, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture);
        }
    }

    public interface _DProperty
    {
        bool Inherited { get; }
        string Name { get; set; }
        int PropertyType { get; set; }
        object Value { get; set; }
    }

    // A property: built in (read from and written to its object) or made by CreateProperty; once appended to a
    // database's Properties, its value is kept in MSysDaoMeta (Kind "P": a row for the type, one for the value).
    public class DProperty : _DProperty, INamed
    {
        internal DDataBase Db;
        private readonly object _owner;
        private readonly PropertyInfo _info;
        private string _name;
        private int _type;
        private object _value;

        internal DProperty(string name, int type, object value) { _name = name; _type = type; _value = value; }

        internal DProperty(object owner, string name, PropertyInfo info)
        {
            _owner = owner; _name = name; _info = info;
            Type t = Nullable.GetUnderlyingType(info.PropertyType) ?? info.PropertyType;
            _type = t == typeof(bool) ? Dao.dbBoolean : t == typeof(short) ? Dao.dbInteger : t == typeof(int) ? Dao.dbLong
                : t == typeof(long) ? Dao.dbBigInt : t == typeof(DateTime) ? Dao.dbDate : Dao.dbText;
        }

        internal bool BuiltIn => _info != null;
        public bool Inherited => false;

        public string Name
        {
            get => _name;
            set { if (BuiltIn) throw Dao.Err(3219); _name = value; }
        }

        public int PropertyType
        {
            get => _type;
            set { if (BuiltIn) throw Dao.Err(3219); _type = value; }
        }

        public object Value
        {
            get => BuiltIn ? _info.GetValue(_owner) : _value;
            set
            {
                if (!BuiltIn) { _value = value; Db?.SetMeta("P", "", _name, "Value", Dao.ToDb(_type, value)); return; }
                if (!_info.CanWrite || _info.GetSetMethod() == null) throw Dao.Err(3219);
                Type t = _info.PropertyType;
                _info.SetValue(_owner, t == typeof(object) ? value : Convert.ChangeType(value, t, CultureInfo.CurrentCulture));
            }
        }
    }

    public interface _DProperties
    {
        int Count { get; }
        void Append(DProperty property);
        void Delete(string name);
        DProperty this[object index] { get; }
        void Refresh();
    }

    public class DProperties : DCollectionBase<DProperty>, _DProperties
    {
        private readonly object _owner;
        private readonly string[] _names;

        // Each name is the DAO property name, or "DaoName:ClrName" where the .NET member is named otherwise.
        internal DProperties(object owner, params string[] names) { _owner = owner; _names = names; Load(); }

        internal override void Load()
        {
            List = _names.Select(n =>
            {
                string[] p = n.Split(':');
                return new DProperty(_owner, p[0], _owner.GetType().GetProperty(p[p.Length - 1]));
            }).ToList();
            if (_owner is DDataBase db && db.HasTable("MSysDaoMeta"))
                foreach (object[] r in db.Rows("SELECT t.Name, t.Value, v.Value FROM MSysDaoMeta t LEFT JOIN MSysDaoMeta v ON v.Kind='P' AND " +
                    "v.Owner='' AND v.Name=t.Name AND v.Prop='Value' WHERE t.Kind='P' AND t.Owner='' AND t.Prop='Type' ORDER BY t.rowid"))
                    List.Add(new DProperty((string)r[0], Convert.ToInt32(r[1]), Dao.To(Convert.ToInt32(r[1]), r[2])) { Db = db });
        }

        // User-defined properties are kept for a database only.
        public void Append(DProperty property)
        {
            // Appending to the Properties of any object other than a database throws 3251 here.
            // DAO also accepts user-defined properties on tabledefs, fields, indexes and
            // querydefs.
            if (!(_owner is DDataBase db)) throw Dao.Err(3251);
            if (List.Any(p => string.Equals(p.Name, property.Name, StringComparison.OrdinalIgnoreCase))) throw Dao.Err(3367);
            db.SetMeta("P", "", property.Name, "Type", property.PropertyType);
            property.Db = db;
            property.Value = property.Value;
            List.Add(property);
        }

        public void Delete(string name)
        {
            DProperty p = this[name];
            if (p.BuiltIn) throw Dao.Err(3384);
            ((DDataBase)_owner).DropMeta("P", "", p.Name);
            List.Remove(p);
        }
    }
}
