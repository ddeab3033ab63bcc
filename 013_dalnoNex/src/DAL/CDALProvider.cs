/*
 * Gives COM and .NET callers one IDALProvider object that runs queries and reads schema
 * information without holding an open connection. CDALProvider stores only a provider type and a
 * connection string, set by a constructor or the properties. Each data or schema method hands
 * both, plus its own arguments, to a static method on Constants, or hands its arguments to DALLib,
 * and returns that result. Many of these methods rethrow failures as a plain Exception prefixed
 * with the method name. Transaction, cursor, database and connection-lifetime members throw
 * NotSupportedException. ConnectAndQuery separately bundles a provider type, connection string and
 * SQL text.
 */
using System;
using System.Data;
using System.Collections;

using VBA;
using VBACollectionFactory;
using dalnoNex.IDAL;

namespace dalnoNex.DAL
{
    /// <summary>
    /// Plain holder for a provider type kept as an int, a connection string and a SQL text; its
    /// setters store values as given without checking them.
    /// </summary>
    public class ConnectAndQuery
    {
        private int _ProviderType;
        private string _ConnectString;
        private string _SqlQuery;

        public int ProviderType
        {
            get { return _ProviderType; }
            set { _ProviderType = value; }
        }
        public string ConnectString
        {
            get { return _ConnectString; }
            set { _ConnectString = value; }
        }
        public string SqlQuery
        {
            get { return _SqlQuery; }
            set { _SqlQuery = value; }
        }
    }

