/*
 * Defines a field description and a keyed collection of such fields, plus the contracts that a
 * connection object and a database provider implement. CDAL_Fields stores each CDAL_Field in a VBA
 * Collection under the field's Name, so field names must be unique within one collection.
 * IDALConnection carries server, database and connection string settings and exposes an
 * IDALProvider. The provider carries the SQL operations: running commands and queries, reading
 * schema lists, building SQL fragments and writing rows.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using dalnoNex.DAL;

using System.Xml.Serialization;

namespace dalnoNex.IDAL
{
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class CDAL_Field
    {
        private string _Name;
        private string _ForeignName;
        /// <summary>
        /// The field's type is held in two separate forms, a .NET Type and a
        /// Constants.DataTypeEnum, and nothing in this class keeps the two in step.
        /// </summary>
        private Type _CLSDataType;
        private Constants.DataTypeEnum _DAODataType;
        private int _Size;
        private object _Value;

        public int Attributes { get; set; }
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }
        public string ForeignName
        {
            get { return _ForeignName; }
            set { _ForeignName = value; }
        }
        public Type CLSDataType
        {
            get { return _CLSDataType; }
            set { _CLSDataType = value; }
        }

        public Constants.DataTypeEnum DAODataType
        {
            get { return _DAODataType; }
            set { _DAODataType = value; }
        }

        public int Size
        {
            get { return _Size; }
            set { _Size = value; }
        }

        public object Value
        {
            get { return _Value; }
            set { _Value = value; }
        }

        /// <summary>
        /// Names start as empty strings rather than null, and Attributes starts at 0; Size, Value
        /// and the two type fields keep their language defaults (0, null, null and the enum's zero
        /// value).
        /// </summary>
        public CDAL_Field()
        {
            Attributes = 0;
            _Name = "";
            _ForeignName = "";
        }
        public CDAL_Field(string pvsName) : this()
        {

            Name = pvsName;

        }
        public CDAL_Field(string pvsName, string pvsForeignName) : this()
        {

            Name = pvsName;
            ForeignName = pvsForeignName;

        }
        /// <summary>
        /// Sets only the .NET type and the value; DAODataType stays at its default, so a caller
        /// that needs it must set it separately.
        /// </summary>
        public CDAL_Field(string pvsName, Type pviCLSDataType, object pvoValue) : this()
        {

            Name = pvsName;
            CLSDataType = pviCLSDataType;
            Value = pvoValue;

        }
    }

    /// <summary>
    /// Wraps a VBA Collection created through the COM collection factory; Count reads that
    /// collection's own count.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class CDAL_Fields
    {
        private VBACollectionFactory.CollectionFactory CF;
        
        private VBA.Collection _Items;
        

        /// <summary>
        /// Assigning Items replaces the whole underlying collection, and Append and Count then work
        /// on the new one.
        /// </summary>
        public VBA.Collection Items
        {
            get { return _Items; }
            set { _Items = value; }
        }

        public int Count
        {
            get { return _Items.Count(); }
        }

        public CDAL_Fields()
        {
            CF = new VBACollectionFactory.CollectionFactoryClass();
            _Items = CF.NewVBACollection();
        }
        
        public void Append(CDAL_Field pvoField)
        {
            try
            {
                object o;
                object oKey;
                object oMissing;

                o = pvoField;
                // The field's Name is the key, so appending a second field with the same name
                // makes the collection raise an error, which is rethrown with the method name; the
                // two trailing optional arguments share one Missing value.
                oKey = pvoField.Name;
                oMissing = System.Reflection.Missing.Value;
                Items.Add(ref o, ref oKey, ref oMissing, ref oMissing);
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
        }
    }

    /// <summary>
    /// The four ConnectString overloads take progressively more parts of a connection: none, then
    /// server, then server and database, then server, database, user and password.
    /// </summary>
    public interface IDALConnection
    {
        string ConnectionString { get; set; }
        string ConnectString();
        string ConnectString(string pvsServer);
        string ConnectString(string pvsServer, string pvsDatabase);
        string ConnectString(string pvsServer, string pvsDatabase, string pvsUserID, string pvsPassword);
        string DatabaseName { get; set; }
        string ServerName { get; set; }
        IDALProvider Provider { get; set; }
        Constants.ProviderTypes ProviderType { get; set; }
        System.Xml.XmlDocument ToXml();
    }

    public interface IDALProvider
    {
        string ConnectionString { get; set; }
        string ConnectString();
        string ConnectString(string pvsServer);
        string ConnectString(string pvsServer, string pvsDatabaseName);
        string ConnectString(string pvsServer, string pvsDatabaseName, string pvsUserID, string pvsPassword);
        int CurrentIdentity { get; }

        void CursorClose(string pvsCursorName);
        bool CursorOpen(string pvsSelectStatement, string pvsCursorName);
        bool DatabaseCreate(string pvsDatabaseName);
        bool DatabaseDelete(string pvsDatabaseName);
        bool DatabaseExists(string pvsDatabaseName);
        System.Data.DataSet DataSetFill(string pvsSqlQuery);
        System.Data.DataTable DataTableFill(string pvsSqlQuery);
        void Execute(string pvsCommand);
        /// <summary>
        /// ExecuteWP, ExecuteSP, Insert and Update take names and values as two separate arrays
        /// passed by reference, rather than as pairs.
        /// </summary>
        void ExecuteWP(string pvsCommand, ref string[] prsParameterNamesV, ref object[] proParameterValuesV);
        System.Data.DataTable ExecuteFetch(string pvsSqlCommand);

        string ExecuteSP(string pvsStoredProcedureName, 
            ref string[] prsParameterNamesV, ref object[] proParameterValuesV);

        /// <summary>
        /// Index and relation lists come back either as VBA Collections or, through RelationsDAO,
        /// as a CDAL_Relations object, while the List methods return DataTables, string arrays or
        /// ArrayLists.
        /// </summary>
        VBA.Collection Indexes();
        VBA.Collection IndexesOf(string pvsTableName);

        void Insert(string pvsTableName, 
            ref string[] prsColumnNames, ref object[] proColumnValues);

        System.Data.DataTable ListColumns();
        string[] ListColumnNames(string pvsSchemaName, string pvsTableName);
        System.Data.DataTable ListIndexes();
        System.Data.DataTable ListIndexes(string pvsTableName);
        System.Data.DataTable ListRelations();
        string[] ListTables(string pvsSchemaName);
        
        System.Collections.ArrayList ListTablesFX(string pvsSchemaName);
        System.Collections.ArrayList ListViews(string pvsSchemaName);

        bool Open();
        Constants.ProviderTypes ProviderType { get; set; }
        int RecordCount { get; }
        VBA.Collection Relations { get; }
        CDAL_Relations RelationsDAO { get; }
        void Rollback();
        string[] Schemas { get; }

        void SetExtendedProperty(string pvsName, string pvsValue, 
            string pvsLevel0type, string pvsLevel0name, 
            string pvsLevel1type, string pvsLevel1name);
        /// <summary>
        /// The second overload adds a third type/name level pair to the two that the first overload
        /// takes.
        /// </summary>
        void SetExtendedProperty(string pvsName, string pvsValue, 
            string pvsLevel0type, string pvsLevel0name,
            string pvsLevel1type, string pvsLevel1name, 
            string pvsLevel2type, string pvsLevel2name);

        /// <summary>
        /// Each SqlCmd method runs one command and differs only in the shape of its result: an int,
        /// a decimal, a string, a DateTime, an ArrayList or a SortedList.
        /// </summary>
        int SqlCmdI(string pvsCommand);
        decimal SqlCmdN(string pvsCommand);
        string SqlCmdS(string pvsCommand);
        DateTime SqlCmdDT(string pvsCommand);
        System.Collections.ArrayList SqlCmdA(string pvsCommand);
        System.Collections.ArrayList SqlCmdLE(string pvsCommand);
        System.Collections.ArrayList SqlCmdFX(string pvsCommand);
        System.Collections.SortedList SqlCmdSI(string sCommand);
        System.Collections.SortedList SqlCmdSS(string pvsCommand);

        bool TableExists(string pvsTableName);
        string TableName { get; }

        /// <summary>
        /// Takes the DAO type together with size, attributes, a required flag and a default value,
        /// and returns the SQL type as a string.
        /// </summary>
        string ToSqlType(Constants.DataTypeEnum pveDaoDataType, int pviSize, int pviAttributes, bool pvbRequired, object pvoDefaultValue);
        string ToSqlName(string pvsObjectName);
        string ToSqlParam(object pvoValue);
        string ToSqlParam(object pvoValue, Constants.DataTypeEnum pveType);
        /// <summary>
        /// Takes the key columns and the columns to write as two separate name/value array pairs.
        /// </summary>
        void Update(string pvsTableName, ref string[] prsPrimaryKeyNames, 
            ref object[] proPrimaryKeyValues, ref string[] prsColumnNames, 
            ref object[] proColumnValues);
    }
}
