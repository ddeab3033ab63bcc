namespace dalnoNex.RAL
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Globalization;
	using System.Text;
	using VBACollectionFactory;
	using dalnoNex.IDAL;											// IRALProvider
	using dalnoNex.WH;
	using dalnoNex.DAL;											// CDbTrace
	using System.Windows.Forms;
	using System.Collections;

	/// <summary>
	/// Provides access to a Microsoft SQL Server database.
	/// </summary> 
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
	public class CRALSqlServer : dalnoNex.IDAL.IRALProvider
	{
		/// <summary>Unquoted SQL object, constant delimiter "[".</summary>
		public const string SQL_LB = "[";
		/// <summary>Unquoted SQL object, constant delimiter "]".</summary>
		public const string SQL_RB = "]";

		// SqlTable
		const string SQL_Alter_Table		= "ALTER TABLE ";
		const string SQL_Create_Table		= "CREATE TABLE ";
		const string SQL_Drop_Table			= "DROP TABLE ";
		const string SQL_Drop_Column		= " DROP COLUMN ";
		const string SQL_Drop_Constraint	= " DROP CONSTRAINT ";
		// SqlCatalog
		const string SQL_Exec				= "EXEC ";
		const string SQL_List_Schemas		= "select name from sysdatabases order by name";
		const string SQL_List_Tables		= "select name, id from sysobjects where xtype = 'U' order by name";
		const string SQL_List_Columns		= "select o.name, c.name, c.xtype, c.length, c.xscale, c.colstat, c.isnullable, c.cdefault, c.colorder from sysobjects o " +
												 " inner join syscolumns c on c.id = o.id " +
												 " where o.xtype = 'U' " +
												 " order by o.name, c.colorder";
		const string SQL_List_Views			= "select name, id from sysobjects where xtype = 'V' order by name";
		// SqlIndex
		const string SQL_List_Indexes		= "select o.name as 'TableName', i.name as 'IndexName', i.status as 'IndexAttributes', c.name as 'ColumnName', INDEXKEY_PROPERTY(o.id, i.indid, k.keyno, 'IsDescending') as 'IsDescending' from sysobjects o, sysindexes i " +
												 " INNER JOIN sysindexkeys k ON i.id = k.id AND i.indid = k.indid " +
												 " INNER JOIN syscolumns c ON c.id = k.id AND c.colid = k.colid " +
												 " WHERE i.id = o.id " +
												 " AND o.type = 'U' " +
												 " AND i.indid > 0 AND i.indid < 255 " +
												 " ORDER BY o.name, i.name, k.keyno ";
		const string SQL_sp_Rename			= "sp_rename ";
		// SqlRelations
		const string SQL_List_Relations		= "SELECT OBJECT_NAME(f.constid) AS 'ForeignKey'," +
                                              "OBJECT_NAME(f.fkeyid) AS 'FKTable'," +
                                              "c1.[name] AS 'FKColumnName'," +
                                              "OBJECT_NAME(f.rkeyid) AS 'PKTable'," +
                                              "c2.[name] AS 'PKColumnName', " + 
                                              "OBJECTPROPERTY(f.constid,'IsUniqueCnst') as 'IsUnique' FROM sysforeignkeys f " +
											 " INNER JOIN syscolumns c1 ON f.fkeyid = c1.[id] AND f.fkey = c1.colid " +
											 " INNER JOIN syscolumns c2 ON f.rkeyid = c2.[id] AND f.rkey = c2.colid" +
											 " ORDER BY 1, c1.colid ";

		/// <summary>SQL Begin Transaction.</summary>
		const string SQL_Begin_Transaction		= "BEGIN TRANSACTION";
		/// <summary>SQL Commit transaction.</summary>
		const string SQL_Commit_Transaction		= "COMMIT TRANSACTION";
		/// <summary>SQL Rollback transaction.</summary>
		const string SQL_Rollback_Transaction	= "ROLLBACK TRANSACTION";
		/// <summary>SQL Implicit transactions Off.</summary>
		const string SQL_Implicit_Transactions_OFF	= "SET IMPLICIT_TRANSACTIONS OFF";

		private CDAL_Fields			_Fields;

		private SqlConnection		_Connection;
		private SqlCommand			_Command;
		private SqlDataReader		_DataReader;
		private SqlTransaction		_Transaction;

		private string				_CursorName;
		private string				_SqlStatement;
		private string              _SqlStatementUnOrdered;
		private bool                _Updatable;
		private string				_ConnectionString;
		private int					_RecordCount;
		private Constants.DALConnectionState _State;
		private string				_TableName;
		/// <summary>
		/// Gets the SQL query Concatenation operator (+).
		/// </summary>
		public string SqlConcat
		{
			get {return "+";}
		}
		/// <summary>
		/// Gets the SQL query Like keyword operator (%) for free form text Like comparisons.
		/// </summary>
		public string SqlLikeAll
		{
			get {return "%";}
		}
		/// <summary>
		/// Gets the SQL query Like keyword operator (_) for fixed length text Like comparisons.
		/// </summary>
		public string SqlLikeOne
		{
			get {return "_";}
		}
		/// <summary>
		/// Returns true if Object in instance of an updatable record set.
		/// </summary>
		public bool Updatable
		{
			get	{ return _Updatable; }
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public CRALSqlServer()
		{
			_ConnectionString	= "";
			_Connection			= new SqlConnection();
			_RecordCount		= 0;
			_State				= Constants.DALConnectionState.Closed;
			_Updatable			= false;
		}
        public CRALSqlServer(IDAL.IRALConnection cn)
            : this()
        {
            _ConnectionString = cn.ConnectionString;
            _Connection = new SqlConnection(cn.ConnectionString);
            this.Open();
        }


		/// <summary>
		/// Change column type.
		/// </summary>
		/// <param name="pvsTableName">Table name.</param>
		/// <param name="pvsColumnName">Column name.</param>
		/// <param name="pvsColumnTypeSQL">SQL version of type.</param>
		/// <returns>SQL string.</returns>
		public string AlterTableAlterColumnSQL( string pvsTableName, string pvsColumnName, string pvsColumnTypeSQL)
		{
			string				rvsSql;
			rvsSql = "";

			try
			{
				rvsSql = SQL_Alter_Table + ToSqlName( pvsTableName ) + " ALTER COLUMN " + ToSqlName( pvsColumnName ) + " " + pvsColumnTypeSQL;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message);
			}
			return rvsSql;
		}


		/// <summary>
		/// Start a transaction.
		/// </summary>
		/// <param name="pvsTransactionName">Name of transaction.</param>
		/// <returns>True if success.</returns>
		public bool BeginTrans(string pvsTransactionName)
		{
			try
			{
				if (_State == Constants.DALConnectionState.Open)
				{
					_Transaction				= _Connection.BeginTransaction( pvsTransactionName );
					_Command.Transaction		= _Transaction;
					return true;
				}
				else
					throw new Exception("Connection not Open.");
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.BeginTrans(" + pvsTransactionName + "): " + ex.Message );
			}
		}

		/// <summary>
		/// Closes this connection.
		/// </summary>
		public void Close()
		{
			try
			{
				if (_Command != null)
				{
					_Command.Dispose();
					_Command = null;
				}
				_Connection.Dispose();

				SqlConnection.ClearAllPools();

				_State = Constants.DALConnectionState.Closed;
				
				return;
			}
			catch ( Exception ex )
			{
				_State = Constants.DALConnectionState.Broken;
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		
		/// <summary>
		/// Gets a collection of column default constraints.
		/// </summary>
		/// <param name="tableName"></param>
		/// <param name="columnName"></param>
		/// <returns>Collection of constraints.</returns>
		private ArrayList ColumnDefaultConstraints(string tableName, string columnName)
		{
			ArrayList		rval;
			string			sql;
			ArrayList		rvList;
			try
			{
				sql = "select d.name from sys.default_constraints d join sys.columns c ON c.column_id = d.parent_column_id AND c.object_id = d.parent_object_id join sys.objects o ON o.object_id = d.parent_object_id WHERE o.name = '" + EscapeQuotes( tableName ) + "' AND c.name = '" + EscapeQuotes( columnName ) + "'";
				rval	= SqlCmdA(sql);
				rvList	= rval;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return rvList;
		}
        /// <summary>
        /// Deletes a column in a table and all constraints on it.
        /// </summary>
        /// <param name="tableName">Table name.</param>
        /// <param name="columnName">Column Name.</param>
        /// <returns>True if success.</returns>
		public bool ColumnDelete(string tableName, string columnName)
		{
			ArrayList			constraints;
			string				qTablename;
			string				qColumnName;
			string				sql0;
			bool				rval;
			try
			{
				qTablename	= ToSqlName(tableName);
				qColumnName = ToSqlName(columnName);
				sql0		= SQL_Alter_Table + qTablename + " DROP CONSTRAINT <C> ";
				// Remove any constraints on the column
				constraints = ColumnDefaultConstraints(tableName, columnName);
				foreach ( string constraint in constraints )
				{
					Execute( sql0.Replace( "<C>", ToSqlName( constraint ) ) );
				}
				// Remove the column
				Execute( SQL_Alter_Table + qTablename + SQL_Drop_Column + qColumnName);
				// Remove column from wh_ tables.
				if (TableExists("WH_ColumnProperties"))
				{
					Execute( "DELETE FROM WH_ColumnProperties WHERE TableName = '" + EscapeQuotes( tableName ) + "' and ColumnName = '" + EscapeQuotes( columnName ) + "'");
				}
				if (TableExists("WH_TableColumns"))
				{
					Execute( "DELETE FROM WH_TableColumns WHERE TableName = '" + EscapeQuotes( tableName ) + "' and ColumnName = '" + EscapeQuotes( columnName ) + "'");
				}
				// Done
				rval = true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return rval;
		}

		/// <summary>
		/// Renames a column.
		/// </summary>
		/// <param name="tableName">Table name.</param>
		/// <param name="oldColumnName">Old name.</param>
		/// <param name="newColumnName">New name.</param>
		/// <returns>True if success.</returns>
		public bool ColumnRename(string tableName, string oldColumnName, string newColumnName)
		{
			string		sql;
			string		sqlWH1;
			string		sqlWH2;
			bool		rval;
            try
            {
				sql = "EXEC sp_rename '" + EscapeQuotes( tableName ) + "." + oldColumnName.Replace("'","''") + "', '" + newColumnName.Replace("'","''") + "', 'COLUMN'";
				Execute( sql );
				ConstraintRename(
					"DV_" + tableName.Replace(" ","_").ToUpper() + "_" + oldColumnName.Replace(" ","_").ToUpper(),
					"DV_" + tableName.Replace(" ","_").ToUpper() + "_" + newColumnName.Replace(" ","_").ToUpper() );
				// Update columnproperties
				try
				{
					sqlWH1 = "UPDATE WH_ColumnProperties SET ColumnName = '" + newColumnName.Replace("'","''") + "' WHERE TableName = '" + EscapeQuotes( tableName ) + "' AND ColumnName = '" + oldColumnName.Replace("'","''") + "'";
					Execute( sqlWH1 );
				}
				catch (Exception ex)
				{
					throw new Exception("Error: unable to update column name in WH_ColumnProperties: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				// Update tablecolumns
				try
				{
					sqlWH2 = "UPDATE WH_TableColumns SET ColumnName = '" + newColumnName.Replace("'","''") + "' WHERE TableName = '" + EscapeQuotes( tableName ) + "' AND ColumnName = '" + oldColumnName.Replace("'","''") + "'";
					Execute( sqlWH2 );
				}
				catch (Exception ex)
				{
					throw new Exception("Error: unable to update column name in WH_TableColumns: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				// Done
				rval = true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return rval;
		}

		/// <summary>
		/// Renames a constraint.
		/// </summary>
		/// <param name="OldName">Old name.</param>
		/// <param name="NewName">New name.</param>
		/// <returns>True if success.</returns>
		public bool ConstraintRename(string OldName, string NewName)
		{
			try
			{
				 return ObjectRename( OldName, NewName );
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Test to see if a default exists
		/// </summary>
		/// <param name="objectName"></param>
		/// <returns></returns>
		private bool DefaultExists(string objectName)
		{
			string sql;

			try
			{
				sql="select Count(*) FROM sysobjects WHERE xtype = 'D' AND name = '" + objectName.Replace("'","''") + "'";
				if (SqlCmdI(sql) > 0)
					return true;
				return false;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Test to see if the object exists
		/// </summary>
		/// <param name="objectName"></param>
		/// <returns></returns>
		private bool ObjectExists(string objectName)
		{
			string sql;

			try
			{
				sql="select Count(*) FROM sysobjects WHERE name = '" + objectName.Replace("'","''") + "'";
				if (SqlCmdI(sql) > 0)
					return true;
				return false;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		private bool ObjectRename(string oldName, string newName)
		{
			string sql;

			try
			{
				// Rename the default Constraint
				sql="EXEC sp_rename '" + oldName.Replace("'","''") + "', '" + newName.Replace("'","''") + "', 'OBJECT'";
				if (ObjectExists(oldName))
					Execute( sql );
				return true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}


		/// <summary>
		/// Commit a Transaction.
		/// </summary>
		public void CommitTrans()
		{
			try
			{
				if (_State == Constants.DALConnectionState.Open)
				{
					if (_Transaction.Connection != null)
						_Transaction.Commit();
				}
				else
				{
					throw new Exception("CommitTrans: Connection not Open.");
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.CommitTrans(): " + ex.Message );
			}
		}


		/// <summary>
		/// Gets the current connection string.
		/// </summary>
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
		/// Returns the current connection string.
		/// </summary>
		/// <returns>Connection string.</returns>
		public string ConnectString()
		{
			return _ConnectionString;
		}
		/// <summary>
		/// Returns a connectionstring to the server.
		/// </summary>
		/// <param name="pvsServer">ADO Server name.</param>
		/// <returns></returns>
		public string ConnectString1(string pvsServer)
		{
			try
			{
				return ConnectString2( pvsServer, "master" );
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ConnectString1(" + pvsServer + "): " + ex.Message );
			}
		}

		/// <summary>
		/// Returns a connectionstring to the server and specified database.
		/// </summary>
		/// <param name="pvsServer">Server name.</param>
		/// <param name="pvsDatabase">Database name.</param>
		/// <returns>Connection string.</returns>
		public string ConnectString2(string pvsServer, string pvsDatabase)
		{
			try
			{
				_ConnectionString = "integrated security=SSPI;persist security info=False;data source=" + pvsServer + ";initial catalog=" + pvsDatabase + ";";
				return _ConnectionString;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ConnectString2(" + pvsServer + ", " + pvsDatabase + "): " + ex.Message );
			}
		}
		/// <summary>
		/// Returns a connectionstring to the server and specified database with the specified user account.
		/// </summary>
		/// <param name="pvsServer">Server name.</param>
		/// <param name="pvsDatabase">Database name.</param>
		/// <param name="pvsUserID">UserID</param>
		/// <param name="pvsPassword">Password</param>
		/// <returns>Connection string.</returns>
		public string ConnectStringUP(string pvsServer, string pvsDatabase, string pvsUserID, string pvsPassword)
		{
			return Constants.ConnectString( ProviderType, pvsServer, pvsDatabase, pvsUserID, pvsPassword );
		}
		/// <summary>
		/// Gets last value inserted into an table with an Identity/Autonumber column.
		/// </summary>
		public int CurrentIdentity
		{
			get
			{
				int rvi = 0;
				try
				{
					string sql = "SELECT IDENT_CURRENT('" + EscapeQuotes( _TableName ) + "')";
					rvi = SqlCmdI( sql );
					return rvi;
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.CurrentIdentity(get): " + ex.Message );
				}
			}
		}

		/// <summary>
		/// Closes and deallocates the cursor.
		/// </summary>
		public void CursorClose(string pvsCursorName)
		{
			try
			{
				string cursorName;
				if (pvsCursorName == null)
				   cursorName = _CursorName;
				else
					cursorName = pvsCursorName;
				_Command.CommandText = "CLOSE " + cursorName;
				_Command.ExecuteNonQuery();
				_Command.CommandText = "DEALLOCATE " + cursorName;
				_Command.ExecuteNonQuery();
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.CursorClose(" + pvsCursorName + "}: " + ex.Message );
			}
		}

		/// <summary>
		/// Creates a client cursor positioned on the first record of the select statement and sets the RecordCount.
		/// </summary>
		/// <param name="pvsSelectStatement">Select SQL statement.</param>
		/// <param name="pvsCursorName">OPTIONAL cursor name.</param>
		/// <returns>Updatable.</returns>
		public bool CursorOpen(string pvsSelectStatement, string pvsCursorName)
		{
			bool rvb;

			try
			{
				_Fields						= new CDAL_Fields();
				_SqlStatement				= pvsSelectStatement;
				_SqlStatementUnOrdered		= Constants.RemoveOrderBy( pvsSelectStatement );
				if ( Constants.HasJoinOrUnion( pvsSelectStatement ) )
				{
					rvb			= false;
					_TableName	= "";
				}
				else
				{
					rvb			= true;
					_TableName	= Constants.GetTableName( pvsSelectStatement );
				}
				if (pvsCursorName == null)
					_CursorName		= "CURSOR_X";
				else
					_CursorName		= pvsCursorName;

				_Command.CommandText = "DECLARE " + _CursorName + " SCROLL CURSOR FOR " + pvsSelectStatement;
				_Command.ExecuteNonQuery();
				_Command.CommandText = "OPEN " + _CursorName;
				_Command.ExecuteNonQuery();
				_RecordCount = 1;
				return rvb;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.CursorOpen(" + pvsSelectStatement + "," + pvsCursorName + "}: " + ex.Message );
			}
		}


		/// <summary>
		/// Creates a new the specified database.
		/// </summary>
		/// <param name="pvsDatabaseName">Database name.</param>
		/// <param name="prsMessage">Returned as true, "":False,"Message" on failure.</param>
		/// <returns>True if database created. Otherwise message.</returns>
		public bool DatabaseCreate( string pvsDatabaseName, ref string prsMessage )
		{
			try
			{
				string sql;
				sql	= "CREATE DATABASE " + ToSqlName( pvsDatabaseName );
				Execute( sql );
				return true;
			}
			catch ( Exception ex )
			{
				prsMessage = "Error in CRALSqlServer.DatabaseCreate(" + pvsDatabaseName + "): " + ex.Message;
				return false;
			}
		}

		/// <summary>
		/// Deletes a database.
		/// </summary>
		/// <param name="pvsDatabaseName">Database name.</param>
		/// <returns>Boolean success.</returns>
		public bool DatabaseDelete( string pvsDatabaseName )
		{
			try
			{
				string sql;
				sql	= "DROP DATABASE " + ToSqlName( pvsDatabaseName ); 
				Execute( sql );
				return true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.DatabaseDelete(" + pvsDatabaseName + ") : " + ex.Message );
			}
		}

		/// <summary>
		/// Determines whether database exists.
		/// </summary>
		/// <param name="pvsDatabaseName">Database name.</param>
		/// <returns>True if exists.</returns>
		public bool DatabaseExists( string pvsDatabaseName )
		{
			try
			{
				int rvi;
				string sql;

				sql	= "SELECT count(*) from sys.[sysdatabases] WHERE upper(name) = '" + EscapeQuotes( pvsDatabaseName.Trim().ToUpper() ) + "'";
				rvi = SqlCmdI( sql );
				if (rvi > 0)
					return true;
				return false;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.DatabaseExists(" + pvsDatabaseName + ") : " + ex.Message );
			}
		}

		/// <summary>
		/// Renames the specified database.
		/// </summary>
		/// <param name="pvsOldDatabaseName">Old name.</param>
		/// <param name="pvsNewDatabaseName">New name.</param>
		/// <returns>True if success.</returns>
		public bool DatabaseRename( string pvsOldDatabaseName, string pvsNewDatabaseName )
		{
			try
			{
				string sql;

				sql	= "EXEC sp_rename '" + EscapeQuotes( ToSqlName( pvsOldDatabaseName ) ) + "', '" + EscapeQuotes( pvsNewDatabaseName ) + "', 'DATABASE'";
				Execute( sql );
				return true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Get the DataSet that represents the result of this query.
		/// </summary>
		/// <param name="pvsSqlQuery">The query.</param>
		/// <returns>DataSet for this statement.</returns>
		public DataSet DataSetFill(string pvsSqlQuery)
		{
			DataSet		rvs		= new DataSet();

			try
			{
				SqlDataAdapter	da		= new SqlDataAdapter( pvsSqlQuery, _Connection );
				da.SelectCommand.Transaction		= _Transaction;
				da.MissingSchemaAction			= MissingSchemaAction.AddWithKey;
				da.FillSchema( rvs, SchemaType.Mapped );
				da.Fill( rvs );
				return rvs;
			}
			catch (Exception ex)
			{
				throw new Exception( "Error in CRALSqlServer.DataSetFill(): " + ex.Message + ": Sql=" + pvsSqlQuery );
			}
		}


		/// <summary>
		/// Get the DataTable that represents the result of this query.
		/// </summary>
		/// <param name="pvsSqlQuery">The query.</param>
		/// <returns>DataTable for this statement.</returns>
		public DataTable DataTableFill(string pvsSqlQuery)
		{
			DataTable rvt = new DataTable();

			try
			{
				SqlDataAdapter sqladap = new SqlDataAdapter( pvsSqlQuery, _Connection );
				sqladap.SelectCommand.Transaction = _Transaction;
				sqladap.MissingSchemaAction = MissingSchemaAction.Add;
				sqladap.FillSchema( rvt, SchemaType.Mapped );
				sqladap.Fill( rvt );
				sqladap.Dispose();
				return rvt;
			}
			catch (Exception ex)
			{
				throw new Exception("Error in CRALSqlServer.DataTableFill(): " + ex.Message + ": Sql=" + pvsSqlQuery);
			}
		}

		/// <summary>
		/// Update the database records to match this table.
		/// </summary>
		/// <param name="pvsSqlSelect">SELECT SQL.</param>
		/// <param name="pvsSqlInsert">INSERT SQL.</param>
		/// <param name="pvsSqlUpdate">UPDATE SQL.</param>
		/// <param name="pvsSqlDelete">DELETE SQL.</param>
		/// <param name="proDataTable">DataTable.</param>
		/// <returns>Rows updated.</returns>
		public int DataTableUpdate(ref DataTable proDataTable, string pvsSqlSelect, string pvsSqlInsert, string pvsSqlUpdate, string pvsSqlDelete)
		{
			int					rvi		= 0;
			try
			{
				SqlDataAdapter		adap	= new SqlDataAdapter(pvsSqlSelect, _Connection);
				adap.InsertCommand								= new SqlCommand( pvsSqlInsert, _Connection );
				adap.InsertCommand.Transaction				= _Transaction;
				adap.InsertCommand.CommandText					= pvsSqlInsert;
				adap.UpdateCommand								= new SqlCommand( pvsSqlUpdate, _Connection );
				adap.UpdateCommand.Transaction				= _Transaction;
				adap.UpdateCommand.CommandText				= pvsSqlUpdate;
				adap.DeleteCommand								= new SqlCommand( pvsSqlDelete, _Connection );
				adap.DeleteCommand.Transaction				= _Transaction;
				adap.DeleteCommand.CommandText				= pvsSqlDelete;
				rvi							= adap.Update( proDataTable );
				return rvi;
			}
			catch (Exception ex)
			{
				throw new Exception("Error in CRALSqlServer.DataTableUpdate(): " + ex.Message);
			}
		}

		/// <summary>
		/// Executes a SQL command.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		public void Execute(string pvsCommand)
		{
			try
			{
				_Command.CommandType	= System.Data.CommandType.Text;
				_Command.CommandText	= pvsCommand;
				_Command.Parameters.Clear();
				_Command.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				throw new Exception( "Error in CRALSqlServer.Execute(): " + ex.Message + ": Sql=" + pvsCommand );
			}
			return;
		}
		/// <summary>
		/// Executes a SQL command.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		/// <param name="pveOptions">SchemaSetting.</param>
		public void Execute( string pvsCommand, int pveOptions )
		{
			try
			{
				Execute( pvsCommand );
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.Execute( command, options ): " + ex.Message + ": Sql=" + pvsCommand );
			}
		}

		/// <summary>
		/// Executes a SQL command with parameters
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		/// <param name="prsParameterNamesV">Array of string with parameter names.</param>
		/// <param name="proParameterValuesV">Array of object with parameter values.</param>
		public void ExecuteWP(string pvsCommand, ref string[] prsParameterNamesV, ref object[] proParameterValuesV)
		{
			int i;
			
			CDbTrace dt = new CDbTrace( "C:\\dbtrace.txt");
			
			try
			{
				_Command.CommandType	= System.Data.CommandType.Text;
				_Command.CommandText	= pvsCommand;
				_Command.Parameters.Clear();

				dt.DBTRACE("ExecuteWP:" + pvsCommand);

				dt.DBTRACE("ExecuteWP: GetLength(0) " + prsParameterNamesV.GetLength(0).ToString() );

				for (i=0;i<prsParameterNamesV.GetLength(0);i++)
				{
					if (proParameterValuesV[i] is byte[])
					{
						_Command.Parameters.Add( prsParameterNamesV[i], SqlDbType.Image );
						_Command.Parameters[prsParameterNamesV[i]].Value = proParameterValuesV[i];
						dt.DBTRACE("Param[" + i.ToString() + "]:" + prsParameterNamesV[i] + ", Value:byte." );
					}
					else if (proParameterValuesV[i] is float)
					{
						_Command.Parameters.Add( prsParameterNamesV[i], SqlDbType.Real );
						_Command.Parameters[( prsParameterNamesV[i] )].Value = proParameterValuesV[i];
						dt.DBTRACE("Param[" + i.ToString() + "]:" + prsParameterNamesV[i] + ", Value:single." );
					}
					else if (proParameterValuesV[i] is double)
					{
						_Command.Parameters.Add( prsParameterNamesV[i], SqlDbType.Float );
						_Command.Parameters[( prsParameterNamesV[i] )].Value = proParameterValuesV[i];
						dt.DBTRACE("Param[" + i.ToString() + "]:" + prsParameterNamesV[i] + ", Value:double." );
					}
					else
					{
						SqlParameter	sp;

						sp = new SqlParameter( prsParameterNamesV[i], proParameterValuesV[i] );
						dt.DBTRACE("Param[" + i.ToString() + "]:" + prsParameterNamesV[i] + "." );
						_Command.Parameters.Add( sp );
					}
				}
				_Command.ExecuteNonQuery();
				_Command.Parameters.Clear();
				return;
			}
			catch (Exception ex)
			{
				throw new Exception( "Error in CRALSqlServer.ExecuteWP(): " + ex.Message + ": Sql=" + pvsCommand );
			}
		}
		/// <summary>
		/// Executes a parameterless SQL command and returns the results as a DataTable.
		/// </summary>
		/// <param name="pvsSqlCommand">SQL Command.</param>
		/// <returns>DataTable.</returns>
		public DataTable ExecuteFetch(string pvsSqlCommand)
		{
			try
			{
				DataTable	data_table_new	= new DataTable();
				_Command.CommandType				= CommandType.Text;
				_Command.CommandText				= pvsSqlCommand;
				_DataReader						= _Command.ExecuteReader();

				DataTable	Table_schema		= _DataReader.GetSchemaTable();

				// read from recordset
				if ( !_DataReader.Read() )
				{
					_DataReader.Close();
					return data_table_new;
				}

				// add columns to the datatable
				int		i;
				String	name;
				Type	dt;
				DataColumn	dc;
				for ( i = 0; i < _DataReader.FieldCount; i++ )
				{
					name	= _DataReader.GetName( i );
					dt		= _DataReader.GetFieldType( i );
					dc		= new DataColumn( name, dt );
					if ( (bool)Table_schema.Rows[i].ItemArray[18] )
					{
						dc.AutoIncrement	= true;
					}
					dc.AllowDBNull			= (bool)Table_schema.Rows[i].ItemArray[13];
					dc.ReadOnly				= (bool)Table_schema.Rows[i].ItemArray[22];
					data_table_new.Columns.Add( dc );
				}

				// add the rows to the datatable
				DataRow	dr	= data_table_new.NewRow();
				for ( i = 0; i < _DataReader.FieldCount; i++ )
				{
					dr[i]		= _DataReader.GetValue( i );
				}
				data_table_new.Rows.Add( dr );

				// cleanup
				_DataReader.Close();
				return data_table_new;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ExecuteFetch(): " + ex.Message + ": Sql=" + pvsSqlCommand );
			}
		}
		/// <summary>
		/// Executes a stored procedure.
		/// </summary>
		/// <param name="pvsStoredProcedureName">Stored procedure name. ie. "somedb.dbo.somesp".</param>
		/// <param name="prsParameterNamesV">Array of string with parameter names.</param>
		/// <param name="proParameterValuesV">Array of object with parameter values.</param>
		/// <returns>Return value from SP.</returns>
		public string ExecuteSP(string pvsStoredProcedureName, ref string[] prsParameterNamesV, ref object[] proParameterValuesV)
		{
			CDbTrace dt = new CDbTrace( "C:\\dbtrace.txt");
			int i;
			string rvs = "";
			try
			{
				_Command.CommandType	= CommandType.StoredProcedure;
				_Command.CommandText	= pvsStoredProcedureName;
				_Command.Parameters.Clear();
				for (i=0;i<prsParameterNamesV.GetUpperBound(0)+1;i++)
				{
					SqlParameter	sp = new SqlParameter( prsParameterNamesV[i], proParameterValuesV[i] );
					_Command.Parameters.Add( sp );
				}
				rvs = _Command.ExecuteNonQuery().ToString();
			}
			catch (Exception ex)
			{
				throw new Exception( "Error in CRALSqlServer.ExecuteSP(): " + ex.Message + ": SP=" + pvsStoredProcedureName );
			}
			return rvs;
		}

		/// <summary>
		/// Determines the column lenght fromt eh column id and table id.
		/// </summary>
		/// <param name="pvsSchemaName">Schema name.</param>
		/// <param name="pvsColumnName">Column name.</param>
		/// <param name="priTableId">Table id.</param>
		/// <returns>Length.</returns>
		public int GetColumnLength(string pvsSchemaName, string pvsColumnName, int priTableId)
		{
			int rvi = 0;
			
			try
			{
				_Connection.ChangeDatabase( pvsSchemaName );
				try
				{
					string sql;

					sql = "select length from syscolumns where id = " + priTableId.ToString() + " and name ='" + EscapeQuotes( pvsColumnName ) + "'";
					_Command.CommandType = System.Data.CommandType.Text;
					_Command.CommandText = sql;
					try
					{
						_DataReader = _Command.ExecuteReader();
						try
						{
							try
							{
								while (_DataReader.Read())
								{
									if ( !_DataReader.IsDBNull( 0 ) )
									{
										switch ( _DataReader.GetDataTypeName( 0 ) )
										{
											case "smallint":
												rvi = _DataReader.GetInt16( 0 );
												break;
											case "decimal":
												rvi = Convert.ToInt32 ( _DataReader.GetDecimal( 0 ) );
												break;
										}
									}
								}
							}
							catch ( Exception ex )
							{
								throw new Exception( "Error in CRALSqlServer.GetColumnLength() DataReader Read: " + ex.Message );
							}
						}
						finally
						{
							_DataReader.Close();
						}
					}
					catch ( Exception ex )
					{
						throw new Exception( "Error in CRALSqlServer.GetColumnLength() DataReader: " + ex.Message );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.GetColumnLength() Command: " + ex.Message );
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.GetColumnLength() Connection: " + ex.Message );
			}
			return rvi;
		}

		/// <summary>
		/// Determines the object name from the object's database and object id.
		/// </summary>
		/// <param name="pvsSchemaName">Object's database name.</param>
		/// <param name="priObjectId">Object's id: like Table id.</param>
		/// <returns>Object's name.</returns>
		public string GetObjectName(string pvsSchemaName, int priObjectId)
		{
			string rvsName = null;
			
			try
			{
				_Connection.ChangeDatabase( pvsSchemaName );
				try
				{
					string sql;

					sql = "select name from sysobjects where id = " + priObjectId.ToString() + " and xtype = 'U' ";
					_Command.CommandType = System.Data.CommandType.Text;
					_Command.CommandText = sql;
					try
					{
						_DataReader = _Command.ExecuteReader();
						try
						{
							try
							{
								while (_DataReader.Read())
								{
									if ( !_DataReader.IsDBNull( 0 ) )
									{
										rvsName = _DataReader.GetString( 0 );
									}
								}
							}
							catch ( Exception ex )
							{
								throw new Exception( "Error in CRALSqlServer.GetObjectName() DataReader Read: " + ex.Message );
							}
						}
						finally
						{
							_DataReader.Close();
						}
					}
					catch ( Exception ex )
					{
						throw new Exception( "Error in CRALSqlServer.GetObjectName() DataReader: " + ex.Message );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.GetObjectName() Command: " + ex.Message );
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.GetObjectName() Connection: " + ex.Message );
			}
			return rvsName;
		}
		
		/// <summary>
		/// Opens this connection.
		/// </summary>
		public bool Open()
		{
			try
			{
				_State = Constants.DALConnectionState.Connecting;
				_Connection.ConnectionString = _ConnectionString;
				_Connection.Open();
				_Command = new SqlCommand();
				_Command.Connection = _Connection;
				_State = Constants.DALConnectionState.Open;
				return true;
			}
			catch (System.Data.SqlClient.SqlException ex)
			{
				throw new Exception(ex.Message);
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.Open(): " + ex.Message );
			}
		}
		/// <summary>
		/// Gets the parameter prefix character ("@"). 
		/// </summary>
		public string ParameterPrefix
		{
			get {return "@";}
		}

		/// <summary>
		/// Gets the RAL provider datasource type.
		/// </summary>
		public Constants.ProviderTypes ProviderType
		{
			get { return Constants.ProviderTypes.SqlServer; }
		}
		/// <summary>
		/// Returns the number of records affected by the last ExecuteSQL statement.
		/// </summary>
		public int RecordCount
		{
			get { return _RecordCount; }
		}
		/// <summary>
		/// Gets the collection of defined relations (CDAL_Relation) in the Schema.
		/// </summary>
		public VBA.Collection Relations
		{
			get
			{
				CollectionFactory	cf = new CollectionFactoryClass();
				CDAL_Relation		relx = new CDAL_Relation();
				VBA.Collection		rvr= cf.NewVBACollection();

				DataTable			dt = this.ListRelations();
				rvr = DALLib.BuildRelations( dt );
				return rvr;
			}
		}
		/// <summary>
		/// Gets a relations Collection of CDALRelation objects.
		/// </summary>
		public CDAL_Relations RelationsDAO
		{
			get
			{
				try
				{
					CDAL_Relations		rvr;
					CDAL_Relation		rel;
					DataTable			dt;
					string				relationName;
					object				dummy;
					object				key;
					object				missing;	// System.Reflection.Missing.Value
					CDAL_Field			fieldX;
					CDAL_Field			fieldY;

					rvr					= new CDAL_Relations();
					rel					= new CDAL_Relation();
					relationName		= "";
					missing				= System.Reflection.Missing.Value;
					dt					= this.ListRelations();
					if ( dt.Rows.Count > 0 )
					{
						foreach ( DataRow row in dt.Rows )
						{
							if ( row.ItemArray[ 0 ].ToString() != relationName )
							{
								// Skip in first row.
								if ( relationName != "" )
								{
									rvr.Append( rel );
								}
								relationName		= row.ItemArray[0].ToString();
								rel					= new CDAL_Relation( relationName );
								rel.Table			= row.ItemArray[3].ToString();
								rel.ForeignTable	= row.ItemArray[1].ToString();
								// Add the first field
								fieldX				= new CDAL_Field( row.ItemArray[ 2 ].ToString(), row.ItemArray[ 4 ].ToString() );
								dummy				= fieldX;
								key					= fieldX.Name;
								((VBA._Collection)rel.Fields).Add( ref dummy, ref key, ref missing, ref missing );
							}
							else
							{
								// Add field
								fieldY				= new CDAL_Field( row.ItemArray[ 2 ].ToString(), row.ItemArray[ 4 ].ToString() );
								dummy				= fieldY;
								key					= fieldY.Name;
								((VBA._Collection)rel.Fields).Add( ref dummy, ref key, ref missing, ref missing );
							}
						}
						rvr.Append( rel );
					}
					return rvr;
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.RelationsDAO(): " + ex.Message );
				}
			}
		}

		
		/// <summary>
		/// Adds a relationship between two tables or queries and to the Relations collection of the Connection object.
		/// </summary>
		/// <param name="pvsTableName">Table</param>
		/// <param name="pvsRelationName">Relation name.</param>
		/// <param name="pvsTableFieldNames">Table field names.</param>
		/// <param name="pvsForeignTableName">Foreign table name.</param>
		/// <param name="pvsForeignFieldNames">Foreign field names.</param>
		/// <returns></returns>
		public bool RelationAdd(string pvsTableName, string pvsRelationName, ref string[] pvsTableFieldNames, string pvsForeignTableName, ref string[]  pvsForeignFieldNames)
		{
			string	Sql;
			try
			{
				Sql	= SQL_Alter_Table + ToSqlName( pvsTableName ) + " ADD CONSTRAINT " + ToSqlName( pvsRelationName ) +
						" FOREIGN KEY ( " + this.CSSL(pvsTableFieldNames) + ") REFERENCES " + ToSqlName( pvsForeignTableName ) +
						" (" + this.CSSL(pvsForeignFieldNames)  + ") ON DELETE CASCADE  ON UPDATE CASCADE "; 
				this.Execute( Sql );
				return true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Returns a comma separated list of names
		/// </summary>
		/// <param name="pvsNames">string[] from which to create list</param>
		/// <returns></returns>
		private string CSSL(string[] pvsNames)
		{
			bool		first;
			string		rvs;
			try
			{
				first	= true;
				rvs		= "";
				foreach ( string pvs in pvsNames )
				{
					if ( first )
					{
						rvs	+=	ToSqlName( pvs );
						first	= false;
					}
					else
					{
						rvs		=	rvs + "," + ToSqlName( pvs );
					}
				}
				return rvs;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		
		/// <summary>
		/// Deletes a relation
		/// </summary>
		/// <param name="pvsTableName">Table name.</param>
		/// <param name="pvsRelationName">Relation name.</param>
		/// <returns>True if success. This must happen or an exception is thrown.</returns>
		public bool RelationDelete(string pvsTableName, string pvsRelationName)
		{
			try
			{
				string sql;
				sql = SQL_Alter_Table + ToSqlName( pvsTableName ) + SQL_Drop_Constraint + ToSqlName( pvsRelationName );
				Execute( sql );
				return true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Renames a relation.
		/// </summary>
		/// <param name="pvsOldRelationName">Old name.</param>
		/// <param name="pvsNewRelationName">New name.</param>
		/// <returns>True for success.</returns>
		public bool RelationRename(string pvsOldRelationName, string pvsNewRelationName)
		{
			string				sql;			// BATS 4230: Alter Relation Name
			try
			{
				sql = "EXEC sp_rename '" + EscapeQuotes( ToSqlName( pvsOldRelationName ) ) + "','" + EscapeQuotes( pvsNewRelationName ) + "'";
				Execute( sql );
				return true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Rolls back the most recent transaction.
		/// </summary>
		public void Rollback()
		{
			try
			{
				if (_State == Constants.DALConnectionState.Open)
				{
					_Transaction.Rollback();
				}
				else
				{
					throw new Exception("CRALSqlServer.Rollback(): Connection not Open.");
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.Rollback(): " + ex.Message );
			}
		}

		/// <summary>
		/// Gets the databases/schemas in the server.
		/// </summary>
		public string[] Schemas
		{
			get 
			{
				DataTable					dt;
				int							i=0;
				string[]					rvsa = new string[0];

				try
				{
					dt = this.DataTableFill( SQL_List_Schemas );
					if (dt.Rows.Count>0)
					{
						rvsa = new string[dt.Rows.Count];
						for (i=0;i<dt.Rows.Count;i++)
						{
							rvsa[i] = dt.Rows[i].ItemArray[0].ToString();
						}
					}
					return rvsa;
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.Schemas: " + ex.Message );
				}
			}
		}

		/// <summary>
		/// Set Extended Properties.
		/// </summary>
		/// <param name="pvsName">Property Name.</param>
		/// <param name="pvsValue">Property Value.</param>
		/// <param name="pvsLevel0type">Level 0 Type name.</param>
		/// <param name="pvsLevel0name">Level 0 Name.</param>
		public void SetExtendedProperty(string pvsName, string pvsValue, string pvsLevel0type, string pvsLevel0name)
		{
			try
			{
				SetExtendedProperty2( pvsName, pvsValue, pvsLevel0type, pvsLevel0name, null, null, null, null );
			}
			catch (Exception ex)
			{
				throw new Exception( "Error in CRALSqlServer.SetExtendedProperty(" + pvsName + "): " + ex.Message );
			}
		}

		/// <summary>
		/// Set Extended Properties.
		/// </summary>
		/// <param name="pvsName">Property Name.</param>
		/// <param name="pvsValue">Property Value.</param>
		/// <param name="pvsLevel0type">Level 0 Type name.</param>
		/// <param name="pvsLevel0name">Level 0 Name.</param>
		/// <param name="pvsLevel1type">Level 1 Type name.</param>
		/// <param name="pvsLevel1name">Level 1 Name.</param>

		public void SetExtendedProperty1(string pvsName, string pvsValue, string pvsLevel0type, string pvsLevel0name, string pvsLevel1type, string pvsLevel1name)
		{
			try
			{
				SetExtendedProperty2( pvsName, pvsValue, pvsLevel0type, pvsLevel0name, pvsLevel1type, pvsLevel1name, null, null );
			}
			catch (Exception ex)
			{
				throw new Exception( "Error in CRALSqlServer.SetExtendedProperty1(" + pvsName + "): " + ex.Message );
			}
		}
		/// <summary>
		/// Set Extended Properties.
		/// </summary>
		/// <param name="pvsName">Property Name.</param>
		/// <param name="pvsValue">Property Value.</param>
		/// <param name="pvsLevel0type">Level 0 Type name.</param>
		/// <param name="pvsLevel0name">Level 0 Name.</param>
		/// <param name="pvsLevel1type">Level 1 Type name.</param>
		/// <param name="pvsLevel1name">Level 1 Name.</param>
		/// <param name="pvsLevel2type">Level 2 Type name.</param>
		/// <param name="pvsLevel2name">Level 2 Name.</param>

		public void SetExtendedProperty2(string pvsName, string pvsValue, string pvsLevel0type, string pvsLevel0name, string pvsLevel1type, string pvsLevel1name, string pvsLevel2type, string pvsLevel2name)
		{
			string[]		sqa = new string[0];
			object[]		obja = new object[0];
			try
			{
				if (pvsLevel1type==null)
				{
					sqa = new string[4];
					obja= new string[4];
				}
				else if (pvsLevel2type==null)
				{
					sqa = new string[6];
					obja= new string[6];
				}
				else
				{
					sqa = new string[8];
					obja= new string[8];
				}
				sqa[0] = "@name";
				obja[0]= pvsName;

				sqa[1] = "@value";
				obja[1]= pvsValue;
				
				sqa[2] = "@level0type";
				obja[2]= pvsLevel0type;
				
				sqa[3] = "@level0name";
				obja[3]= pvsLevel0name;
				
				if (pvsLevel1type!=null)
				{
					sqa[4] = "@level1type";
					obja[4]= pvsLevel1type;

					sqa[5] = "@level1name";
					obja[5]= pvsLevel1name;
					
					if (pvsLevel2type!=null)
					{
						sqa[6] = "@level2type";
						obja[6]= pvsLevel2type;

						sqa[7] = "@level2name";
						obja[7]= pvsLevel2name;
					}
				}
				this.ExecuteSP( "[sys].[sp_addextendedproperty]", ref sqa, ref obja );
			}
			catch (Exception ex)
			{
				throw new Exception( "Error in CRALSqlServer.SetExtendedProperty2(" + pvsName + "): " + ex.Message );
			}
		}

		/// <summary>
		/// Executes a SQL command and returns a integer value.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		public int SqlCmdI( string pvsCommand )
		{
			int rvi = 0;
			try
			{
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();
				object o	= _Command.ExecuteScalar();
				if (o == null || o is System.DBNull)
					rvi = 0;
				else
					rvi = Convert.ToInt32( o.ToString() );
				return rvi;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.SqlCmdI(): " + ex.Message + " Sql=" + pvsCommand );
			}
		}

		/// <summary>
		/// Executes a SQL command and returns a decimal value.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		public decimal SqlCmdN(string pvsCommand)
		{
			decimal rvn = 0;
			try
			{
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();
				object o	= _Command.ExecuteScalar();
				if (o is System.DBNull)
					rvn = 0;
				else
				{
					if (o is Decimal)
					{
						rvn = (decimal)o;
					}
					if (o is Int32)
					{
						rvn = Convert.ToDecimal( o );
					}
				}
				return rvn;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.SqlCmdN(): " + ex.Message + " Sql=" + pvsCommand );
			}
		}

		/// <summary>
		/// Executes a SQL command and returns a string value.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		public string SqlCmdS(string pvsCommand)
		{
			object o;
			string rvs = null;
			try
			{
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();
				o			= _Command.ExecuteScalar();
				if (o == null || o is System.DBNull)
					rvs = null;
				else
					rvs = o.ToString();
				return rvs;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.SqlCmdS(): " + ex.Message + " Sql=" + pvsCommand );
			}
		}

		/// <summary>
		/// Executes a SQL command and returns a DateTime.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		public DateTime SqlCmdDT(string pvsCommand)
		{
			object o;
			DateTime rvdt=new DateTime();
			try
			{
				_Command.CommandType = CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();
				o = _Command.ExecuteScalar();
				if (o is System.DBNull)
					rvdt = new DateTime();
				else
					rvdt = Convert.ToDateTime( o );
				return rvdt;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.SqlCmdDT(): " + ex.Message + " Sql=" + pvsCommand );
			}
		}
		
		/// <summary>
		/// Execute a SQL command and returns a collection of String.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		/// <returns>Collection of string.</returns>
		public ArrayList SqlCmdA(string pvsCommand)
		{
			ArrayList rva = new ArrayList();
			try
			{
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();
				_DataReader = _Command.ExecuteReader();
				try
				{
					while ( _DataReader.Read() )
					{
						rva.Add( _DataReader.GetString( 0 ) );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.SqlCmdA() DataReader Read: " + ex.Message + " Sql=" + pvsCommand );
				}
				finally 
				{
					_DataReader.Close();
				}
				return rva;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.SqlCmdA() Command: " + ex.Message + " Sql=" + pvsCommand );
			}
		}

		/// <summary>
		/// Execute a SQL command and returns a collection of Integer.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		/// <returns>Collection of Integer.</returns>
		public int[] SqlCmdIV(string pvsCommand)
		{
			ArrayList rva = new ArrayList();
			try
			{
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();
				_DataReader = _Command.ExecuteReader();
				try
				{
					while ( _DataReader.Read() )
					{
						rva.Add( _DataReader.GetInt32( 0 ) );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.SqlCmdIV(): " + ex.Message + ": Sql=" + pvsCommand );
				}
				finally 
				{
					_DataReader.Close();
				}
				//Convert the ArrayList to an Int32[].
				int[] rvaa = new Int32[rva.Count];
				for ( int i=0; i<rva.Count; ++i )
					rvaa[i] = (int)rva[i];
				return rvaa;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.SqlCmdIV(): " + ex.Message + " Sql=" + pvsCommand );
			}
		}
		/// <summary>
		/// Execute a SQL command and returns a collection of ListEntry.
		/// Name = string; ID = -1 if NULL, -2 if not numeric data type; otherwise the infromation.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		/// <returns>Collection of ListEntry.</returns>
		public ArrayList SqlCmdLE(string pvsCommand)
		{
			ArrayList	rva = new ArrayList();
			try
			{
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();
				try
				{
					_DataReader = _Command.ExecuteReader();
					if ( _DataReader.HasRows )
					{
						//Append data to the listbox.
						while ( _DataReader.Read() )
						{
							CListEntry ple = new CListEntry();
							if ( !_DataReader.IsDBNull( 0 ) )
							{
								ple.Name = _DataReader.GetString( 0 );
								if ( _DataReader.IsDBNull( 1 ) )
								{
									ple.ID = -1;
								}
								else
								{
									switch ( _DataReader.GetDataTypeName( 1 ) )
									{
										case "decimal":
											ple.ID = Convert.ToInt32( _DataReader.GetDecimal( 1 ) );
											break;
										case "int":
											ple.ID = _DataReader.GetInt32( 1 );
											break;
										default:
											ple.ID = -2;
											break;
									}
								}
							}
							rva.Add( ple );
						}
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.SqlCmdLE() DataReader: " + ex.Message + " Sql=" + pvsCommand );
				}
				finally 
				{
					_DataReader.Close();
				}
				return rva;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.SqlCmdLE() Command: " + ex.Message + " Sql=" + pvsCommand );
			}
		}

		/// <summary>
		/// Execute a SQL command and returns a collection of FlexListEntry.
		/// Name = string; ID = -1 if NULL, -2 if not numeric data type; 
		/// otherwise the infromation.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		/// <returns>Collection of ListEntry.</returns>
		public ArrayList SqlCmdFX(string pvsCommand)
		{
			ArrayList	rva = new ArrayList();
			try
			{
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();
				try
				{
					_DataReader = _Command.ExecuteReader();
					if ( _DataReader.HasRows )
					{
						//Append data to the listbox.
						while ( _DataReader.Read() )
						{
							CFlexListEntry fle = new CFlexListEntry();
							if ( !_DataReader.IsDBNull( 0 ) )
							{
								fle.Label = _DataReader.GetString( 0 );
								if ( _DataReader.IsDBNull( 1 ) )
								{
									fle.Data = -1;
								}
								else
								{
									switch ( _DataReader.GetDataTypeName( 1 ) )
									{
										case "decimal":
											fle.Data = Convert.ToInt32( _DataReader.GetDecimal( 1 ) );
											break;
										case "int":
											fle.Data = _DataReader.GetInt32( 1 );
											break;
										default:
											fle.Data = -2;
											break;
									}
								}
							}
							rva.Add( fle );
						}
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.SqlCmdFX() DataReader: " + ex.Message + " Sql=" + pvsCommand );
				}
				finally 
				{
					_DataReader.Close();
				}
				return rva;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.SqlCmdFX() Command: " + ex.Message + " Sql=" + pvsCommand );
			}
		}

		/// <summary>
		/// Returns SortedList of the query.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		/// <returns>SortedList of results.</returns>
		public SortedList SqlCmdSI(string pvsCommand)
		{
			System.Collections.SortedList rvs = new SortedList();
			string key = null;
			string value = null;
			try
			{
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();
				_DataReader = _Command.ExecuteReader();

				try
				{
					while (_DataReader.Read())
					{
						key = _DataReader.GetString(0);

						switch ( _DataReader.GetDataTypeName( 1 ) )
						{
							case "decimal":
								value = _DataReader.GetDecimal(1).ToString();
								break;
							default:
								value = _DataReader.IsDBNull( 1 ) ? null : _DataReader.GetValue( 1 ).ToString();
								break;
						}
						rvs.Add( key, value );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.SqlCmdSI() DataReader: " + ex.Message + " Sql=" + pvsCommand );
				}
				finally 
				{
					_DataReader.Close();
				}
				return rvs;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.SqlCmdSI() Command: " + ex.Message + " Sql=" + pvsCommand );
			}
		}

		/// <summary>
		/// Returns SortedList of the query.  Key, Value are first 2 Columns in Select.
		/// </summary>
		/// <param name="pvsCommand">SQL Command.</param>
		/// <returns>SortedList.</returns>
		public SortedList SqlCmdSS(string pvsCommand)
		{
			System.Collections.SortedList rvs = new SortedList();
			string key = null;
			string value = null;
			try
			{
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();
				_DataReader = _Command.ExecuteReader();

				try
				{
					while ( _DataReader.Read() )
					{
						if ( !_DataReader.IsDBNull( 0 ) )
						{
							key   = _DataReader.GetString( 0 );
							value = _DataReader.GetString( 1 );
							rvs.Add( key, value );
						}
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.SqlCmdSS(): " + ex.Message + " Sql=" + pvsCommand );
				}
				finally 
				{
					_DataReader.Close();
				}
				return rvs;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.SqlCmdSS(): " + ex.Message + " Sql=" + pvsCommand );
			}
		}

		/// <summary>
		/// State of the Connection.
		/// </summary>
		public Constants.DALConnectionState State
		{
			get
			{
				return _State;
			}
		}
		/// <summary>
		/// Create a new table in the database.
		/// </summary>
		/// <param name="pvsTableName">New table name.</param>
		/// <returns>True for no errors.</returns>
		public bool TableCreate(string pvsTableName)
		{
			try
			{
				string sql;

				sql = SQL_Create_Table + ToSqlName( pvsTableName );
				Execute( sql );
				return true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Deletes a Table.
		/// </summary>
		/// <param name="pvsTableName">Table name.</param>
		/// <returns>True for success.</returns>
		public bool TableDelete(string pvsTableName)
		{
			try
			{
				string sql;

				sql = SQL_Drop_Table + ToSqlName( pvsTableName );
				Execute( sql );
				// Remove from other Wh_ tables
				CWH_TableProperties.TableDelete( this, pvsTableName );
				CWH_Tables.TableDelete( this, pvsTableName );
				return true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Determines whether table exists.
		/// </summary>
		/// <param name="pvsTableName">Table name.</param>
		/// <returns>True or False.</returns>
		public bool TableExists(string pvsTableName)
		{
			try
			{
				int i;
				string sql;

				sql	= "select count(*) from sysobjects where xtype = 'U' and name = '" + EscapeQuotes( pvsTableName ) + "'";
				i = SqlCmdI( sql );
				if (i > 0)
					return true;
				return false;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.TableExists(" + pvsTableName + "): " + ex.Message );
			}
		}

		/// <summary>
		/// Renames a table.
		/// </summary>
		/// <param name="pvsOldTableName">Old table name.</param>
		/// <param name="pvsNewTableName">New table name.</param>
		/// <returns>True if success.</returns>
		public bool TableRename(string pvsOldTableName, string pvsNewTableName)
		{
			string				sql;
			string				sql0WH;
			string				sql1WH;
			string				sql2WH;
			string				sql3WH;
			bool				rval;

			try
			{
				sql = "EXEC sp_rename '" + EscapeQuotes( pvsOldTableName ) + "','" + EscapeQuotes( pvsNewTableName ) + "'";
				Execute( sql );
				// Update references in WH_ tables
				// Update TableProperties
				try
				{
					sql0WH = "UPDATE WH_TableProperties SET TableName = '" + EscapeQuotes( pvsNewTableName ) + "' WHERE TableName = '" + EscapeQuotes( pvsOldTableName ) + "'";
					Execute( sql0WH );
				}
				catch (Exception ex)
				{
					throw new Exception("Error: unable to update table name in WH_TableProperties: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				// Update Column Properties
				try
				{
					sql1WH = "UPDATE WH_ColumnProperties SET TableName = '" + EscapeQuotes( pvsNewTableName ) + "' WHERE TableName = '" + EscapeQuotes( pvsOldTableName ) + "'";
					Execute( sql1WH );
				}
				catch (Exception ex)
				{
					throw new Exception("Error: unable to update table name in WH_ColumnProperties: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				// Update Tables
				try
				{
					sql2WH = "UPDATE WH_Tables SET TableName = '" + EscapeQuotes( pvsNewTableName ) + "' WHERE TableName = '" + EscapeQuotes( pvsOldTableName ) + "'";
					Execute( sql2WH );
				}
				catch (Exception ex)
				{
					throw new Exception("Error: unable to update table name in WH_Tables: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				// Update Table Columns
				try
				{
					sql3WH = "UPDATE WH_TableColumns SET TableName = '" + EscapeQuotes( pvsNewTableName ) + "' WHERE TableName = '" + EscapeQuotes( pvsOldTableName ) + "'";
					Execute( sql3WH );
				}
				catch (Exception ex)
				{
					throw new Exception("Error: unable to update table name in WH_TableColumns: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				rval = true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return rval;
		}

		/// <summary>
		/// Convert SQL column type to Dao column type.
		/// </summary>
		/// <param name="pvsTableName">Table name.</param>
		/// <param name="pvsColumnName">Column name.</param>
		/// <returns></returns>
		public short TableColumnDaoDataType(string pvsTableName, string pvsColumnName)
		{
			string sql;
			int i;
			short rvs;

			try
			{
				sql= "select c.xtype from sysobjects o " +
						"inner join syscolumns c on c.id = o.id " +
						"where o.xtype = 'U' " +
						"AND o.name = '" + EscapeQuotes( pvsTableName ) + "' AND c.name = '" + EscapeQuotes( pvsColumnName ) + "'";
				i = SqlCmdI( sql );
				if (i>0)
					rvs = (short)this.ToDaoType( i );
				else
					rvs = (short)i; // ie. 0.
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return rvs;
		}

		/// <summary>
		/// Name of Command's table.
		/// </summary>
		public string TableName
		{
			get { return _TableName; }
		}

		/// <summary>
		/// Converts an ADO(.NET) name into an SQL standard name.
		/// </summary>
		/// <param name="pvsObjectName"></param>
		/// <returns></returns>
		public string ToSqlName( string pvsObjectName )
		{
			string rvs = "";
			try
			{
				if (pvsObjectName.IndexOf("[",0)>=0 && IsDelimitedName( pvsObjectName ))
					return pvsObjectName;

				rvs = "[" + pvsObjectName.Replace( "]", "]]" ) + "]";
				return rvs;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ToSqlName(" + pvsObjectName + "): " + ex.Message );
			}
		}

		/// <summary>
		/// Determines whether a name is a well-formed, possibly multi-part, bracket-delimited SQL name.
		/// </summary>
		/// <param name="pvsName">Name.</param>
		/// <returns>True if well-formed.</returns>
		private static bool IsDelimitedName( string pvsName )
		{
			int i = 0;
			while (i < pvsName.Length)
			{
				if (pvsName[i] == '[')
				{
					i++;
					while (true)
					{
						if (i >= pvsName.Length)
							return false;
						if (pvsName[i] == ']')
						{
							if (i + 1 < pvsName.Length && pvsName[i + 1] == ']')
							{
								i += 2;
								continue;
							}
							i++;
							break;
						}
						i++;
					}
				}
				else
				{
					int start = i;
					while (i < pvsName.Length && (char.IsLetterOrDigit( pvsName[i] ) || pvsName[i] == '_' || pvsName[i] == '@' || pvsName[i] == '#' || pvsName[i] == '$'))
						i++;
					if (i == start)
						return false;
				}
				if (i == pvsName.Length)
					return true;
				if (pvsName[i] != '.')
					return false;
				i++;
			}
			return false;
		}

		/// <summary>
		/// Converts a value to a SQL literal.
		/// </summary>
		/// <param name="pvoValue">Value.</param>
		/// <returns>SQL string version of value.</returns>
		public string ToSqlParam( object pvoValue )
		{
			try
			{
				if (pvoValue == null)
					return "''";
				if (pvoValue is bool)
					return ParamBoolean( pvoValue );
				if (pvoValue is string)
					return ParamString( pvoValue );
				if (pvoValue is DateTime)
					return ParamDate( pvoValue );
				if ( pvoValue is byte )
					throw new NotSupportedException( "CRALSqlServer.ToSqlParam(Byte)" );
				return ParamNumber( pvoValue );
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ToSqlParam(): " + ex.Message );
			}
		}
		/// <summary>
		/// Converts a value of DAO type to SQL type.
		/// </summary>
		/// <param name="pveDaoDataType">DAO type.</param>
		/// <param name="pvoValue">Value.</param>
		/// <returns>SQL string version of value.</returns>
		public string ToSqlParam( object pvoValue, Constants.DataTypeEnum pveDaoDataType )
		{
			string rvs = "";
			try
			{
				switch (pveDaoDataType)
				{
					case Constants.DataTypeEnum.dbBigInt:
						rvs = ParamNumber(pvoValue);
						break;
					case Constants.DataTypeEnum.dbBinary:
						throw new NotSupportedException( "CRALSqlServer.ToSqlParam(value,Binary)" );
					case Constants.DataTypeEnum.dbBoolean:
						rvs = ParamBoolean(pvoValue);
						break;
					case Constants.DataTypeEnum.dbByte:
						throw new NotSupportedException( "CRALSqlServer.ToSqlParam(value,Byte)" );
					case Constants.DataTypeEnum.dbChar:
						rvs = ParamString(pvoValue);
						break;
					case Constants.DataTypeEnum.dbCurrency:
						rvs = ParamNumber(pvoValue);
						break;
					case Constants.DataTypeEnum.dbDate:
						rvs = ParamDate(pvoValue);
						break;
					case Constants.DataTypeEnum.dbDecimal:
						rvs = ParamNumber(pvoValue);
						break;
					case Constants.DataTypeEnum.dbDouble:
						rvs = ParamNumber(pvoValue);
						break;
					case Constants.DataTypeEnum.dbFloat:
						rvs = ParamNumber(pvoValue);
						break;
					case Constants.DataTypeEnum.dbGUID:
						throw new NotSupportedException( "ToSqlParam(value,GUID)" );
					case Constants.DataTypeEnum.dbInteger:
						rvs = ParamNumber(pvoValue);
						break;
					case Constants.DataTypeEnum.dbLong:
						rvs = ParamNumber(pvoValue);
						break;
					case Constants.DataTypeEnum.dbLongBinary:
						rvs = ParamNumber(pvoValue);
						break;
					case Constants.DataTypeEnum.dbMemo:
						rvs = ParamString(pvoValue);
						break;
					case Constants.DataTypeEnum.dbNumeric:
						rvs = ParamNumber(pvoValue);
						break;
					case Constants.DataTypeEnum.dbSingle:
						rvs = ParamNumber(pvoValue);
						break;
					case Constants.DataTypeEnum.dbText:
						rvs = ParamString(pvoValue);
						break;
					case Constants.DataTypeEnum.dbTime:
						rvs = ParamDate(pvoValue);
						break;
					case Constants.DataTypeEnum.dbTimeStamp:
						rvs = ParamDate(pvoValue);
						break;
					case Constants.DataTypeEnum.dbVarBinary:
						throw new NotSupportedException("ToSqlParam(value,VarBinary)");
					default:
						throw new NotSupportedException("CRALSqlServer.ToSqlParam(value," + pveDaoDataType.ToString() + ")");
				}
				return rvs;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ToSqlParam(value,type): " + ex.Message );
			}
		}
		/// <summary>
		/// Returns a string representing the specified name, prefixed as a Parameter.
		/// </summary>
		/// <param name="pvsParamName">Parameter Name.</param>
		/// <returns>Parameter string.</returns>
		public string ToSqlParamName( string pvsParamName )
		{
			try
			{
				return this.ParameterPrefix + pvsParamName.Trim();
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}


		private string ParamBoolean( object pvoValue )
		{
			try
			{
				if ((bool)pvoValue)
					return "1";
				else
					return "0";
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ParamBoolean(" + pvoValue.ToString() + "): " + ex.Message );
			}
		}
		private string ParamDate( object pvoValue )
		{
			try
			{
				if (pvoValue == null)
					return "NULL";

				if (pvoValue is DateTime)
					pvoValue = DALLib.ToSqlDate((DateTime)pvoValue);

				if (pvoValue.ToString() == "1/1/0001 12:00:00 AM")
					return "NULL";

				if (pvoValue.ToString() == "")
					return "NULL";
				return "'" + pvoValue.ToString() + "'";
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ParamDate(" + pvoValue.ToString() + "): " + ex.Message );
			}
		}
		private string ParamNumber( object pvoValue )
		{
			try
			{
				if (pvoValue==null)
					return "NULL";
				if (pvoValue.ToString()=="")
					return "NULL";
				return pvoValue.ToString();
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ParamNumber(" + pvoValue.ToString() + "): " + ex.Message );
			}
		}
		private string ParamString( object pvoValue )
		{
			try
			{
				if (pvoValue == null)
					return "''";

				string rvs = pvoValue.ToString();
				rvs = rvs.Replace( "'", "''" );
				return "'" + rvs + "'";
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ParamString(" + pvoValue.ToString() + "): " + ex.Message );
			}
		}

		/// <summary>
		/// Doubles single quotes for use inside a SQL string literal.
		/// </summary>
		/// <param name="pvsValue">Value.</param>
		/// <returns>Escaped value.</returns>
		private static string EscapeQuotes( string pvsValue )
		{
			if (pvsValue == null)
				return pvsValue;
			return pvsValue.Replace( "'", "''" );
		}


		/// <summary>
		/// Returns the DAO datatype from a SQL type code(int)
		/// </summary>
		/// <param name="pviSqlType">SQL type code.</param>
		/// <returns>DAO type.</returns>
		private Constants.DataTypeEnum ToDaoType( int pviSqlType )
		{
			Constants.DataTypeEnum rve;
			try
			{
				switch (pviSqlType)
				{
					case 34: // image
						rve = Constants.DataTypeEnum.dbLongBinary;
						break;
                    case 36: // uniqueidentifier
                        rve = Constants.DataTypeEnum.dbTypeNotSet;
                        break;
					case 48: // tinyint
						rve = Constants.DataTypeEnum.dbTypeNotSet;
						break;
					case 52: // smallint
						rve = Constants.DataTypeEnum.dbInteger;
						break;
					case 56: // int
						rve = Constants.DataTypeEnum.dbLong;
						break;
					case 59: // real
						rve = Constants.DataTypeEnum.dbSingle;
						break;
					case 60: // money
						rve = Constants.DataTypeEnum.dbCurrency;
						break;
					case 61: // datetime
						rve = Constants.DataTypeEnum.dbDate;
						break;
					case 62: // float
						rve = Constants.DataTypeEnum.dbDouble;
						break;
					case 98: // sql_variant
						rve = Constants.DataTypeEnum.dbTypeNotSet;
						break;
					case 99: // ntext
						rve = Constants.DataTypeEnum.dbMemo;
						break;
					case 104: // bit
						rve = Constants.DataTypeEnum.dbBoolean;
						break;
					case 127: // bigint
						rve = Constants.DataTypeEnum.dbTypeNotSet;
						break;
					case 165: // varbinary
						rve = Constants.DataTypeEnum.dbTypeNotSet;
						break;
					case 167: // varchar
						rve = Constants.DataTypeEnum.dbText;
						break;
					case 173: // binary
						rve = Constants.DataTypeEnum.dbTypeNotSet;
						break;
					case 175: // char
						rve = Constants.DataTypeEnum.dbTypeNotSet;
						break;
					case 231: // nvarchar
						rve = Constants.DataTypeEnum.dbText;
						break;
					case 239: // nchar
						rve = Constants.DataTypeEnum.dbTypeNotSet;
						break;
					default:
						rve = Constants.DataTypeEnum.dbTypeNotSet;
						break;
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return rve;
		}
		/// <summary>
		/// Returns the SQL column definition for a DAO type.
		/// </summary>
		/// <param name="pveDaoDataType">DAO data type.</param>
		/// <param name="pviSize">Size of column.</param>
		/// <param name="pviAttributes">Attribute flags.</param>
		/// <param name="pvbRequired">True if this is a required value column.</param>
		/// <param name="pvoDefaultValue">Default value.</param>
		/// <param name="pvbIsAutoIncrement">Auto increment flag.</param>
		/// <returns>String SQL representation of type.</returns>
		public string ToSqlType( Constants.DataTypeEnum pveDaoDataType, int pviSize, int pviAttributes, bool pvbRequired, object pvoDefaultValue, ref bool pvbIsAutoIncrement )
		{
			string		rvs;
			string		dv;
			rvs = "";
			try
			{
				rvs = ToSqlTypeName( pveDaoDataType, pviSize, pvoDefaultValue );
				// Attributes flags.
				if ((pviAttributes & 16) > 0)
				{
					rvs = rvs + @"IDENTITY(1,1) ";
				}
				// Required flag and Ident.
				if (pvbRequired || (pviAttributes & 16) > 0)
				{
					rvs = rvs + " NOT NULL ";
				}
				else
				{
					rvs = rvs + " NULL ";
				}
				// Default Value
				if ((string)pvoDefaultValue != "")
				{
					dv = pvoDefaultValue.ToString();
					rvs = rvs + "DEFAULT (";
					switch ( (short)pveDaoDataType )
					{
						case (short)Constants.DataTypeEnum.dbBoolean:
							if (dv.Replace("\"","") == "0")
								rvs = rvs + "(0)";
							else
								rvs = rvs + "(1)";
							break;
						case (short)Constants.DataTypeEnum.dbDate:
							rvs = rvs + "'" + dv.Replace("\"","") + "'";
							break;
						case (short)Constants.DataTypeEnum.dbDouble:
							rvs = rvs + "(" + dv.Replace("\"","") + ")";
							break;
						case (short)Constants.DataTypeEnum.dbInteger:
							rvs = rvs + "(" + dv.Replace("\"","") + ")";
							break;
						case (short)Constants.DataTypeEnum.dbLong:
							rvs = rvs + "(" + dv.Replace("\"","") + ")";
							break;
						case (short)Constants.DataTypeEnum.dbMemo:
							rvs = rvs + "'" + dv.Replace("\"","") + "'";
							break;
						case (short)Constants.DataTypeEnum.dbSingle:
							rvs = rvs + "(" + dv.Replace("\"","") + ")";
							break;
						case (short)Constants.DataTypeEnum.dbText:
							rvs = rvs + "'" + dv.Replace("\"","") + "'";
							break;
					}
					rvs = rvs + ")";
				}
				return rvs;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ToSqlType(" + pveDaoDataType.ToString() + "): " + ex.Message );
			}
		}

		/// <summary>
		/// Returns the ADO SQL type for given DAO data type.
		/// </summary>
		/// <param name="pveDaoDataType">DAO data type.</param>
		/// <param name="pviSize">Size.</param>
		/// <param name="pvoDefaultValue">Defualt for this type.</param>
		/// <returns>SQL string version of the type.</returns>
		public string ToSqlTypeName( Constants.DataTypeEnum pveDaoDataType, int pviSize, object pvoDefaultValue )
		{
			try
			{
				string rvs = "";
				switch ( (short)pveDaoDataType )
				{
					case (short)Constants.DataTypeEnum.dbBoolean:
						// BATS 4356 & 4357: support DEFAULT (0) in the field.
						if ((string)pvoDefaultValue != "")
						{
							rvs = "bit ";
						}
						else
						{
							rvs = "bit DEFAULT ((0)) ";
						}
						break;
					case (short)Constants.DataTypeEnum.dbDate:
						rvs = "datetime ";
						break;
					case (short)Constants.DataTypeEnum.dbDouble:
						rvs = "float ";
						break;
					case (short)Constants.DataTypeEnum.dbInteger:
						rvs = "smallint ";
						break;
					case (short)Constants.DataTypeEnum.dbLong:
						rvs = "int ";
						break;
					case (short)Constants.DataTypeEnum.dbLongBinary:
						rvs = "image ";
						break;
					case (short)Constants.DataTypeEnum.dbMemo:
						rvs = "ntext ";
						break;
					case (short)Constants.DataTypeEnum.dbSingle:
						rvs = "real ";
						break;
					case (short)Constants.DataTypeEnum.dbText:
						rvs = "nvarchar(255)";
						break;
					case (short)Constants.DataTypeEnum.dbCurrency:
						rvs = "money ";
						break;
					default:
						throw new NotImplementedException( "Unsupported DAO DataType '" + pveDaoDataType.ToString() + "'" );
				}
				return rvs;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Fill the specified Treeview control with schema hierarchy.
		/// </summary>
		/// <param name="tn">TreeNode reference.</param>
		public void TreeSchemas(System.Windows.Forms.TreeNode tn)
		{
			string				schName = null;
			TreeNode			tnchild = null;
	
			try
			{
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = SQL_List_Schemas;
				_DataReader = _Command.ExecuteReader();
				ArrayList schNames = new ArrayList();
				try
				{
					while (_DataReader.Read())
					{
						schNames.Add( _DataReader.GetString(0) );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.TreeSchemas() Command: " + ex.Message );
				}
				finally 
				{
					_DataReader.Close();
				}
				foreach ( string sn in schNames )
				{
					schName = sn;
					tnchild = new TreeNode( schName );
					tnchild.Tag = tn.Tag;
					tn.Nodes.Add( tnchild );

					//Fill in the Tables, Views.
					TreeTables(schName, tnchild);
					TreeViews(schName, tnchild);
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.TreeSchemas() Connection: " + ex.Message );
			}
		}
		/// <summary>
		/// Fill the specified Treeview control with table hierarchy.
		/// </summary>
		/// <param name="pvsUserName">User name.</param>
		/// <param name="tn">TreeNode reference.</param>
		public void TreeTables(string pvsUserName, TreeNode tn)
		{
			string				tblName = null;
			int					objectId = 0;
			TreeNode			tnchild = null;
	
			try
			{
				_Connection.ChangeDatabase( pvsUserName );
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = SQL_List_Tables;
				_DataReader = _Command.ExecuteReader();
				TreeNode tn2 = new TreeNode( "Tables" );
				ArrayList tblNames = new ArrayList();
				ArrayList objectIds = new ArrayList();
				try
				{
					// "Tables"
					tn.Nodes.Add( tn2 );
					while (_DataReader.Read())
					{
						tblNames.Add( _DataReader.GetString(0) );
						objectIds.Add( _DataReader.GetInt32( 1 ) );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.TreeTables() Command: " + ex.Message );
				}
				finally 
				{
					_DataReader.Close();
				}
				for ( int i = 0; i < tblNames.Count; i++ )
				{
					tblName = (string)tblNames[i];
					objectId = (int)objectIds[i];
					tnchild = new TreeNode( tblName );
					tn2.Nodes.Add( tnchild );

					//Fill in the Columns.
					this.TreeColumns( pvsUserName, objectId, tnchild );
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.TreeTables() Connection: " + ex.Message );
			}
		}
		
		/// <summary>
		/// Returns array list containing the table names.
		/// </summary>
		/// <returns>Table name array.</returns>
		public string[] Tables()
		{
			try
			{
				int									i;
				ArrayList							rval;
				string[]							rvs;
				string								sql;

				sql="select name from sysobjects where xtype = 'U' ";
				rval = SqlCmdA(sql);
				if (rval.Count>0)
				{
					rvs = new string[rval.Count];
					for ( i=0;i<rval.Count;i++ )
					{
						rvs[i] = (string)rval[i];
					}
				}
				else
				{
					rvs = new string[0];
				}
				return rvs;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.Tables(): " + ex.Message );
			}
		}

		/// <summary>
		/// Gets Table Names in the specified database.
		/// </summary>
		/// <param name="pvsSchemaName">Schema name.</param>
		/// <returns>Array of names.</returns>
		public string[] ListTables(string pvsSchemaName)
		{
			ArrayList		al = new ArrayList();
			string[]		rsa = new string[0];
			int				i;
			
			try
			{
				_Connection.ChangeDatabase( pvsSchemaName );
				try
				{
					_Command.CommandType = System.Data.CommandType.Text;
					_Command.CommandText = SQL_List_Tables;
					try
					{
						_DataReader = _Command.ExecuteReader();
						try
						{
							while (_DataReader.Read())
							{
								if ( !_DataReader.IsDBNull( 0 ) )
								{
									al.Add( _DataReader.GetString( 0 ) );
								}
							}
						}
						catch ( Exception ex )
						{
							throw new Exception( "Error in CRALSqlServer.ListTables(" + pvsSchemaName + ") DataReader Read: " + ex.Message );
						}
						finally
						{
							_DataReader.Close();
						}
					}
					catch ( Exception ex )
					{
						throw new Exception( "Error in CRALSqlServer.ListTables(" + pvsSchemaName + ") DataReader: " + ex.Message );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.ListTables(" + pvsSchemaName + ") Command: " + ex.Message );
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ListTables(" + pvsSchemaName + ") Connection: " + ex.Message );
			}
			
			if (al.Count>0)
			{
				rsa = new string[al.Count];
				for (i=0; i<al.Count; i++)
				{
					rsa[i] = al[i].ToString();
				}
			}
			return rsa;
		}

		/// <summary>
		/// Gets Table Names in the specified database.
		/// </summary>
		/// <param name="pvsSchemaName">Schema Name.</param>
		/// <returns>Collection of FlexListEntry.</returns>
		public ArrayList ListTablesFX(string pvsSchemaName)
		{
			ArrayList		rav = new ArrayList();
			
			try
			{
				_Connection.ChangeDatabase( pvsSchemaName );
				try
				{
					_Command.CommandType = System.Data.CommandType.Text;
					_Command.CommandText = SQL_List_Tables;
					try
					{
						_DataReader = _Command.ExecuteReader();
						try
						{
							while (_DataReader.Read())
							{
								CFlexListEntry	le = new CFlexListEntry();
								if ( !_DataReader.IsDBNull( 0 ) )
								{
									le.Label = _DataReader.GetString( 0 );
									le.Data = _DataReader.GetInt32( 1 );
									rav.Add( le );
								}
							}
						}
						catch ( Exception ex )
						{
							throw new Exception( "Error in CRALSqlServer.ListTablesFX(" + pvsSchemaName + ") DataReader Read: " + ex.Message );
						}
						finally
						{
							_DataReader.Close();
						}
					}
					catch ( Exception ex )
					{
						throw new Exception( "Error in CRALSqlServer.ListTablesFX(" + pvsSchemaName + ") DataReader: " + ex.Message );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.ListTablesFX(" + pvsSchemaName + ") Command: " + ex.Message );
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ListTables(" + pvsSchemaName + ") Connection: " + ex.Message );
			}
			return rav;
		}

		/// <summary>
		/// Gets Table Names in the specified database.
		/// </summary>
		/// <param name="pvsSchemaName">Schema Name.</param>
		/// <returns>Collection of ListEntry.</returns>
		public ArrayList ListTablesLE(string pvsSchemaName)
		{
			ArrayList		rav = new ArrayList();
			
			try
			{
				_Connection.ChangeDatabase( pvsSchemaName );
				try
				{
					_Command.CommandType = System.Data.CommandType.Text;
					_Command.CommandText = SQL_List_Tables;
					try
					{
						_DataReader = _Command.ExecuteReader();
						try
						{
							while (_DataReader.Read())
							{
								CListEntry			le = new CListEntry();
								if ( !_DataReader.IsDBNull( 0 ) )
								{
									le.Name = _DataReader.GetString( 0 );
									le.ID = _DataReader.GetInt32( 1 );
								}
								rav.Add( le );
							}
						}
						catch ( Exception ex )
						{
							throw new Exception( "Error in CRALSqlServer.ListTablesLE(" + pvsSchemaName + ") DataReader Read: " + ex.Message );
						}
						finally
						{
							_DataReader.Close();
						}
					}
					catch ( Exception ex )
					{
						throw new Exception( "Error in CRALSqlServer.ListTablesLE(" + pvsSchemaName + ") DataReader Read: " + ex.Message );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.ListTablesLE(" + pvsSchemaName + ") Command: " + ex.Message );
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ListTablesLE(" + pvsSchemaName + ") Connection: " + ex.Message );
			}
			return rav;
		}

		/// <summary>
		/// Fill the specified Treeview control with view hierarchy.
		/// </summary>
		/// <param name="pvsUserName">User name.</param>
		/// <param name="tn">TreeNode reference.</param>
		public void TreeViews(string pvsUserName, TreeNode tn)
		{
			string				viewName = null;
			int					objectId = 0;
			TreeNode			tnchild = null;
	
			try
			{
				_Connection.ChangeDatabase( pvsUserName );
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = SQL_List_Views;
				_DataReader = _Command.ExecuteReader();
				TreeNode tn2 = new TreeNode( "Views" );
				ArrayList viewNames = new ArrayList();
				ArrayList objectIds = new ArrayList();
				try
				{
					// "Views"
					tn.Nodes.Add( tn2 );
					while (_DataReader.Read())
					{
						viewNames.Add( _DataReader.GetString( 0 ) );
						objectIds.Add( _DataReader.GetInt32( 1 ) );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.TreeViews(" + pvsUserName + ") Command: " + ex.Message );
				}
				finally 
				{
					_DataReader.Close();
				}
				for ( int i = 0; i < viewNames.Count; i++ )
				{
					viewName = (string)viewNames[i];
					objectId = (int)objectIds[i];
					tnchild = new TreeNode( viewName );
					tn2.Nodes.Add( tnchild );

					//Fill in the Columns.
					this.TreeColumns( pvsUserName, objectId, tnchild );
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.TreeViews(" + pvsUserName + ") Connection: " + ex.Message );
			}
		}
		/// <summary>
		/// Gets View Names in the specified database.
		/// </summary>
		/// <param name="pvsSchemaName">Schema name.</param>
		/// <returns>Collection of view names.</returns>
		public ArrayList ListViews(string pvsSchemaName)
		{
			ArrayList		rva = new ArrayList();
			
			try
			{
				_Connection.ChangeDatabase( pvsSchemaName );
				try
				{
					_Command.CommandType = System.Data.CommandType.Text;
					_Command.CommandText = SQL_List_Views;
					try
					{
						_DataReader = _Command.ExecuteReader();
						try
						{
							while (_DataReader.Read())
							{
								if ( !_DataReader.IsDBNull( 0 ) )
								{
									rva.Add( _DataReader.GetString( 0 ) );
								}
							}
						}
						catch ( Exception ex )
						{
							throw new Exception( "Error in CRALSqlServer.ListViews(" + pvsSchemaName + ") DataReader Read: " + ex.Message );
						}
						finally
						{
							_DataReader.Close();
						}
					}
					catch ( Exception ex )
					{
						throw new Exception( "Error in CRALSqlServer.ListViews(" + pvsSchemaName + ") DataReader: " + ex.Message );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.ListViews(" + pvsSchemaName + ") Command: " + ex.Message );
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ListViews(" + pvsSchemaName + ") Connection: " + ex.Message );
			}
			return rva;
		}

		/// <summary>
		/// Gets view Names in the specified database.
		/// </summary>
		/// <param name="pvsSchemaName">Schema name.</param>
		/// <returns>Collection of ListEntry.</returns>
		public ArrayList ListViewsLE(string pvsSchemaName)
		{
			ArrayList		rav = new ArrayList();
			
			try
			{
				_Connection.ChangeDatabase( pvsSchemaName );
				try
				{
					_Command.CommandType = System.Data.CommandType.Text;
					_Command.CommandText = SQL_List_Views;
					try
					{
						_DataReader = _Command.ExecuteReader();
						try
						{
							while (_DataReader.Read())
							{
								CListEntry	le = new CListEntry();
								if ( !_DataReader.IsDBNull( 0 ) )
								{
									le.Name = _DataReader.GetString( 0 );
									le.ID = _DataReader.GetInt32( 1 );
								}
								rav.Add( le );
							}
						}
						catch ( Exception ex )
						{
							throw new Exception( "Error in CRALSqlServer.ListViewsLE(" + pvsSchemaName + ") DataReader Read: " + ex.Message );
						}
						finally
						{
							_DataReader.Close();
						}
					}
					catch ( Exception ex )
					{
						throw new Exception( "Error in CRALSqlServer.ListViewsLE(" + pvsSchemaName + ") DataReader: " + ex.Message );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.ListViewsLE(" + pvsSchemaName + ") Command: " + ex.Message );
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ListViewsLE(" + pvsSchemaName + ") Connection: " + ex.Message );
			}
			return rav;
		}
		/// <summary>
		/// Returns a TableDefs collection of all indexes for all tables in the current db.
		/// </summary>
		/// <returns>TableDefs collection.</returns>
		public VBA.Collection Indexes()
		{
			try
			{
				VBA.Collection rvc;
				DataTable dt = this.ListIndexes();
				rvc = DALLib.BuildTableIndexes( dt );
				return rvc;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.Indexes(): " + ex.Message );
			}
		}

		/// <summary>
		/// Returns a TableDef object for the specified table within the collection of TableDefs in the Database object.
		/// </summary>
		/// <param name="pvsTableName">Table name.</param>
		/// <returns>TableDef object.</returns>
		public VBA.Collection IndexesOf( string pvsTableName )
		{
			VBA.Collection		rvc;
			try
			{
				DataTable			dt = this.ListIndexes( pvsTableName );
				rvc = DALLib.BuildTableIndexes( dt );
				return rvc;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.IndexesOf(" + pvsTableName + "): " + ex.Message );
			}
		}

		/// <summary>
		/// Returns an array of column names that make up the specified index.
		/// </summary>
		/// <param name="pvsTableName">Table name.</param>
		/// <param name="pvsIndexName">Index name.</param>
		/// <returns>Array of names.</returns>
		public string[] IndexColumns(string pvsTableName, string pvsIndexName)
		{
			ArrayList					rval;
			string						sql;
			string[]					rvs;
			int							i;
			try
			{
				rvs = new string[0];
				sql = "SELECT c.name as 'ColumnName' " +
					" from sysobjects o, sysindexes i " +
					" INNER JOIN sysindexkeys k ON i.id = k.id AND i.indid = k.indid " +
					" INNER JOIN syscolumns c ON c.id = k.id AND c.colid = k.colid " +
					" WHERE i.id = o.id " +
					" AND o.type = 'U' " +
					" AND i.indid > 0 AND i.indid < 255 " +
					" AND o.name = '" + pvsTableName.Replace("'","''") + "' AND i.name = '" + EscapeQuotes( pvsIndexName ) + "' " +
					" ORDER BY o.name, i.name, k.keyno ";
				rval = SqlCmdA(sql);
				if (rval.Count>0)
				{
					rvs = new string[rval.Count];
					for (i = 0; i<rval.Count;i++)
					{
						rvs[i] = rval[i].ToString();
					}
				}
				return rvs;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Creates an index.
		/// </summary>
		/// <param name="pvsTableName">Table name.</param>
		/// <param name="pvsIndexName">Index name.</param>
		/// <param name="pvbIsUnique">True if unique.</param>
		/// <param name="pvsColumnNames">At string list of column names.</param>
		/// <param name="pvbDescendingFlags">An array of booleans indicating if itsd descending.</param>
		/// <returns>True if success.</returns>
		public bool IndexCreate(string pvsTableName, string pvsIndexName, bool pvbIsUnique, ref string[] pvsColumnNames, ref bool[] pvbDescendingFlags)
		{
			string				sql;
			int					i;
			bool				rval;
			try
			{
				if (pvsColumnNames.Length != pvbDescendingFlags.Length)
				{
					throw new ArgumentException("Array bound mismatch");
				}
				sql = "CREATE ";
				if (pvbIsUnique)
					sql = sql + "UNIQUE ";
				sql = sql + "NONCLUSTERED INDEX " + ToSqlName( pvsIndexName ) + " ON " + ToSqlName( pvsTableName ) + " ( ";
				for ( i=0; i < pvsColumnNames.Length; ++i )
				{
					if (i == 0)
					{
						sql = sql + ToSqlName(pvsColumnNames[i]);
					}
					else
					{
						sql = sql + ", " + ToSqlName(pvsColumnNames[i]);
					}
					if ( pvbDescendingFlags[ i ] )
						sql = sql + " DESC ";
					else
						sql = sql + " ASC ";
				}
				sql = sql + " ) " +
					" WITH (SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, IGNORE_DUP_KEY = OFF, ONLINE = OFF ) " +
					" ON [PRIMARY]";
				Execute( sql );
				rval = true;
			}
			catch(Exception ex)
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return rval;
		}

		/// <summary>
		/// Deletes an index.
		/// </summary>
		/// <param name="pvsTableName">Table name</param>
		/// <param name="pvsIndexName">Index name</param>
		/// <returns>True if success.</returns>
		public bool IndexDelete(string pvsTableName, string pvsIndexName)
		{
			try
			{
				string sql;
				if (ObjectExists( pvsIndexName ))
					sql = SQL_Alter_Table + ToSqlName( pvsTableName ) + SQL_Drop_Constraint +ToSqlName( pvsIndexName );
				else
					sql = "DROP INDEX " + ToSqlName( pvsIndexName ) + " ON " + ToSqlName( pvsTableName );
				Execute( sql );
				return true;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Renames an index.
		/// </summary>
		/// <param name="pvsTableName">Table name</param>
		/// <param name="pvsOldIndexName">Old index name</param>
		/// <param name="pvsNewIndexName">New index name.</param>
		/// <returns>True if success.</returns>
		public bool IndexRename(string pvsTableName, string pvsOldIndexName, string pvsNewIndexName)
		{
			string				sql;
			try
			{
				sql = "EXEC sp_rename '" + EscapeQuotes( ToSqlName( pvsTableName ) ) + "." + EscapeQuotes( ToSqlName( pvsOldIndexName ) ) + "', '" + EscapeQuotes( pvsNewIndexName ) + "', 'INDEX'";
				Execute( sql );
				return true;
			}
			catch(Exception ex)
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Inserts a row into the specified table.
		/// </summary>
		/// <param name="pvsTableName">Table name.</param>
		/// <param name="prsColumnNames">Column names.</param>
		/// <param name="proColumnValues">Row values to insert.</param>
		public void Insert(string pvsTableName, ref string[] prsColumnNames, ref object[] proColumnValues)
		{
			try
			{
				int					i;
				StringBuilder		insSql;
				string[]			vl =new String[ prsColumnNames.Length ];

				insSql = new StringBuilder("INSERT INTO " + ToSqlName( pvsTableName ) + " ( ");
				for ( i = 0; i < proColumnValues.Length; ++i )
				{
					if (i == 0)
					{
						insSql.Append(ToSqlName(prsColumnNames[i])); // BATS 4407.
					}
					else
					{
						insSql.Append("," + ToSqlName(prsColumnNames[i])); // BATS 4407.
					}
					vl[i] = "@param" + i.ToString().Trim();
				}
				insSql.Append(") VALUES ( ");
				for ( i = 0; i < proColumnValues.Length; ++i )
				{
					if ( i == 0 )
						insSql.Append( vl[i] );
					else
						insSql.Append( "," + vl[i] );
				}
				insSql.Append(" )");
					
				ExecuteWP( insSql.ToString(), ref vl, ref proColumnValues );
			}
			catch(Exception ex)
			{
				throw new Exception( "Error in CRALSqlServer.Insert(" + pvsTableName + ") : " + ex.Message );
			}
		}
		/// <summary>
		/// Gets column names in the specified table.
		/// </summary>
		/// <param name="pvsSchemaName">Schema name.</param>
		/// <param name="pvsTableName">Table name.</param>
		/// <returns>Array of names.</returns>
		public string[] ListColumnNames(string pvsSchemaName, string pvsTableName)
		{
			ArrayList		rva = new ArrayList();
			string[]		rsa = new string[0];
			int				i;
			
			try
			{
				_Connection.ChangeDatabase( pvsSchemaName );
				try
				{
					string				sql;

					sql = "select c.name from syscolumns c inner join sysobjects t on t.id = c.id where t.name = '" + EscapeQuotes( pvsTableName ) + "' order by c.colorder";
					_Command.CommandType = System.Data.CommandType.Text;
					_Command.CommandText = sql;
					try
					{
						_DataReader = _Command.ExecuteReader();
						try
						{
							while (_DataReader.Read())
							{
								if ( !_DataReader.IsDBNull( 0 ) )
								{
									rva.Add( _DataReader.GetString( 0 ) );
								}
							}
						}
						catch ( Exception ex )
						{
							throw new Exception( "Error in CRALSqlServer.ListColumnNames(" + pvsSchemaName + ", " + pvsTableName + ") DataReader Read: " + ex.Message );
						}
						finally
						{
							_DataReader.Close();
						}
					}
					catch ( Exception ex )
					{
						throw new Exception( "Error in CRALSqlServer.ListColumnNames(" + pvsSchemaName + ", " + pvsTableName + ") DataReader: " + ex.Message );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.ListColumnNames(" + pvsSchemaName + ", " + pvsTableName + ") Command: " + ex.Message );
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ListColumnNames(" + pvsSchemaName + ", " + pvsTableName + ") Connection: " + ex.Message );
			}
			
			if (rva.Count > 0)
			{
				rsa = new string[rva.Count];
				for (i=0; i<rva.Count; i++)
				{
					rsa[i] = rva[i].ToString();
				}
			}
			return rsa;
		}
		/// <summary>
		/// ListColumns returns a table containing details about all the columns of all the tables.
		/// </summary>
		/// <returns>DataTable of column information.</returns>
		public DataTable ListColumns()
		{
			DataTable			rdt = new DataTable();
			try
			{
				string			sql = SQL_List_Columns;
				rdt = this.DataTableFill( sql );
				return rdt;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ListColumns() : " + ex.Message );
			}
		}

		/// <summary>
		/// ColumnsOf returns the columns of one table, in the shape of ListColumns.
		/// </summary>
		/// <param name="pvsTableName">Table Name.</param>
		/// <returns>DataTable of column information.</returns>
		public DataTable ColumnsOf( string pvsTableName )
		{
			DataTable			rdt = new DataTable();
			try
			{
				SqlDataAdapter	sqladap = new SqlDataAdapter( "select o.name as TableName, c.name as ColumnName, c.xtype as Type, c.length as Length, c.xscale as Scale, c.colstat as Status, c.isnullable as IsNullable, c.cdefault as [Default], c.colorder as Ordinal from sysobjects o " +
												 " inner join syscolumns c on c.id = o.id " +
												 " where o.xtype = 'U' and o.name = @TableName " +
												 " order by c.colorder", _Connection );
				sqladap.SelectCommand.Transaction = _Transaction;
				sqladap.SelectCommand.Parameters.AddWithValue( "@TableName", pvsTableName );
				sqladap.Fill( rdt );
				sqladap.Dispose();
				return rdt;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ColumnsOf(" + pvsTableName + ") : " + ex.Message );
			}
		}

		/// <summary>
		/// ListIndexes returns an 5-column x N row table containing details about all the columns of all the tables.
		/// </summary>
		/// <returns>DataTable of all indexes.</returns>
		public DataTable ListIndexes()
		{
			DataTable			rdt= new DataTable();
			try
			{
				string			sql = SQL_List_Indexes;
				rdt = this.DataTableFill( sql );
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ListIndexes() : " + ex.Message );
			}
			return rdt;
		}

		/// <summary>
		/// ListIndexes returns an 5-column x N row table containing details about all the columns of all the tables.
		/// </summary>
		/// <returns>DataTable of indexes.</returns>
		public DataTable ListIndexes(string pvsTableName)
		{
			try
			{
				DataTable rdt = new DataTable();
				string sql = "select o.name as 'TableName', i.name as 'IndexName', i.status as 'IndexAttributes', c.name as 'ColumnName', INDEXKEY_PROPERTY(o.id, i.indid, k.keyno, 'IsDescending') as 'IsDescending' from sysobjects o, sysindexes i " +
					" INNER JOIN sysindexkeys k ON i.id = k.id AND i.indid = k.indid " +
					" INNER JOIN syscolumns c ON c.id = k.id AND c.colid = k.colid " +
					" WHERE i.id = o.id " +
					" AND o.type = 'U' " +
					" AND i.indid > 0 AND i.indid < 255 " +
					" AND o.name = '" + EscapeQuotes( pvsTableName ) + "' " +
					" ORDER BY o.name, i.name, k.keyno ";
				rdt = this.DataTableFill( sql );
				return rdt;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.ListIndexes(" + pvsTableName + ") : " + ex.Message );
			}
		}
		/// <summary>
		/// Determines whether the index column is descending.
		/// </summary>
		/// <param name="pvsTableName">Table Name.</param>
		/// <param name="pvsIndexName">Index Name.</param>
		/// <param name="pvsColumnName">Column Name.</param>
		/// <returns>True if this is a decending column sort.</returns>
		public bool TableIndexColumnIsDescending(string pvsTableName, string pvsIndexName, string pvsColumnName)
		{
			DataTable					dt;
			string						sql;
			bool						rvb;
			try
			{
				sql = "select  INDEXKEY_PROPERTY(o.id, i.indid, k.keyno, 'IsDescending') as 'IsDescending' from sysobjects o, sysindexes i " +
					" INNER JOIN sysindexkeys k ON i.id = k.id AND i.indid = k.indid " +
					" INNER JOIN syscolumns c ON c.id = k.id AND c.colid = k.colid " +
					" WHERE i.id = o.id " +
					" AND o.type = 'U' " +
					" AND i.indid > 0 AND i.indid < 255 " +
					" AND o.name = '" + EscapeQuotes( pvsTableName ) + "' AND i.name = '" + EscapeQuotes( pvsIndexName ) + "' AND c.name = '" + EscapeQuotes( pvsColumnName ) + "' " +
					" ORDER BY o.name, i.name, k.keyno ";
				dt = this.DataTableFill( sql );
				if (dt.Rows.Count > 0 )
				{
					foreach ( DataRow row in dt.Rows )
					{
						if ( (int)( row.ItemArray[0] ) == 1 )
						{
							rvb = true;
							return rvb;
						}
					}
				}
				rvb = false;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return rvb;
		}

		/// <summary>
		/// ListRelations returns a 6-column(ForeignKey,FKTable,FKColumnName,PKTable,PKColumnName,IsUnique) x N row table containing details about all the relationship links of all the tables.
		/// </summary>
		/// <returns>Data table of relations.</returns>
		public DataTable ListRelations()
		{
			DataTable				rdt = new DataTable();
			try
			{
				string				sql = SQL_List_Relations;
				rdt = this.DataTableFill( sql );
				return rdt;
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Fill the specified Treeview control with column hierarchy.
		/// </summary>
		/// <param name="pvsUserName">User name.</param>
		/// <param name="priTableId">Table id.</param>
		/// <param name="tn">TreeNode reference.</param>
		public void TreeColumns(string pvsUserName, int priTableId, TreeNode tn)
		{
			string				colName = null;
			TreeNode			tnchild = null;
	
			try
			{
				_Connection.ChangeDatabase( pvsUserName );
				_Command.CommandType = System.Data.CommandType.Text;
				_Command.CommandText = "select name from syscolumns where id = " + priTableId.ToString( CultureInfo.InvariantCulture.NumberFormat ) + " order by colid";
				_DataReader = _Command.ExecuteReader();
				try
				{
					// "Columns"
					while (_DataReader.Read())
					{
						colName = _DataReader.GetString( 0 );
						tnchild = new TreeNode( colName );
						tn.Nodes.Add( tnchild );
					}
				}
				catch ( Exception ex )
				{
					throw new Exception( "Error in CRALSqlServer.TreeColumns() Command: " + ex.Message );
				}
				finally 
				{
					_DataReader.Close();
				}
			}
			catch ( Exception ex )
			{
				throw new Exception( "Error in CRALSqlServer.TreeColumns() Connection: " + ex.Message );
			}
		}
    }//End CRALSqlServer class
}//End namespace