    /// <summary>
    /// AutoDual makes .NET generate a dual COM class interface from this class's public members, so
    /// COM clients can bind early; changing member order or signatures changes that interface's
    /// layout for those clients.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class CDALProvider :  IDALProvider
    {
        /// <summary>
        /// Together with _ProviderType, this is the only state the forwarded calls use; both are
        /// read afresh on every call, so changing them affects the next call.
        /// </summary>
        private string _ConnectionString;
        private Constants.ProviderTypes _ProviderType;
        private string _TableName;
        public string ConnectionString
        {
            get
            {
                return _ConnectionString;
            }
            set
            {
                _ConnectionString = value;
            }
        }
        /// <summary>
        /// Every read throws NotSupportedException; no identity value is tracked here.
        /// </summary>
        public int CurrentIdentity
        {
            get
            {
                throw new NotSupportedException("CurrentIdentity()");
            }
        }
        public Constants.ProviderTypes ProviderType
        {
            get
            {
                return _ProviderType;
            }
            set
            {
                _ProviderType = value;
            }
        }
        public int RecordCount
        {
            get
            {
                return 0;
            }
        }
        /// <summary>
        /// Each read calls Constants.Relations again with the current provider type and connection
        /// string; nothing is cached in this object.
        /// </summary>
        public Collection Relations
        {
            get
            {
                return Constants.Relations(ProviderType, ConnectionString); ;
            }
        }
        public CDAL_Relations RelationsDAO
        {
            get
            {
                return Constants.RelationsDAO(ProviderType, ConnectionString); ;
            }
        }
        /// <summary>
        /// Getter exceptions from Constants.ListSchemas are not wrapped, unlike most methods below.
        /// </summary>
        public string[] Schemas
        {
            get
            {
                return Constants.ListSchemas(ProviderType, ConnectionString);
            }
        }
        public string TableName
        {
            get
            {
                return _TableName;
            }
        }
        /// <summary>
        /// Leaves an empty connection string and provider type NONE, so ProviderType and
        /// ConnectionString must be set before any data or schema call, because each one forwards
        /// them as they are.
        /// </summary>
        public CDALProvider()
        {
            _ConnectionString = "";
            _ProviderType = Constants.ProviderTypes.NONE;
            _TableName = "";
        }
        /// <summary>
        /// The call to this() sets the defaults first; only the provider type is then overwritten,
        /// and the connection string stays empty.
        /// </summary>
        public CDALProvider(Constants.ProviderTypes pveProviderType):this()
        {
            _ProviderType = pveProviderType;
        }
        /// <summary>
        /// Copies the connection string and provider type once; later changes to pvoConnection are
        /// not seen by this provider.
        /// </summary>
        public CDALProvider(IDALConnection pvoConnection):this()
        {
            _ConnectionString = pvoConnection.ConnectionString;
            _ProviderType = pvoConnection.ProviderType;
        }
        /// <summary>
        /// The class holds no connection object to carry a transaction across calls, so BeginTrans,
        /// Close, CommitTrans and Rollback each throw NotSupportedException with a message naming
        /// the method.
        /// </summary>
        public bool BeginTrans(string pvsTransactionName)
        {
            throw new NotSupportedException("Use CRALConnection. CDALProvider does not support this method (BeginTrans).");
        }
        public void Close()
        {
            throw new NotSupportedException("Use CRALConnection. CDALProvider does not support this method (Close).");
        }
        public void CommitTrans()
        {
            throw new NotSupportedException("Use CRALConnection. CDALProvider does not support this method (CommitTrans).");
        }
        public string ConnectString()
        {
            return "";
        }
        /// <summary>
        /// Passes "master" as the database name; exceptions from Constants.ConnectString reach the
        /// caller unwrapped here and in the four-argument overload.
        /// </summary>
        public string ConnectString(string pvsServer)
        {
            return Constants.ConnectString(_ProviderType, pvsServer, "master");
        }
        /// <summary>
        /// Wrapping pattern used across this class: if Constants.ConnectString throws with message
        /// "X", the caller gets a plain Exception with message "Error in ConnectString : X"; only
        /// the message text is kept, not the original exception type or inner exception.
        /// </summary>
        public string ConnectString(string pvsServer, string pvsDatabase)
        {
            try
            {
                return Constants.ConnectString(_ProviderType, pvsServer, pvsDatabase);
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        public string ConnectString(string pvsServer, string pvsDatabase, string pvsUserID, string pvsPassword)
        {
            return Constants.ConnectString(_ProviderType, pvsServer, pvsDatabase, pvsUserID, pvsPassword);
        }
        /// <summary>
        /// CursorClose, CursorOpen, DatabaseCreate, DatabaseDelete and DatabaseExists each throw
        /// NotSupportedException.
        /// </summary>
        public void CursorClose(string pvsCursorName)
        {
            throw new NotSupportedException("CursorClose()");
        }
        public bool CursorOpen(string pvsSelectStatement, string pvsCursorName)
        {
            throw new NotSupportedException("CursorOpen()");
        }
        public bool DatabaseCreate(string pvsDatabaseName)
        {
            throw new NotSupportedException("DatabaseCreate()");
        }
        public bool DatabaseDelete(string pvsDatabaseName)
        {
            throw new NotSupportedException("DatabaseDelete()");
        }
        public bool DatabaseExists(string pvsDatabaseName)
        {
            throw new NotSupportedException("DatabaseExists()");
        }
        /// <summary>
        /// Runs pvsSqlQuery through Constants.GetDataSet with the current provider type and
        /// connection string; any failure reaches the caller as "Error in DataSetFill : " plus the
        /// original message.
        /// </summary>
        public DataSet DataSetFill(string pvsSqlQuery)
        {
            DataSet loDataSet = new DataSet();
            try
            {
                loDataSet = Constants.GetDataSet(_ProviderType, ConnectionString, pvsSqlQuery);
                return loDataSet;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// Same pattern as DataSetFill, but the single result table comes from
        /// Constants.DataTableFill.
        /// </summary>
        public DataTable DataTableFill(string pvsSqlQuery)
        {
            DataTable loDataTable = new DataTable();
            try
            {
                loDataTable = Constants.DataTableFill(_ProviderType, ConnectionString, pvsSqlQuery);
                return loDataTable;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// Runs a command that returns nothing; failures are wrapped with the method name.
        /// </summary>
        public void Execute(string pvsCommand)
        {
            try
            {
                Constants.Execute(_ProviderType, ConnectionString, pvsCommand);
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// No try/catch here, so exceptions from Constants.ExecuteWP reach the caller with their
        /// own type; the arrays are passed by ref, so any values written into them reach the
        /// caller.
        /// </summary>
        public void ExecuteWP(string pvsCommand, ref String[] prsParameterNamesV, ref object[] proParameterValuesV)
        {
            Constants.ExecuteWP(_ProviderType, ConnectionString, pvsCommand, ref prsParameterNamesV, ref proParameterValuesV);
        }
        /// <summary>
        /// Throws NotSupportedException on every call.
        /// </summary>
        public DataTable ExecuteFetch(string pvsSqlCommand)
        {
            throw new NotSupportedException("ExecuteFetch()");
        }
        /// <summary>
        /// Returns the string produced by Constants.ExecuteSP; the name and value arrays go by ref,
        /// so any values written back into them reach the caller.
        /// </summary>
        public string ExecuteSP(string pvsStoredProcedureName, ref string[] prsParameterNamesV, ref object[] proParameterValuesV)
        {
            string lvsResult="";
            try
            {
                lvsResult = Constants.ExecuteSP(_ProviderType, ConnectionString, pvsStoredProcedureName, ref prsParameterNamesV, ref proParameterValuesV);
                return lvsResult;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// Returns the VBA Collection built by Constants.Indexes for the whole connection;
        /// IndexesOf below calls the table-scoped overload.
        /// </summary>
        public Collection Indexes()
        {
            VBA.Collection loCollection;
            VBACollectionFactory.CollectionFactory loFactory = new VBACollectionFactory.CollectionFactoryClass();
            loCollection = (Collection)loFactory.NewVBACollection();
            try
            {
                loCollection = Constants.Indexes(_ProviderType, ConnectionString);
                return loCollection;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        public Collection IndexesOf(string pvsTableName)
        {
            Collection loCollection;
            VBACollectionFactory.CollectionFactory loFactory = new VBACollectionFactory.CollectionFactoryClass();
            loCollection = (Collection)loFactory.NewVBACollection();
            try
            {
                loCollection = Constants.Indexes(ProviderType, ConnectionString, pvsTableName);
                return loCollection;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// Table name and both arrays go to Constants.Insert as given, the arrays by ref; failures
        /// are wrapped with the method name.
        /// </summary>
        public void Insert(string pvsTableName, ref String[] prsColumnNames, ref object[] proColumnValues)
        {
            try
            {
                Constants.Insert(ProviderType, ConnectionString, pvsTableName, ref prsColumnNames, ref proColumnValues);
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        public DataTable ListColumns()
        {
            try
            {
                return null;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// Returns the array from Constants.ListColumnNames for the given schema and object name.
        /// </summary>
        public string[] ListColumnNames(string pvsSchemaName, string pvsObjectName)
        {
            string[] lrsResult = new string[0];
            try
            {
                lrsResult = Constants.ListColumnNames(ProviderType, ConnectionString, pvsSchemaName, pvsObjectName);
                return lrsResult;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// Index list for the whole connection; the overload below limits it to pvsTableName.
        /// </summary>
        public DataTable ListIndexes()
        {
            DataTable loDataTable = new DataTable();
            try
            {
                loDataTable = Constants.ListIndexes(ProviderType, ConnectionString);
                return loDataTable;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        public DataTable ListIndexes(string pvsTableName)
        {
            DataTable loDataTable = new DataTable();
            try
            {
                loDataTable = Constants.ListIndexes(ProviderType, ConnectionString, pvsTableName);
                return loDataTable;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// DataTable form of the relation list; the Relations and RelationsDAO properties return it
        /// as a Collection or as a CDAL_Relations object.
        /// </summary>
        public DataTable ListRelations()
        {
            DataTable loDataTable = new DataTable();
            try
            {
                loDataTable = Constants.ListRelations(ProviderType, ConnectionString);
                return loDataTable;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// Returns the table names as a string array with wrapped errors; ListTablesFX returns an
        /// ArrayList and lets exceptions through.
        /// </summary>
        public string[] ListTables(string pvsSchemaName)
        {
            string [] lrsResult = new string[0];
            try
            {   
                 lrsResult = Constants.ListTables(ProviderType, ConnectionString,pvsSchemaName);
                 return lrsResult;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        public ArrayList ListTablesFX(string pvsSchemaName)
        {
            return Constants.ListTablesFX(ProviderType, ConnectionString, pvsSchemaName);
        }
        /// <summary>
        /// Returns the ArrayList from Constants.ListViews for the schema; failures are wrapped with
        /// the method name.
        /// </summary>
        public ArrayList ListViews(string pvsSchemaName)
        {
            ArrayList loAList = new ArrayList();
            try
            {
                loAList = Constants.ListViews(ProviderType, ConnectionString, pvsSchemaName);
                return loAList;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// Throws NotSupportedException on every call; calls build their connections from
        /// ConnectionString.
        /// </summary>
        public bool Open()
        {
            throw new NotSupportedException("Open()");
        }
        public void Rollback()
        {
            throw new NotSupportedException("Use CRALConnection. CDALProvider does not support this method (Rollback).");
        }
        /// <summary>
        /// Both overloads, with level 0 and 1 names or with level 0, 1 and 2 names, throw
        /// NotSupportedException.
        /// </summary>
        public void SetExtendedProperty(string pvsName, string pvsValue, string pvsLevel0type, string pvsLevel0name, string pvsLevel1type, string pvsLevel1name)
        {
            throw new NotSupportedException("Use CRALConnection. CDALProvider does not support this method (SetExtendedProperty).");
        }
        public void SetExtendedProperty(string pvsName, string pvsValue, string pvsLevel0type, string pvsLevel0name, string pvsLevel1type, string pvsLevel1name, string pvsLevel2type, string pvsLevel2name)
        {
            throw new NotSupportedException("Use CRALConnection. CDALProvider does not support this method (SetExtendedProperty).");
        }
        /// <summary>
        /// The SqlCmd methods differ by return type: SqlCmdA, SqlCmdFX and SqlCmdLE give an
        /// ArrayList, SqlCmdDT a DateTime, SqlCmdI an int, SqlCmdN a decimal, SqlCmdS a string,
        /// SqlCmdSI and SqlCmdSS a SortedList; only SqlCmdA, SqlCmdI, SqlCmdS and SqlCmdSS wrap
        /// exceptions.
        /// </summary>
        public ArrayList SqlCmdA(string pvsCommand)
        {
            ArrayList loAList = new ArrayList();
            try
            {
                loAList = Constants.SqlCmdA(ProviderType, ConnectionString, pvsCommand);
                return loAList;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        public DateTime SqlCmdDT(string pvsCommand)
        {
            return Constants.SqlCmdDT(ProviderType, ConnectionString, pvsCommand);
        }
        public ArrayList SqlCmdFX(string pvsCommand)
        {
            return Constants.SqlCmdFX(ProviderType, ConnectionString, pvsCommand);
        }
        public int SqlCmdI(string pvsCommand)
        {
            int liResult = 0;
            try
            {
                liResult = Constants.SqlCmdI(ProviderType, ConnectionString, pvsCommand);
                return liResult;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        public ArrayList SqlCmdLE(string pvsCommand)
        {
            return Constants.SqlCmdLE(ProviderType, ConnectionString, pvsCommand);
        }
        public decimal SqlCmdN(string pvsCommand)
        {
            return Constants.SqlCmdN(ProviderType, ConnectionString, pvsCommand);
        }
        public string SqlCmdS(string pvsCommand)
        {
            string lvsResult = null;
            try
            {
                lvsResult = Constants.SqlCmdS(ProviderType, ConnectionString, pvsCommand);
                return lvsResult;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        public SortedList SqlCmdSI(string pvsCommand)
        {
            return Constants.SqlCmdSI(ProviderType, ConnectionString, pvsCommand);
        }
        public SortedList SqlCmdSS(string pvsCommand)
        {
            SortedList loSortedList = new SortedList();
            try
            {
                loSortedList = Constants.SqlCmdSS(ProviderType, ConnectionString, pvsCommand);
                return loSortedList;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// Returns the result of Constants.TableExists directly; a failure while checking surfaces
        /// as an exception, not as false.
        /// </summary>
        public bool TableExists(string pvsTableName)
        {
            try
            {
                return Constants.TableExists(ProviderType, ConnectionString, pvsTableName);
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// Only the provider type is passed on, so this works without ConnectionString being set.
        /// </summary>
        public string ToSqlName(string pvsObjectName)
        {
            string lvsResult = "";
            try
            {
                lvsResult = Constants.ToSqlName(ProviderType, pvsObjectName);
                return lvsResult;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
        /// <summary>
        /// Delegates to DALLib; neither the provider type nor the connection string is passed.
        /// </summary>
        public string ToSqlParam(object pvoValue)
        {
            return DALLib.ToSqlParam(pvoValue);
        }
        public string ToSqlParam(object pvoValue, Constants.DataTypeEnum pveType)
        {
            return DALLib.ToSqlParam(pvoValue);
        }
        /// <summary>
        /// The provider type is not passed to DALLib.ToSqlType, so the result does not depend on
        /// this object's state.
        /// </summary>
        public string ToSqlType(Constants.DataTypeEnum pveDaoDataType, int pviSize, int pviAttributes, bool pvbRequired, object pvoDefaultValue)
        {
            return DALLib.ToSqlType(pveDaoDataType, pviSize, pviAttributes, pvbRequired, pvoDefaultValue);
        }
        /// <summary>
        /// Key arrays and column arrays go to Constants.Update by ref as given; failures are
        /// wrapped with the method name.
        /// </summary>
        public void Update(string pvsTableName, ref String[] prsPrimaryKeyNames, ref object[] proPrimaryKeyValues, ref String[] prsColumnNames, ref object[] proColumnValues)
        {
            try
            {
                Constants.Update(ProviderType, ConnectionString, pvsTableName, ref prsPrimaryKeyNames, ref proPrimaryKeyValues, ref prsColumnNames, ref proColumnValues);
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
    }
}
