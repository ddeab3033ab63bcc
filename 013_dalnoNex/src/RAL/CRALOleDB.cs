/*
 * Gives the runtime access layer its database work over one OleDb connection and one reused
 * command: connect and disconnect, transactions, server-side scroll cursors, text and
 * stored-procedure execution, scalar and list queries, and schema listings. Nearly every instance
 * method sets CommandText on the shared _Command and reads through the shared _DataReader, which
 * it closes before returning. Schema methods call GetOleDbSchemaTable and copy the provider's
 * columns by position into small tables with fixed column names. The overloads that take a
 * connection string open their own connection instead. Most methods catch any exception and
 * rethrow a plain Exception whose message begins with "Error in" and the method name, so the
 * original exception type is lost.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.OleDb;
using System.Runtime.InteropServices;
using System.Text;
using System.Reflection;
using System.Windows.Forms;

using VBA;

using VBCF = VBACollectionFactory;
using GI = dalnoNex;
using Constants = dalnoNex.DAL.Constants;
using IDAL = dalnoNex.IDAL;
using DAL = dalnoNex.DAL;

namespace dalnoNex.RAL {
	/// <summary>
	/// Implements an OleDb version of the belleLia Runtime Access Layer.
	/// </summary>
	[ClassInterface( ClassInterfaceType.AutoDual ) ]
	public class CRALOleDB : dalnoNex.IDAL.IRALProvider
	{
		/// <summary>
		/// Bracket delimiters for quoted identifiers. ToSqlName, DatabaseCreate and DatabaseDelete
		/// write the same characters as literals rather than reading these constants.
		/// </summary>
		public const string SQL_LB = "[";
		public const string SQL_RB = "]";


		/// <summary>
		/// The connection behind every instance method. The overloads that take a connection string
		/// build their own connection and leave this one alone.
		/// </summary>
		private System.Data.OleDb.OleDbConnection	_Connection;
		/// <summary>
		/// One command object reused by every text, scalar, cursor and stored-procedure call. Each
		/// call overwrites CommandType and CommandText. Execute does not clear Parameters, so
		/// parameters added by ExecuteWP or ExecuteSP stay attached until a method that clears
		/// them, such as SqlCmdI, runs.
		/// </summary>
		private System.Data.OleDb.OleDbCommand		_Command;
		/// <summary>
		/// Holds the most recently opened reader. The reading methods close it before they return,
		/// or in finally or catch blocks when they fail.
		/// </summary>
		private System.Data.OleDb.OleDbDataReader	_DataReader;
		/// <summary>
		/// Set by BeginTrans and attached to _Command and to the adapters in DataSetFill and
		/// DataTableFill. It is null until BeginTrans runs. CommitTrans and Rollback use it but do
		/// not clear it.
		/// </summary>
		private System.Data.OleDb.OleDbTransaction	_Transaction;
		/// <summary>
		/// Name used by the last CursorOpen ("CURSOR_X" when the caller passed null). CursorClose
		/// falls back to it when given null.
		/// </summary>
		private string					_CursorName;
		/// <summary>
		/// The full SELECT given to CursorOpen, kept with its ORDER BY clause.
		/// </summary>
		private string					_SqlStatement;
		/// <summary>
		/// The same SELECT after Constants.RemoveOrderBy, so it can be wrapped in a derived table
		/// for the COUNT(*) in CursorOpen.
		/// </summary>
		private string					_SqlStatementUnOrdered;
		/// <summary>
		/// Replaced by a new, empty field collection on each CursorOpen.
		/// </summary>
		private IDAL.CDAL_Fields		_Fields;
		private bool					_Updatable = false;
		private string					_ConnectionString;
		/// <summary>
		/// Row count computed by CursorOpen before the cursor is declared. Exposed through
		/// RecordCount.
		/// </summary>
		private int						_RecordCount;
		/// <summary>
		/// Set to Closed at construction, Connecting and then Open by Open, Closed by Close, and
		/// Broken when Close throws. BeginTrans, CommitTrans and Rollback refuse to run unless it
		/// is Open.
		/// </summary>
		private Constants.DALConnectionState	_State;
		/// <summary>
		/// Table of the last CursorOpen statement. It is set to empty when the statement has a join
		/// or union. CurrentIdentity reads it.
		/// </summary>
		private string					_TableName;

		public string ParameterPrefix 
		{
			get 
			{
				return "@";
			}
		}


		/// <summary>
		/// Dialect tokens handed to callers that build SQL text: "+" joins strings, and "%" and "_"
		/// are the LIKE wildcards for any run of characters and for one character.
		/// </summary>
		public string SqlConcat 
		{
			get 
			{
				return "+";
			}
		}
		public string SqlLikeAll 
		{
			get 
			{
				return "%";
			}
		}
		public string SqlLikeOne 
		{
			get 
			{
				return "_";
			}
		}
		/// <summary>
		/// Only reads the field. No method shown here changes it after the constructors set it to
		/// false.
		/// </summary>
		public bool Updatable
		{
			get { return _Updatable; }
		}

		
		/// <summary>
		/// Creates an CRALOleDB class instance.
		/// </summary>
		public CRALOleDB() 
		{
			// A new instance starts Closed, with no connection or command. Only the other
			// constructor, or a caller of Open, supplies them.
			_State = Constants.DALConnectionState.Closed;
			_Updatable = false;
		}

		/// <summary>
		/// Keeps the connection string, builds the OleDb connection from it and opens it at once. A
		/// failed open surfaces from the constructor as the wrapped "Error in Open" exception.
		/// </summary>
		public CRALOleDB( IDAL.IRALConnection cn ) : this()
		{
			_ConnectionString = cn.ConnectionString;
			_Connection = new System.Data.OleDb.OleDbConnection( cn.ConnectionString );
			Open();
		}

		/// <summary>
		/// Builds the statement text only and runs nothing. Names are bracket-quoted and the type
		/// text is added verbatim, e.g. ("Order", "Qty", "[int] NULL") gives ALTER TABLE [Order]
		/// ALTER COLUMN [Qty] [int] NULL.
		/// </summary>
		public string AlterTableAlterColumnSQL( string pvsTableName, string pvsColumnName, string pvsColumnTypeSQL)
		{
			try
			{
				return "ALTER TABLE " + ToSqlName(pvsTableName) + " ALTER COLUMN " + ToSqlName(pvsColumnName) + " "+pvsColumnTypeSQL;
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Starts a ReadCommitted transaction on the shared connection and only returns true.
		/// Failures are thrown, never returned as false.
		/// </summary>
		public bool BeginTrans( string pvsTransactionName )
		{
			try
			{
				if ( _State == Constants.DALConnectionState.Open ) 
				{
					_Transaction = _Connection.BeginTransaction( IsolationLevel.ReadCommitted );
					// Binding the transaction to the shared command makes every later command from
					// this instance run inside it until commit or rollback. Adapters get it
					// separately in DataSetFill and DataTableFill.
					_Command.Transaction = _Transaction;
					return true;
				}
				else
					throw new Exception( "Connection not Open." );
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Disposes the shared connection and asks OleDb to release its object pool. Disposing does
		/// not clear _Command or _Transaction, so Open must build a fresh command before reuse.
		/// </summary>
		public void Close() 
		{
			try 
			{
				_Connection.Dispose();
				System.Data.OleDb.OleDbConnection.ReleaseObjectPool();
				_State = Constants.DALConnectionState.Closed;
			}
			catch( Exception ex ) 
			{
				// Close marks the state Broken before rethrowing, so State tells callers the
				// connection can no longer be trusted to be open or closed.
				_State = Constants.DALConnectionState.Broken;
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Restriction slots for the Columns schema are catalog, schema, table and column. Putting
		/// the name in the third slot limits the rows to that table. OleToSqlColumn then reshapes
		/// the rows.
		/// </summary>
		public DataTable ColumnsOf( string pvsTableName )
		{
			DataTable dtOleDb = new DataTable();
			DataTable dtSql = new DataTable();
    		
			try
			{
				dtOleDb = _Connection.GetOleDbSchemaTable( OleDbSchemaGuid.Columns, new object[] { null, null, pvsTableName, null } );
				dtSql = OleToSqlColumn( dtOleDb );
				return dtSql;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Throws NotImplementedException carrying the method name. Like the other unimplemented
		/// members here it has no try block, so callers receive that exception type unwrapped.
		/// </summary>
		public bool ColumnDelete( string pvsTableName, string pvsColumnName )
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}

		public bool ColumnRename( string pvsTableName, string pvsOldColumnName, string pvsNewColumnName )
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}

		/// <summary>
		/// Must follow BeginTrans on the same open connection, because it commits whatever
		/// _Transaction holds.
		/// </summary>
		public void CommitTrans() 
		{
			try 
			{
				if ( _State == Constants.DALConnectionState.Open ) 
				{
					_Transaction.Commit();
				}
				else
					throw new Exception( "Connection not Open." );
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Changing this stores the string only. The existing connection is not rebuilt or
		/// reopened.
		/// </summary>
		public string ConnectionString 
		{
			get { return _ConnectionString; }
			set { _ConnectionString = value; }
		}
		public string ConnectString() 
		{
			return _ConnectionString;
		}
		/// <summary>
		/// Creates a connection string for connecting to a sql server
		/// using Integrated Security (Trusted Login).
		/// Named Connection.
		/// </summary>
		/// <returns>
		/// Connection string for Connection.
		/// </returns>
		public string ConnectString1( string pvsServer )
		{
			try
			{
				// Delegates to ConnectString2 with "master" as the initial catalog.
				return ConnectString2( pvsServer, "master" );
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Builds an integrated-security string, e.g. server "srv1" and database "Sales" give
		/// "integrated security=SSPI;persist security info=False;data source=srv1;initial
		/// catalog=Sales;". The values are inserted without escaping, so a ';' inside them would
		/// start a new keyword.
		/// </summary>
		public string ConnectString2( string pvsServer, string pvsDatabase) 
		{
			string sRet = "";
			try 
			{
				sRet = "integrated security=SSPI;persist security info=False;data source=" 
					+ pvsServer + ";initial catalog=" + pvsDatabase + ";";
				return sRet;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Delegates to Constants.ConnectString, passing this class's OleDb provider type along
		/// with the server, database and credentials.
		/// </summary>
		public string ConnectStringUP( string pvsServer, string pvsDatabase, string pvsUserID, string pvsPassword ) 
		{
			return Constants.ConnectString( this.ProviderType, pvsServer, pvsDatabase, pvsUserID, pvsPassword );
		}
		/// <summary>
		/// Asks the server for the last identity value of the table recorded by CursorOpen. A NULL
		/// result becomes 0 through SqlCmdI. In a property getter GetCurrentMethod().Name gives the
		/// accessor name, so errors read "Error in get_CurrentIdentity".
		/// </summary>
		public int CurrentIdentity 
		{
			get 
			{
				int iRet = 0;
				try 
				{
					// The table name is bracket-quoted first and then has single quotes doubled
					// for the string literal, e.g. "Order" becomes SELECT
					// IDENT_CURRENT('[Order]').
					string strSql = "SELECT IDENT_CURRENT('" + ToSqlName( _TableName ).Replace( "'", "''" ) + "')";
					iRet = SqlCmdI( strSql );
					return iRet;
				}
				catch( Exception ex ) 
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
			}
		}
		/// <summary>
		/// Runs CLOSE and then DEALLOCATE so the cursor name is freed and a later CursorOpen can
		/// declare it again. The name is inserted without quoting.
		/// </summary>
		public void CursorClose(string pvsCursorName)
		{
			try 
			{
				string strCursorName;

				// A null argument targets the cursor opened last by this instance.
				if ( pvsCursorName == null ) 
					strCursorName = _CursorName;
				else
					strCursorName = pvsCursorName;

				_Command.CommandText = "CLOSE " + strCursorName;
				_Command.ExecuteNonQuery();
				_Command.CommandText = "DEALLOCATE " + strCursorName;
				_Command.ExecuteNonQuery();
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Records the statement, counts its rows, then declares and opens a server-side scroll
		/// cursor over it. It returns whether the statement is treated as updatable, meaning it has
		/// no join or union.
		/// </summary>
		public bool CursorOpen(string pvsSelectStatement, string pvsCursorName) 
		{

			try 
			{
				// Each open resets the field collection, so values from an earlier cursor are not
				// carried over.
				_Fields		= new IDAL.CDAL_Fields();
				_SqlStatement = pvsSelectStatement;
				_SqlStatementUnOrdered = Constants.RemoveOrderBy( pvsSelectStatement );

				bool bUpdatable;

				// A join or union means no single base table, so the result is reported as not
				// updatable and _TableName is cleared for CurrentIdentity.
				if ( Constants.HasJoinOrUnion( pvsSelectStatement ) == true ) 
				{
					bUpdatable = false;
					_TableName = "";
				}
				else 
				{
					bUpdatable = true;
					_TableName = Constants.GetTableName( pvsSelectStatement );
				}

				// When no name is given, every such call uses the same "CURSOR_X" name, so a
				// second open without closing the first would declare a name that is already in
				// use.
				if ( pvsCursorName == null ) 
					_CursorName = "CURSOR_X";
				else
					_CursorName = pvsCursorName;

				// The count runs before the cursor exists and uses the text without ORDER BY,
				// since it is nested as derived table TBL. SqlCmdI also clears the command's
				// parameters before the DECLARE.
				string strSQL = "SELECT COUNT(*) FROM ( " + _SqlStatementUnOrdered + ") TBL";
				_RecordCount = SqlCmdI( strSQL );

				// The cursor itself is declared over the original statement, so its rows keep the
				// caller's ORDER BY.
				_Command.CommandText = "DECLARE " + _CursorName + " SCROLL CURSOR FOR " + pvsSelectStatement;
				_Command.ExecuteNonQuery();

				_Command.CommandText = "OPEN " + _CursorName;
				_Command.ExecuteNonQuery();

				return bUpdatable;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Unlike most methods here, failures come back as false plus a message in prsMessage
		/// rather than as an exception.
		/// </summary>
		public bool DatabaseCreate( string pvsDatabaseName, ref string prsMessage ) 
		{
			try 
			{
				// Bracket-quotes the name and doubles any ']', e.g. "a]b" gives CREATE DATABASE
				// [a]]b]. A null name gives empty brackets.
				string strSql = "CREATE DATABASE [" + ( pvsDatabaseName == null ? "" : pvsDatabaseName.Replace( "]", "]]" ) ) + "]";

				Execute( strSql );
    			
				return true;
			}
			catch( Exception ex ) 
			{
				prsMessage = "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message;
				return false;
			}
		}
		/// <summary>
		/// Same quoting as DatabaseCreate, but failures are thrown wrapped instead of returned as
		/// false.
		/// </summary>
		public bool DatabaseDelete( string pvsDatabaseName ) 
		{
			try 
			{
				string strSql = "DROP DATABASE [" + ( pvsDatabaseName == null ? "" : pvsDatabaseName.Replace( "]", "]]" ) ) + "]";

				Execute( strSql );
    			
				return true;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Counts rows in the sysdatabases catalog whose name matches. Any count above zero means
		/// the database exists.
		/// </summary>
		public bool DatabaseExists( string pvsDatabaseName ) 
		{
			try 
			{
				int iCnt = 0;

				// Single quotes in the name are doubled for the string literal, e.g. O'Hara
				// becomes 'O''Hara'.
				string strSql = "SELECT count(*) from [sysdatabases] WHERE name = '" + ( pvsDatabaseName == null ? "" : pvsDatabaseName.Replace( "'", "''" ) ) + "'";

				iCnt = SqlCmdI( strSql );

				if ( iCnt > 0 )
					return true;
				else
					return false;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		public bool DatabaseRename( string pvsOldDatabaseName, string pvsNewDatabaseName)
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}

		/// <summary>
		/// Fills a new DataSet from the query on the shared connection, inside the current
		/// transaction if one was begun.
		/// </summary>
		public System.Data.DataSet DataSetFill( string pvsSqlQuery )
		{
			System.Data.DataSet dsRet = new System.Data.DataSet();
			try 
			{
				System.Data.OleDb.OleDbDataAdapter oda = new OleDbDataAdapter( pvsSqlQuery, _Connection  );
				// _Transaction is null when no transaction was begun, which leaves the adapter's
				// command outside any transaction.
				oda.SelectCommand.Transaction = _Transaction;
				// AddWithKey together with FillSchema loads primary keys and column constraints
				// before the rows, so the tables carry keys.
				oda.MissingSchemaAction = MissingSchemaAction.AddWithKey;
				oda.FillSchema( dsRet, SchemaType.Mapped );
				oda.Fill( dsRet );

				return dsRet;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}


		/// <summary>
		/// Same steps as DataSetFill, but fills a single DataTable.
		/// </summary>
		public DataTable DataTableFill( string pvsSqlQuery )
		{
			System.Data.DataTable dtRet = new System.Data.DataTable();
			try 
			{
				System.Data.OleDb.OleDbDataAdapter oda = new OleDbDataAdapter( pvsSqlQuery, _Connection  );
				oda.SelectCommand.Transaction = _Transaction;
				oda.MissingSchemaAction = MissingSchemaAction.AddWithKey;
				
				oda.FillSchema( dtRet, SchemaType.Mapped );
				oda.Fill( dtRet );

				return dtRet;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Runs text that returns no result set. The affected-row count from ExecuteNonQuery is
		/// discarded, and existing command parameters are left in place.
		/// </summary>
		public void Execute( string pvsCommand )
		{
			try 
			{
				_Command.CommandType = CommandType.Text;
				_Command.CommandText = pvsCommand;
				//
				//  this method returns the number of rows effected but does not
				//  return a resultset.
				//
				_Command.ExecuteNonQuery();
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Delegates to Execute. A failure is wrapped twice, e.g. "Error in Execute( command,
		/// options ) : Error in Execute : ...".
		/// </summary>
		public void Execute( string pvsCommand, int pveOptions ) 
		{ 
			try 
			{
				Execute( pvsCommand ); 
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in Execute( command, options ) : " + ex.Message );
			}
		}

		/// <summary>
		/// Runs parameterised text through the shared command. The parameter count comes from the
		/// names array, so the values array must be at least as long. Text commands bind OleDb
		/// parameters by position to the '?' markers, so array order must match marker order.
		/// </summary>
		public void ExecuteWP( string pvsCommand, ref string[] prsParameterNamesV, ref object[] proParameterValuesV )
		{
			DAL.CDbTrace gDbTrace	= new DAL.CDbTrace( @"C:\dbtrace.txt" );
			try 
			{
				_Command.CommandType = CommandType.Text;
				_Command.CommandText = pvsCommand;

				// Parameters from any earlier call are removed before the new set is added.
				_Command.Parameters.Clear();

				for( int i = 0; i < prsParameterNamesV.GetLength( 0 ); i++ )
				{
					OleDbParameter oParam = new OleDbParameter( prsParameterNamesV[i], proParameterValuesV[i] );
					_Command.Parameters.Add( oParam );
				}

				_Command.ExecuteNonQuery();
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Executes a SQL SELECT statement in the Current database using the connection
		/// of this DAL class, and returns the result as a DataTable.
		/// </summary>
		/// <param name="pvsSqlCommand">
		/// The SELECT Statement to execute.
		/// </param>
		/// <returns>
		/// A DataTable containing the result.
		/// </returns>
		public DataTable ExecuteFetch( string pvsSqlCommand ) 
		{
			try 
			{
				// Reads only the first row of the query into a new DataTable whose columns mirror
				// the reader's names and types.
				DataTable dtRet = new DataTable();

				_Command.CommandType	= CommandType.Text;
				_Command.CommandText	= pvsSqlCommand;
				_DataReader				= _Command.ExecuteReader();

				// The schema table is read before Read is called. Its row ix describes result
				// column ix.
				DataTable dtMetaData	= _DataReader.GetSchemaTable();

				// An empty result returns a DataTable with no columns at all, not an empty table
				// that has the query's columns.
				if ( _DataReader.Read() == false ) 
				{
					_DataReader.Close();
					return dtRet;
				}

				int ix = 0;
				for ( ; ix < _DataReader.FieldCount; ix++ ) 
				{
					string strName		= _DataReader.GetName( ix );
					System.Type type	= _DataReader.GetFieldType( ix );
					DataColumn dc		= new DataColumn( strName, type );

					// The code takes schema-table item positions 18, 13 and 22 as the
					// auto-increment, allow-null and read-only flags. A DBNull at any of these
					// positions fails the bool cast, and the method throws.
					if ( (bool)dtMetaData.Rows[ ix ].ItemArray[ 18 ] == true ) 
						dc.AutoIncrement = true;

					dc.AllowDBNull = (bool)dtMetaData.Rows[ ix ].ItemArray[ 13 ];
					dc.ReadOnly = (bool)dtMetaData.Rows[ ix ].ItemArray[ 22 ];

					dtRet.Columns.Add( dc );
				}

				// Only one row is copied. Closing the reader discards any further rows.
				DataRow row = dtRet.NewRow();

				for ( ix = 0; ix < _DataReader.FieldCount; ix++ ) 
				{
					row[ ix ] = _DataReader.GetValue( ix );
				}
				dtRet.Rows.Add( row );

				_DataReader.Close();
				return dtRet;
			}
			catch( Exception ex ) 
			{
				// On failure the shared reader is closed if it is still open, so it is not left
				// open behind the wrapped exception.
				if ( _DataReader != null && _DataReader.IsClosed == false )
					_DataReader.Close();
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Calls a stored procedure with positional parameters and returns the affected-row count
		/// from ExecuteNonQuery as text, e.g. "3".
		/// </summary>
		public string ExecuteSP(string pvsStoredProcedureName, ref string[] prsParameterNamesV, ref  object[] proParameterValuesV)
		{
			DAL.CDbTrace dtrace = new DAL.CDbTrace( @"C:\dbtrace.txt" );
			int i;
			string strRet = "";

			try 
			{
				_Command.CommandType = CommandType.StoredProcedure;
				_Command.CommandText = pvsStoredProcedureName;

				_Command.Parameters.Clear();

				// GetUpperBound(0) + 1 equals the length of a one-dimensional array, so each name
				// gets a parameter. The values array must be at least as long.
				for ( i = 0; i < prsParameterNamesV.GetUpperBound(0) + 1; i++ )
				{
					OleDbParameter oParam = new OleDbParameter( prsParameterNamesV[i], proParameterValuesV[i] );
					_Command.Parameters.Add( oParam );
				}

				strRet = _Command.ExecuteNonQuery().ToString();
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			
			return strRet;
		}

		/// <summary>
		/// Lists every index via ListIndexes and turns the rows into a VBA collection with
		/// DALLib.BuildTableIndexes.
		/// </summary>
		public VBA.Collection Indexes()
		{
			try 
			{
				VBA.Collection cRet;

				DataTable dt = ListIndexes();

				cRet = DAL.DALLib.BuildTableIndexes( dt );

				return cRet;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// As Indexes, but only for the indexes of the named table.
		/// </summary>
		public VBA.Collection IndexesOf(string pvsTableName)
		{
			try 
			{
				VBA.Collection cRet;

				DataTable dt = ListIndexes( pvsTableName );

				cRet = DAL.DALLib.BuildTableIndexes( dt );

				return cRet;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		public string[] IndexColumns( string pvsTableName, string pvsIndexName )
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}
		public bool IndexCreate( string pvsTableName, string pvsIndexName, bool pvbIsUnique, ref string[] pvsColumnNames, ref bool[] pvbDescendingFlags )
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}
		public bool IndexDelete( string pvsTableName, string pvsIndexName )
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}
		public bool IndexRename( string pvsTableName, string pvsOldIndexName, string pvsNewIndexName )
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}
		public void Insert( string pvsTableName
			, ref string[] prsColumnNames
			, ref object[] proColumnValues )
		{
			int i;
			StringBuilder sbSQL	= new StringBuilder( "INSERT INTO " + ToSqlName( pvsTableName ) + " ( " );
			// Parameter names are numbered from 1 in column order. Binding is still by position,
			// so the names only label the parameters.
			string[] strParameterNamesV = new string[ prsColumnNames.Length ];

			// The loops run over the values array, so prsColumnNames needs at least as many
			// entries as proColumnValues.
			for ( i = 0; i < proColumnValues.Length; i++ ) 
			{
				if ( i == 0 ) 
				{
					sbSQL.Append( ToSqlName( prsColumnNames[ i ] ) );
				}
				else  
				{
					sbSQL.Append( "," + ToSqlName( prsColumnNames[ i ] ) );
				}

				strParameterNamesV[ i ] = "@param" + ( i + 1 ).ToString().Trim();
			}
			sbSQL.Append( ") VALUES ( " );

			for ( i = 0; i < proColumnValues.Length; i++ ) 
			{
				if ( i == 0 )
				{
					sbSQL.Append( "?" );
				}
				else
				{
					sbSQL.Append( ",?" );
				}
			}

			sbSQL.Append( " )" );
		    	
			// The values array is passed by reference straight through as the parameter values.
			this.ExecuteWP( sbSQL.ToString(), ref strParameterNamesV, ref proColumnValues );
		}

		/// <summary>
		/// Returns column names of a table in their declared order, read from the syscolumns and
		/// sysobjects catalogs. It first switches the shared connection to the given database, and
		/// the connection stays there after return.
		/// </summary>
		public string[] ListColumnNames( string pvsSchemaName, string pvsTableName)
		{
			ArrayList array = new ArrayList();
			string[] strTablesV = new string[ 0 ];
			int i = 0;

			try
			{
				_Connection.ChangeDatabase( pvsSchemaName );

				try 
				{
					// The table name is quoted as a string literal with single quotes doubled.
					// Rows whose name is NULL are skipped. Each nested catch adds its own prefix,
					// so one error can carry up to four "Error in ListColumnNames" prefixes.
					string strSql = "select c.name from syscolumns c inner join sysobjects t on t.id = c.id where t.name = '" + ( pvsTableName == null ? "" : pvsTableName.Replace( "'", "''" ) ) + "' order by c.colorder";

					_Command.CommandType	= CommandType.Text;
					_Command.CommandText	= strSql;
					try 
					{
						_DataReader = _Command.ExecuteReader();
						try 
						{
							try 
							{
								while( _DataReader.Read() == true )
								{
									if ( _DataReader.IsDBNull( 0 ) == false ) 
										array.Add( _DataReader.GetString( 0 ) );
								}
							}
							catch( Exception ex ) 
							{
								throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
							}
						}
						finally 
						{
							_DataReader.Close();
						}
					}
					catch( Exception ex ) 
					{
						throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
					}
				}
				catch( Exception ex ) 
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			// No rows yield a zero-length array, never null.
			if ( array.Count > 0 ) 
			{
				strTablesV = new string[ array.Count ];

				for ( i = 0; i < array.Count; i++ )
					strTablesV[ i ] = array[ i ].ToString();
			}

			return strTablesV;

		}

		/// <summary>
		/// Same as ColumnsOf with no table restriction, so columns of every table the provider
		/// reports are listed.
		/// </summary>
		public DataTable ListColumns()
		{
			DataTable dtOleDb = new DataTable();
			DataTable dtSql = new DataTable();
    		
			try
			{
				dtOleDb = _Connection.GetOleDbSchemaTable( OleDbSchemaGuid.Columns, new object[] { null, null, null, null } );
				dtSql = OleToSqlColumn( dtOleDb );
				return dtSql;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Reshapes an OleDb Columns schema table into nine fixed columns by item position. An
		/// input with no rows returns a table with no columns.
		/// </summary>
		public DataTable OleToSqlColumn( DataTable pvoOleSchemaTable )
		{
			DataColumn dc;
			DataTable dtNew = new DataTable();
			DataRow dr;

			try 
			{
				if ( pvoOleSchemaTable.Rows.Count > 0 ) 
				{
					dc = new DataColumn( "TableName", pvoOleSchemaTable.Columns[ 2 ].DataType );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "ColumnName", pvoOleSchemaTable.Columns[ 3 ].DataType );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "Type", System.Type.GetType( "System.Int32" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "Length", System.Type.GetType( "System.Int32" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "Scale", System.Type.GetType( "System.Int32" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "Status", System.Type.GetType( "System.Int32" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "IsNullable", System.Type.GetType( "System.Int32" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "Default", System.Type.GetType( "System.String" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "Ordinal", System.Type.GetType( "System.Int32" ) );
					dtNew.Columns.Add( dc );

					foreach( DataRow drOrig in pvoOleSchemaTable.Rows ) 
					{
						//
						// This function assumes straight one-to-one mappings between
						// .NET OleDb and MICROSOFT DAO data types.
						//
						dr = dtNew.NewRow();

						dr[ 0 ] = drOrig[2];
						dr[ 1 ] = drOrig[ 3 ];
						dr[ 2 ] = drOrig[ 11 ];
						// When the type code at position 11 is 231, the length at position 13 is
						// halved, e.g. 100 becomes 50. Other types keep the length as reported.
						// Both values must be boxed ints for the casts.
						if ( (int)drOrig[ 11 ] == 231 ) 
							dr[ 3 ] = ( (int)drOrig[ 13 ] / 2 );
						else
							dr[ 3 ] = drOrig[ 13 ];
						dr[ 4 ] = drOrig[ 16 ];
						// Status is always 0 in this mapping.
						dr[ 5 ] = 0;
						// The bool at position 10 becomes 1 or 0 in the Int32 IsNullable column.
						if ( (bool)drOrig[ 10 ] == true ) 
							dr[ 6 ] = 1;
						else
							dr[ 6 ] = 0;
						// Default comes from position 8 and Ordinal from position 6.
						dr[ 7 ] = drOrig[ 8 ];
						dr[ 8 ] = drOrig[ 6 ];
    		
						dtNew.Rows.Add( dr );
					}
				}

				return dtNew;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Passes five null restrictions to the Indexes schema, so indexes of every table are
		/// returned, then reshapes them with OleToSqlIndex.
		/// </summary>
		public DataTable ListIndexes()
		{
			DataTable dt = new DataTable();
			DataTable dtOD;
			
			try 
			{
				dtOD = _Connection.GetOleDbSchemaTable( OleDbSchemaGuid.Indexes, new object[] { null, null, null, null, null } );
				dt = OleToSqlIndex( dtOD );
				return dt;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		public DataTable ListIndexes( string pvsTableName )
		{
			DataTable dt, dtOleDb;
			
			try 
			{
				dt = new DataTable();
				dtOleDb = new DataTable();
				// Here the table name goes in the fifth restriction slot of the Indexes schema,
				// unlike the third slot used for Columns.
				dtOleDb = _Connection.GetOleDbSchemaTable( OleDbSchemaGuid.Indexes, new object[] { null, null, null, null, pvsTableName } );
				dt = OleToSqlIndex( dtOleDb );
				return dt;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Reshapes an OleDb Indexes schema table into TableName, IndexName, IndexAttributes and
		/// ColumnName. Each input row gives one output row, so an index spread over several rows
		/// appears once per row. An input with no rows returns a table with no columns.
		/// </summary>
		private DataTable OleToSqlIndex( DataTable pvoOleSchemaTable )
		{
			int ix;
			DataColumn dc;
			DataTable dtNew = new DataTable();
			DataRow dr;

			try 
			{
				if ( pvoOleSchemaTable.Rows.Count > 0 ) 
				{
					dc = new DataColumn( "TableName", pvoOleSchemaTable.Columns[ 2 ].DataType );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "IndexName", pvoOleSchemaTable.Columns[ 5 ].DataType );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "IndexAttributes", System.Type.GetType( "System.Int32" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "ColumnName", pvoOleSchemaTable.Columns[ 17 ].DataType );
					dtNew.Columns.Add( dc );

					foreach( DataRow drOrig in pvoOleSchemaTable.Rows ) 
					{
						dr = dtNew.NewRow();

						dr[ 0 ] = drOrig[2];
						dr[ 1 ] = drOrig[ 5 ];

						// The attribute mask starts at zero and gains one flag per condition, so a
						// row that meets both checks gets dbUnique | dbDescending.
						ix = 0;
						
						// DAO v4 is a bit mask
						if ( (bool)drOrig[ 7 ] == true )
							ix |= (int)DAL.Constants.DaoIndexFieldsAttribute.dbUnique;

						// The descending flag is set only when the value at position 20 is present
						// and converts to 2. A DBNull there leaves the flag clear.
						if ( drOrig[ 20 ] != DBNull.Value && Convert.ToInt32( drOrig[ 20 ] ) == 2 ) 
							ix |= (int)DAL.Constants.DaoIndexFieldsAttribute.dbDescending; 

						dr[ 2 ] = ix;
						dr[ 3 ] = drOrig[17];

						dtNew.Rows.Add( dr );
					}
				}

				return dtNew;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Lists every foreign key the provider reports and reshapes the rows with
		/// OleToSqlRelation.
		/// </summary>
		public DataTable ListRelations()
		{
			DataTable dt = new DataTable();
			DataTable dtOD;
    		
			try 
			{
				dtOD = _Connection.GetOleDbSchemaTable( OleDbSchemaGuid.Foreign_Keys, new object[] { null, null, null, null } );
				dt = OleToSqlRelation( dtOD );
				return dt;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
    	
		}

		/// <summary>
		/// Copies five Foreign_Keys schema positions into string columns: the key name (16), the
		/// foreign-key table and column (8, 9) and the primary-key table and column (2, 3). An
		/// input with no rows returns a table with no columns.
		/// </summary>
		private DataTable OleToSqlRelation( DataTable pvoOleSchemaTable )
		{
			DataColumn dc;
			DataTable dtNew = new DataTable();
			DataRow dr;

			try 
			{
				if ( pvoOleSchemaTable.Rows.Count > 0 ) 
				{
					dc = new DataColumn( "ForeignKey", System.Type.GetType( "System.String" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "FKTable", System.Type.GetType( "System.String" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "FKColumnName", System.Type.GetType( "System.String" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "PKTable", System.Type.GetType( "System.String" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "PKColumnName", System.Type.GetType( "System.String" ) );
					dtNew.Columns.Add( dc );

					foreach( DataRow drOrig in pvoOleSchemaTable.Rows ) 
					{
						dr = dtNew.NewRow();

						dr[ 0 ] = drOrig[16];
						dr[ 1 ] = drOrig[8];
						dr[ 2 ] = drOrig[9];
						dr[ 3 ] = drOrig[2];
						dr[ 4 ] = drOrig[3];

						dtNew.Rows.Add( dr );
					}
				}

				return dtNew;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Names from position 2 of each Tables schema row restricted to type "TABLE". An empty
		/// result returns a zero-length array.
		/// </summary>
		public string[] Tables()
		{
			ArrayList array = new ArrayList();
			string[] strTablesV = new string[ 0 ];
			int i = 0;

			try
			{
				DataTable dt = _Connection.GetOleDbSchemaTable( OleDbSchemaGuid.Tables, 
					new object[] { null, null, null, "TABLE" } );

				foreach ( DataRow dr in dt.Rows )
				{
					array.Add( dr.ItemArray[ 2 ].ToString() );
				}
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}

			if ( array.Count > 0 ) 
			{
				strTablesV = new string[ array.Count ];

				for ( i = 0; i < array.Count; i++ )
					strTablesV[ i ] = array[ i ].ToString();
			}

			return strTablesV;
		}
		/// <summary>
		/// Throws NotImplementedException with a fixed text instead of the reflected method name.
		/// </summary>
		public bool TableCreate( string pvsTableName )
		{
			throw new NotImplementedException( "TableCreate()" );
		}
		public bool TableDelete( string pvsTableName )
		{
			throw new NotImplementedException( "TableDelete()" );
		}
		public bool TableExists( string pvsTableName )
		{
			throw new NotImplementedException( "TableExists()" );
		}
		public bool TableRename( string pvsOldTableName, string pvsNewTableName)
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}
		public short TableColumnDaoDataType( string pvsTableName, string pvsColumnName)
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}
		public bool TableIndexColumnIsDescending( string pvsTableName, string pvsIndexName, string pvsColumnName)
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}
		/// <summary>
		/// As Tables, but the schema name goes in the second restriction slot, so only tables in
		/// that schema are listed.
		/// </summary>
		public string[] ListTables( string pvsSchemaName )
		{
			ArrayList array = new ArrayList();
			string[] strTablesV = new string[ 0 ];
			int i = 0;

			try
			{
				DataTable dt = _Connection.GetOleDbSchemaTable( OleDbSchemaGuid.Tables, 
					new object[] { null, pvsSchemaName, null, "TABLE" } );

				foreach ( DataRow dr in dt.Rows )
				{
					array.Add( dr.ItemArray[ 2 ].ToString() );
				}
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}

			if ( array.Count > 0 ) 
			{
				strTablesV = new string[ array.Count ];

				for ( i = 0; i < array.Count; i++ )
					strTablesV[ i ] = array[ i ].ToString();
			}

			return strTablesV;
		}

		/// <summary>
		/// Maps Tables schema rows to a name from position 2 and an Int64 id from position 6. An
		/// input with no rows returns a table with no columns.
		/// </summary>
		private DataTable OleToSqlTable( DataTable pvoOleSchemaTable )
		{
			DataColumn dc;
			DataTable dtNew = new DataTable();
			DataRow dr;

			try 
			{
				if ( pvoOleSchemaTable.Rows.Count > 0 ) 
				{
					dc = new DataColumn( "name", System.Type.GetType( "System.String" ) );
					dtNew.Columns.Add( dc );
					dc = new DataColumn( "id", System.Type.GetType( "System.Int64" ) );
					dtNew.Columns.Add( dc );

					foreach( DataRow drOrig in pvoOleSchemaTable.Rows ) 
					{
						dr = dtNew.NewRow();

						dr[ 0 ] = drOrig[ 2 ];
						dr[ 1 ] = drOrig[ 6 ];

						dtNew.Rows.Add( dr );
					}
				}

				return dtNew;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}

		}
		/// <summary>
		/// As ListTables, but each name is wrapped in a CFlexListEntry whose Data is always 0.
		/// </summary>
		public ArrayList ListTablesFX( string pvsSchemaName )
		{
			ArrayList array = new ArrayList();

			try
			{
				DataTable dt = _Connection.GetOleDbSchemaTable( OleDbSchemaGuid.Tables, 
					new object[] { null, pvsSchemaName, null, "TABLE" } );

				try 
				{
					foreach ( DataRow dr in dt.Rows )
					{
						DAL.CFlexListEntry oEntry = new DAL.CFlexListEntry();
						oEntry.Label = dr.ItemArray[2].ToString();
						oEntry.Data = 0;
						array.Add( oEntry );
					}
				}
				catch( Exception ex1 )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex1.Message );
				}
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}

			return array;
		}
		/// <summary>
		/// Same restriction layout as ListTables with type "VIEW", returned as an ArrayList of
		/// names.
		/// </summary>
		public ArrayList ListViews( string pvsSchemaName )
		{
			ArrayList array = new ArrayList();

			try
			{
				DataTable dt = _Connection.GetOleDbSchemaTable( OleDbSchemaGuid.Tables, 
					new object[] { null, pvsSchemaName, null, "VIEW" } );

				try 
				{
					foreach ( DataRow dr in dt.Rows )
					{
						array.Add( dr.ItemArray[ 2 ].ToString() );
					}
				}
				catch( Exception ex )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}

				return array;
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Opens the shared connection and then creates a new command bound to it. Any earlier
		/// command, with its parameters and transaction binding, is replaced.
		/// </summary>
		public bool Open() 
		{
			try 
			{
				// The state is set to Connecting first. If the open throws, it stays Connecting
				// rather than returning to Closed.
				_State			= Constants.DALConnectionState.Connecting;
				_Connection.Open();
				_Command		= new System.Data.OleDb.OleDbCommand();
				_Command.Connection		= _Connection;
				_State			= Constants.DALConnectionState.Open;

				return true;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Fixed at OleDb. ConnectStringUP passes this to Constants.ConnectString.
		/// </summary>
		public Constants.ProviderTypes ProviderType
		{
			get 
			{
				return Constants.ProviderTypes.OleDb;
			}
		}
		/// <summary>
		/// Reflects the last CursorOpen and is 0 before any cursor has been opened.
		/// </summary>
		public int RecordCount 
		{
			get 
			{
				return _RecordCount;
			}
		}
		public VBA.Collection Relations 
		{
			get 
			{ 
				VBCF.CollectionFactory    factory	= new VBACollectionFactory.CollectionFactoryClass();
				IDAL.CDAL_Relation		  dao		= new GI.IDAL.CDAL_Relation();
				VBA.Collection			  vbc		= factory.NewVBACollection();
	
				DataTable dt = this.ListRelations();

				// The collection returned is the one built by DALLib.BuildRelations from the
				// ListRelations rows.
				vbc = DAL.DALLib.BuildRelations( dt );				

				return vbc;
			}
		}
		/// <summary>
		/// Turns the ListRelations rows into CDAL_Relation objects, grouping consecutive rows that
		/// share a key name. E.g. rows FK_A(c1), FK_A(c2), FK_B(c3) give FK_A with two fields and
		/// FK_B with one. Rows of one key must be adjacent, or the key is split.
		/// </summary>
		public IDAL.CDAL_Relations RelationsDAO 
		{ 
			get 
			{ 
				IDAL.CDAL_Relations			relations		= new IDAL.CDAL_Relations();
				IDAL.CDAL_Relation		  relation		= new IDAL.CDAL_Relation();
	
				try 
				{
					string strName = "";
					object oTemp1, oTemp2, oMissing = Missing.Value;
					IDAL.CDAL_Field oTempField;

					DataTable dt = this.ListRelations();

					if ( dt.Rows.Count > 0 ) 
					{
						foreach ( DataRow dr in dt.Rows ) 
						{ 
							// A change of key name closes the current group. The finished relation
							// is appended only once a name has been seen.
							if ( dr.ItemArray[ 0 ].ToString() != strName ) 
							{
								if ( strName != "" ) 
								{
									relations.Append( relation );
								}
								strName					= dr.ItemArray[ 0 ].ToString();
								relation				= new IDAL.CDAL_Relation( strName );
								relation.Table			= dr.ItemArray[ 3 ].ToString();
								relation.ForeignTable	= dr.ItemArray[ 1 ].ToString();

								oTempField = new IDAL.CDAL_Field( dr.ItemArray[ 2 ].ToString(), dr.ItemArray[ 4 ].ToString() );
								oTemp1 = oTempField;
								oTemp2 = oTempField.Name;

								// Each field is added with its own name as the collection key, so
								// the same column twice in one key makes the VBA collection raise
								// a duplicate-key error.
								relation.Fields.Add( ref oTemp1
									, ref oTemp2
									, ref oMissing
									, ref oMissing );
							}
							else 
							{
								oTempField = new IDAL.CDAL_Field( dr.ItemArray[ 2 ].ToString(), dr.ItemArray[ 4 ].ToString() );
								oTemp1 = oTempField;
								oTemp2 = oTempField.Name;

								relation.Fields.Add( ref oTemp1
									, ref oTemp2
									, ref oMissing
									, ref oMissing );
							}
						}
						// The loop appends a relation only when the name changes, so the last
						// group is appended here after the loop.
						relations.Append( relation );
					}
					return relations;
				}
				catch( Exception ex )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
			}
		}

		public bool RelationAdd( string pvsTableName, string pvsRelationName, ref string[] pvsTableFieldNames
			, string pvsForeignTableName, ref string[] pvsForeignFieldNames )
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}
		public bool RelationDelete( string pvsTableName, string pvsRelationName)
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}
		public bool RelationRename( string pvsOldRelationName, string pvsNewRelationName)
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}
		/// <summary>
		/// Rolls back whatever _Transaction holds. As with CommitTrans, BeginTrans must have run on
		/// the open connection first.
		/// </summary>
		public void Rollback()
		{
			try 
			{
				if ( _State == Constants.DALConnectionState.Open ) 
				{
					_Transaction.Rollback();
				}
				else
					throw new Exception( "Connection not Open." );
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		public string[] Schemas 
		{
			get 
			{				
				DataTable dtOleDb;
				int ix = 0;
				ArrayList aryList = new ArrayList();
				string[] strSchemasV = new string[0];

				try 
				{
					// Three null restrictions request every schema the provider reports.
					dtOleDb = _Connection.GetOleDbSchemaTable( OleDbSchemaGuid.Schemata, new object[] { null, null, null } );

					foreach( DataRow dr in dtOleDb.Rows ) 
					{
						aryList.Add( dr.ItemArray[1].ToString() );
					}

					if ( dtOleDb.Rows.Count > 0 ) 
					{
						strSchemasV = new string[ dtOleDb.Rows.Count ];

						for ( ix = 0; ix < dtOleDb.Rows.Count; ix++ ) 
						{
							// The returned array holds position 0 of each Schemata row, in row
							// order. No rows give a zero-length array.
							strSchemasV[ix] = dtOleDb.Rows[ix].ItemArray[0].ToString();
						}
					}
				}
				catch( Exception ex )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				return strSchemasV;
			}
		}
		/// <summary>
		/// Sets an extended property at level 0 only, by passing nulls for the level-1 and level-2
		/// arguments.
		/// </summary>
		public void SetExtendedProperty(string pvsName, string pvsValue, string pvsLevel0type, string pvsLevel0name)
		{
			try 
			{
				SetExtendedProperty2( pvsName, pvsValue, pvsLevel0type, pvsLevel0name, null, null, null, null );
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Adds level-1 type and name while leaving level 2 null.
		/// </summary>
		public void SetExtendedProperty1(string pvsName, string pvsValue, string pvsLevel0type, string pvsLevel0name, string pvsLevel1type, string pvsLevel1name)
		{
			try 
			{
				SetExtendedProperty2( pvsName, pvsValue, pvsLevel0type, pvsLevel0name, pvsLevel1type, pvsLevel1name, null, null );
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Builds paired name and value arrays and calls sys.sp_addextendedproperty through
		/// ExecuteSP.
		/// </summary>
		public void SetExtendedProperty2(string pvsName, string pvsValue, string pvsLevel0type, string pvsLevel0name, string pvsLevel1type, string pvsLevel1name, string pvsLevel2type, string pvsLevel2name) 
		{ 
			string[] strTablesV = new string[ 0 ];
			object[] varParametersV = new object[ 0 ];

			try 
			{ 
				// Array size follows which levels are present: 4 for level 0 only, 6 with level 1,
				// 8 with level 2. E.g. level1type "TABLE" with level2type null gives 6 entries.
				// Level-2 values are ignored whenever level1type is null.
				if ( pvsLevel1type == null ) 
				{
					strTablesV		= new string[ 4 ];
					varParametersV	= new string[ 4 ];
				}
				else
				{
					if ( pvsLevel2type == null ) 
					{
						strTablesV		= new string[ 6 ];
						varParametersV	= new string[ 6 ];
					}
					else 
					{
						strTablesV		= new string[ 8 ];
						varParametersV	= new string[ 8 ];
					}
				}

				strTablesV[0] = "@name";
				varParametersV[0] = pvsName;
				strTablesV[1] = "@value";
				varParametersV[1] = pvsValue;
				strTablesV[2] = "@level0type";
				varParametersV[2] = pvsLevel0type;
				strTablesV[3] = "@level0name";
				varParametersV[3] = pvsLevel0name;
						
				// The slots are filled in the same order the sizes were chosen, so no slot is left
				// unset.
				if ( pvsLevel1type != null ) 
				{
					strTablesV[4] = "@level1type";
					varParametersV[4] = pvsLevel1type;
					strTablesV[5] = "@level1name";
					varParametersV[5] = pvsLevel1name;

					if ( pvsLevel2type != null ) 
					{
						strTablesV[6] = "@level2type";
						varParametersV[6] = pvsLevel2type;
						strTablesV[7] = "@level2name";
						varParametersV[7] = pvsLevel2name;
					}
				} 

				ExecuteSP( "[sys].[sp_addextendedproperty]", ref strTablesV, ref varParametersV );
			} 
			catch( Exception ex ) 
			{ 
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message ); 
			} 
		}

		/// <summary>
		/// Runs text and returns the first column of the first row as an int. Null (no rows) or
		/// DBNull give 0. Other values go through ToString and Convert.ToInt32, so "12" gives 12
		/// but a decimal such as 12.5 fails to parse and throws.
		/// </summary>
		public int SqlCmdI( string pvsCommand )
		{
			int iRet = 0;
			object objCmd = new object();

			try 
			{
				_Command.CommandType = CommandType.Text;
				_Command.CommandText = pvsCommand;
				// Clearing parameters keeps anything left by ExecuteWP or ExecuteSP from being
				// sent with this plain text.
				_Command.Parameters.Clear();

				objCmd = _Command.ExecuteScalar();

				if ( Object.Equals( objCmd, null ) || objCmd is System.DBNull ) 
					iRet = 0;
				else 
					iRet = Convert.ToInt32( objCmd.ToString() );

				return iRet;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Collects the first column of every row with GetInt32, so the column must be a 32-bit
		/// integer and never NULL. A failure inside the read loop carries the "Error in SqlCmdIV"
		/// prefix twice.
		/// </summary>
		public int[] SqlCmdIV( string pvsCommand )
		{
			ArrayList array = new ArrayList();

			try 
			{
				_Command.CommandType = CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();

				_DataReader = _Command.ExecuteReader();

				try 
				{
					while( _DataReader.Read() == true )
					{
						array.Add( _DataReader.GetInt32( 0 ) );
					}
				}
				catch( Exception ex ) 
				{
					throw new Exception( "Error in SqlCmdIV : " + ex.Message );
				}
				finally 
				{
					_DataReader.Close();
				}

				int[] iRet = new int[ array.Count ];
				for( int ix = 0; ix < array.Count; ix++ )
				{
					iRet[ ix ] = (int)array[ ix ];
				}
				return iRet;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in SqlCmdIV : " + ex.Message );
			}
		}

		/// <summary>
		/// Returns the first column of the first row as a decimal. DBNull gives 0.
		/// </summary>
		public decimal SqlCmdN( string pvsCommand ) 
		{
			decimal decRet = new Decimal(0);
			object objCmd = new object();

			try 
			{
				_Command.CommandType = CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();

				objCmd = _Command.ExecuteScalar();

				if ( objCmd is System.DBNull )
					decRet = new Decimal(0);
				else {
					if ( objCmd is decimal )
						decRet = (decimal)objCmd;

					// Only decimal and the listed numeric types set the result. A null result, or
					// any other type such as a string, leaves it at 0.
					if ( objCmd is int || objCmd is long || objCmd is short || objCmd is double || objCmd is float || objCmd is byte )
						decRet = Convert.ToDecimal( objCmd );
				}
				return decRet;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Returns the first column of the first row as text, or null when the query returns no
		/// row.
		/// </summary>
		public string SqlCmdS( string pvsCommand )
		{
			object objCmd = new object();
			string strRet = null;

			try 
			{
				_Command.CommandType = CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();

				objCmd = _Command.ExecuteScalar();
				// Only a null result maps to null here. A DBNull value goes through ToString like
				// any other value.
				if ( objCmd == null ) 
					strRet = null;
				else
					strRet = objCmd.ToString();

				return strRet;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Returns the first column of the first row as a DateTime, or the default DateTime when
		/// there is no row. A DBNull value is passed to Convert.ToDateTime, which throws, and the
		/// method rethrows it wrapped.
		/// </summary>
		public DateTime SqlCmdDT( string pvsCommand )
		{
			object objCmd = new object();
			DateTime dtRet;
			dtRet = new DateTime();

			try 
			{
				_Command.CommandType = CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();

				objCmd = _Command.ExecuteScalar();

				if ( objCmd == null ) 
					dtRet = new DateTime();
				else 
					dtRet = Convert.ToDateTime( objCmd );

				return dtRet;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Collects the first column of every row with GetString, so the column must be a string
		/// type and never NULL.
		/// </summary>
		public ArrayList SqlCmdA( string pvsCommand )
		{
			ArrayList array = new ArrayList();

			try 
			{
				_Command.CommandType = CommandType.Text;
				_Command.CommandText = pvsCommand;
				_Command.Parameters.Clear();

				_DataReader = _Command.ExecuteReader();

				try 
				{
					while( _DataReader.Read() == true )
					{
						array.Add( _DataReader.GetString( 0 ) );
					}
				}
				catch( Exception ex ) 
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally 
				{
					_DataReader.Close();
				}

				return array;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Opens a separate connection from the given string, lists position 1 of each Schemata row
		/// and closes the connection in finally. The shared connection is not touched.
		/// </summary>
		public string[] ListSchemas( string pvsConnectionString ) 
		{
			ArrayList array = new ArrayList();
			string[] strSchemasV = new string[ 0 ];
			int i = 0;

			try
			{
				System.Data.OleDb.OleDbConnection cn = new OleDbConnection( pvsConnectionString );
				cn.Open();
				try 
				{
					DataTable dtOleDb = cn.GetOleDbSchemaTable( OleDbSchemaGuid.Schemata, new object[] { null, null, null } );

					try 
					{
						foreach( DataRow dr in dtOleDb.Rows ) 
						{
							array.Add( dr.ItemArray[1].ToString() );
						}
					}
					catch( Exception ex1 )
					{
						throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex1.Message );
					}
				}
				catch( Exception ex )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally 
				{
					cn.Close();
				}
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}

			if ( array.Count > 0 ) 
			{
				strSchemasV = new string[ array.Count ];

				for ( i = 0; i < array.Count; i++ )
					strSchemasV[ i ] = array[ i ].ToString();
			}

			return strSchemasV;
		}

		/// <summary>
		/// Fills a Windows Forms tree from a separate connection. Under tn it adds a node named
		/// after the data source, with tn's Tag copied, then a "Tables" node, one node per table
		/// and under each table one node per column.
		/// </summary>
		public void TreeTables( string pvsConnectString, string pvsUserName, TreeNode tn ) 
		{
			string strTableName = null;
    		
			TreeNode tnParent = null, tnTables = null, tnChild = null;

			try  
			{
				System.Data.OleDb.OleDbConnection cn = new System.Data.OleDb.OleDbConnection();
				cn.ConnectionString = pvsConnectString;
				cn.Open();
				
				DataTable dtOleDb = cn.GetOleDbSchemaTable( OleDbSchemaGuid.Tables, new object[] { null, null, null, "TABLE" } );

				try 
				{
					tnParent	= new TreeNode( cn.DataSource );
					tnParent.Tag = tn.Tag;
					tn.Nodes.Add( tnParent );

					tnTables	= new TreeNode( "Tables" );
					tnParent.Nodes.Add( tnTables );

					foreach( DataRow dr in dtOleDb.Rows ) 
					{
						strTableName = dr.ItemArray[2].ToString();
						tnChild = new TreeNode( strTableName );
						tnTables.Nodes.Add( tnChild );
						// Column nodes come from the private ListColumns overload, which reuses
						// this open connection before the finally block closes it.
						ListColumns( cn, strTableName, tnChild );
					}
				}
				catch( Exception ex1 )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex1.Message );
				}
				finally 
				{
					cn.Close();
				}
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Connection-string version of ListTablesFX. It opens its own connection, lists every
		/// "TABLE" row as a CFlexListEntry with Data 0, and closes the connection in finally.
		/// </summary>
		public ArrayList ListTablesFX( string pvsConnectionString, string pvsUserName )
		{
			ArrayList array = new ArrayList();

			try
			{
				System.Data.OleDb.OleDbConnection cn = new OleDbConnection( pvsConnectionString );
				cn.Open();
				try 
				{
					DataTable dtOleDb = cn.GetOleDbSchemaTable( OleDbSchemaGuid.Tables, 
						new object[] { null, null, null, "TABLE" } );

					try 
					{
						foreach ( DataRow dr in dtOleDb.Rows )
						{
							DAL.CFlexListEntry entry = new DAL.CFlexListEntry();

							entry.Label = dr.ItemArray[ 2 ].ToString();
							entry.Data = 0;
							array.Add( entry );
						}
					}
					catch( Exception ex1 )
					{
						throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex1.Message );
					}
				}
				catch( Exception ex )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally 
				{
					cn.Close();
				}
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}

			return array;
		}
		/// <summary>
		/// Opens its own connection, lists every "VIEW" row by name, and closes the connection in
		/// finally before the list is returned.
		/// </summary>
		public ArrayList ListViews( string pvsConnectionString, string pvsSchemaName )
		{
			ArrayList array = new ArrayList();

			try
			{
				System.Data.OleDb.OleDbConnection cn = new OleDbConnection( pvsConnectionString );
				cn.Open();
				try 
				{
					DataTable dtOleDb = cn.GetOleDbSchemaTable( OleDbSchemaGuid.Tables, 
						new object[] { null, null, null, "VIEW" } );

					try 
					{
						foreach ( DataRow dr in dtOleDb.Rows )
						{
							array.Add( dr.ItemArray[ 2 ].ToString() );
						}
					}
					catch( Exception ex1 )
					{
						throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex1.Message );
					}
					return array;
				}
				catch( Exception ex )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally 
				{
					cn.Close();
				}
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Adds one child node per column, named from position 3 of each Columns schema row. The
		/// caller owns the connection and closes it.
		/// </summary>
		private void ListColumns( System.Data.OleDb.OleDbConnection oc, string pvsTableName, TreeNode tn )
		{
			TreeNode tnChild = null;

			DataTable dtOleDb = oc.GetOleDbSchemaTable( OleDbSchemaGuid.Columns, new object[] { null, null, pvsTableName, null } );

			try 
			{
				foreach( DataRow dr in dtOleDb.Rows ) 
				{
					tnChild = new TreeNode( dr.ItemArray[3].ToString() );
					tn.Nodes.Add( tnChild );
				}
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Opens a separate connection and returns the column names of the named object from
		/// position 3 of each Columns schema row. No rows give a zero-length array.
		/// </summary>
		public string[] ListColumns( string pvsConnectionString, string pvsSchemaName, string pvsObjectName )
		{
			ArrayList array = new ArrayList();
			string[] strTablesV = new string[ 0 ];
			int i = 0;
			try
			{
				System.Data.OleDb.OleDbConnection cn = new OleDbConnection( pvsConnectionString );
				cn.Open();
				DataTable dtOleDb = cn.GetOleDbSchemaTable( OleDbSchemaGuid.Columns, 
					new object[] { null, null, pvsObjectName, null } );

				try 
				{
					foreach ( DataRow dr in dtOleDb.Rows )
					{
						array.Add( dr.ItemArray[ 3 ].ToString() );
					}
				}
				catch( Exception ex )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
			}
			catch( Exception ex )
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			if ( array.Count > 0 ) 
			{
				strTablesV = new string[ array.Count ];

				for ( ; i < array.Count; i++ )
					strTablesV[ i ] = array[ i ].ToString();
			}

			return strTablesV;
		}
		/// <summary>
		/// Reads two-column rows into CListEntry objects: a string name from column 0 and an
		/// integer ID from column 1. A NULL name still adds an entry, with neither field set by
		/// this method.
		/// </summary>
		public ArrayList SqlCmdLE( string pvsCommand )
		{
			ArrayList arrayResults = new ArrayList();

			try 
			{
				_Command.CommandType	= CommandType.Text;
				_Command.CommandText	= pvsCommand;
				_Command.Parameters.Clear();

				try 
				{
					_DataReader = _Command.ExecuteReader();

					if( _DataReader.HasRows == true ) 
					{
						while( _DataReader.Read() == true ) 
						{
							DAL.CListEntry entry = new GI.DAL.CListEntry();
            		
							if ( _DataReader.IsDBNull( 0) == false ) 
							{
								entry.Name = _DataReader.GetString( 0 );

								if ( _DataReader.IsDBNull( 1 ) == true ) 
									entry.ID = -1;
								else
								{
									// A decimal ID is converted with Convert.ToInt32, which rounds
									// to the nearest integer and sends halves to the even one (7.5
									// gives 8, 6.5 gives 6). A NULL ID becomes -1 and any other
									// column type becomes -2.
									if ( _DataReader.GetFieldType( 1 ) == typeof( decimal ) ) 
										entry.ID = Convert.ToInt32( _DataReader.GetDecimal( 1 ) );
									else if ( _DataReader.GetFieldType( 1 ) == typeof( int ) ) 
										entry.ID = _DataReader.GetInt32( 1 );
									else
										entry.ID = -2;
								}
							}
							arrayResults.Add( entry );
						}
					}
				}
				catch( Exception ex )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally 
				{
					_DataReader.Close();
				}
				return arrayResults;

			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Same rules as SqlCmdLE, but fills CFlexListEntry Label and Data: decimals are rounded,
		/// NULL gives -1 and other types give -2.
		/// </summary>
		public ArrayList SqlCmdFX( string pvsCommand )
		{
			ArrayList arrayResults = new ArrayList();

			try 
			{
				_Command.CommandType	= CommandType.Text;
				_Command.CommandText	= pvsCommand;
				_Command.Parameters.Clear();

				try 
				{
					_DataReader = _Command.ExecuteReader();
			        
					if( _DataReader.HasRows == true ) 
					{
						while( _DataReader.Read() == true ) 
						{
							DAL.CFlexListEntry entry = new GI.DAL.CFlexListEntry();
            		
							if ( _DataReader.IsDBNull( 0) == false ) 
							{
								entry.Label = _DataReader.GetString( 0 );

								if ( _DataReader.IsDBNull( 1 ) == true ) 
									entry.Data = -1;
								else
								{
									if ( _DataReader.GetFieldType( 1 ) == typeof( decimal ) ) 
										entry.Data = Convert.ToInt32( _DataReader.GetDecimal( 1 ) );
									else
										if ( _DataReader.GetFieldType( 1 ) == typeof( int ) ) 
										entry.Data = _DataReader.GetInt32( 1 );
									else
										entry.Data = -2;
								}
							}
							arrayResults.Add( entry );
						}
					}
				}
				catch( Exception ex )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally 
				{
					_DataReader.Close();
				}

				return arrayResults;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Builds a SortedList keyed by column 0 with column 1 as text. A repeated key makes
		/// SortedList.Add throw, which aborts the whole read.
		/// </summary>
		public SortedList SqlCmdSI( string pvsCommand ) 
		{
			SortedList orderedArray = new SortedList();
			string strKey = null;
			string strValue = null;

			try 
			{
				_Command.CommandType	= CommandType.Text;
				_Command.CommandText	= pvsCommand;
				_Command.Parameters.Clear();

				_DataReader = _Command.ExecuteReader();

				try 
				{
					while( _DataReader.Read() == true ) 
					{
						strKey = _DataReader.GetString( 0 );
                		
						// A Decimal column is read with GetDecimal and no DBNull check. Every
						// other type goes through GetValue, with DBNull stored as a null value.
						switch( _DataReader.GetFieldType( 1 ).Name ) 
						{
							case "Decimal":
								strValue = _DataReader.GetDecimal( 1 ).ToString();
								break;
							default:
								strValue = _DataReader.IsDBNull( 1 ) ? null : _DataReader.GetValue( 1 ).ToString();
								break;
						}
                			
						orderedArray.Add( strKey, strValue );
					}
				}
				catch( Exception ex )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally 
				{
					_DataReader.Close();
				}
						
				return orderedArray;

			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Like SqlCmdSI, but both columns are read with GetString, and rows whose key is NULL are
		/// skipped instead of added.
		/// </summary>
		public SortedList SqlCmdSS( string pvsCommand ) 
		{
			SortedList orderedArray = new SortedList();
			string strKey = null;
			string strValue = null;

			try 
			{
				_Command.CommandType	= CommandType.Text;
				_Command.CommandText	= pvsCommand;
				_Command.Parameters.Clear();

				_DataReader = _Command.ExecuteReader();

				try 
				{
					while( _DataReader.Read() == true ) 
					{
						if ( _DataReader.IsDBNull( 0 ) == false ) 
						{
							strKey = _DataReader.GetString( 0 );
							strValue = _DataReader.GetString( 1 );
							orderedArray.Add( strKey, strValue );
						}
					}
				}
				catch( Exception ex )
				{
					throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally 
				{
					_DataReader.Close();
				}

				return orderedArray;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		public Constants.DALConnectionState State
		{
			get 
			{
				return _State;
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
		/// Wraps a name in brackets and doubles any ']', e.g. "a]b" becomes "[a]]b]". Null gives
		/// "[]".
		/// </summary>
		public string ToSqlName( string pvsObjectName )
		{
			string strRet = "";

			try 
			{
				strRet = "[" + ( pvsObjectName == null ? "" : pvsObjectName.Replace( "]", "]]" ) ) + "]";

				return strRet;
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Renders a value as an SQL literal from its runtime type. E.g. true gives 1, O'Hara gives
		/// 'O''Hara', and a DateTime is formatted by DALLib.ToSqlDate and quoted.
		/// </summary>
		public string ToSqlParam( object pvoValue ) 
		{
			try 
			{
				// Null renders as two single quotes, an empty string literal, not as SQL NULL.
				if ( pvoValue == null ) 
					return "''";

				if ( pvoValue is bool ) 
				{
					if ( (bool)pvoValue == true )
						return "1";
					else
						return "0";
				}
				if ( pvoValue is string ) 
				{
					if ( pvoValue == null ) 
						return "''";

					string strTemp = pvoValue.ToString();
					strTemp = strTemp.Replace( "'", "''" );
					return "'" + strTemp + "'";
				}
				if ( pvoValue is DateTime ) 
					return "'" + DAL.DALLib.ToSqlDate( (DateTime)pvoValue ) + "'";

				if ( pvoValue is byte ) 
				{
					throw new System.NotSupportedException( "CRALOleDB.ToSqlParam(Byte)" );
				}

				// Any other type falls back to ToString, so number formatting follows the current
				// culture.
				return pvoValue.ToString();
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Chooses the rendering by the given Dao data type rather than by the value's runtime
		/// type. Numeric types go to ParamNumber, text types to ParamString, date and time types to
		/// ParamDate, and boolean to ParamBoolean.
		/// </summary>
		public string ToSqlParam( object pvoValue, DAL.Constants.DataTypeEnum pveDaoDataType ) 
		{
			string strRet = "";

			try 
			{
				switch( pveDaoDataType ) 
				{
					case DAL.Constants.DataTypeEnum.dbBigInt:
						strRet = ParamNumber( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbBinary:
						throw new System.NotSupportedException( "ToSqlParam(value,Binary)" );
					case DAL.Constants.DataTypeEnum.dbBoolean:
						strRet = ParamBoolean( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbByte:
						throw new System.NotSupportedException( "ToSqlParam(value,Byte)" );
					case DAL.Constants.DataTypeEnum.dbChar:
						strRet = ParamString( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbCurrency:
						strRet = ParamNumber( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbDate:
						strRet = ParamDate( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbDecimal:
						strRet = ParamNumber( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbDouble:
						strRet = ParamNumber( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbFloat:
						strRet = ParamNumber( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbGUID:
						throw new System.NotSupportedException( "ToSqlParam(value,GUID)" );
					case DAL.Constants.DataTypeEnum.dbInteger:
						strRet = ParamNumber( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbLong:
						strRet = ParamNumber( pvoValue );
						break;
					// dbLongBinary is rendered as a bare number by ParamNumber, while dbBinary and
					// dbVarBinary are refused.
					case DAL.Constants.DataTypeEnum.dbLongBinary:
						strRet = ParamNumber( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbMemo:
						strRet = ParamString( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbNumeric:
						strRet = ParamNumber( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbSingle:
						strRet = ParamNumber( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbText:
						strRet = ParamString( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbTime:
						strRet = ParamDate( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbTimeStamp:
						strRet = ParamDate( pvoValue );
						break;
					case DAL.Constants.DataTypeEnum.dbVarBinary:
						throw new System.NotSupportedException( "ToSqlParam(value,VarBinary)" );
					// Types not listed here throw NotSupportedException naming the type, which is
					// then wrapped by the catch below.
					default:
						throw new System.NotSupportedException( "ToSqlParam(value," + pveDaoDataType.ToString() + ")" );
				}
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return strRet;
		}

		/// <summary>
		/// Trims the name and adds "@". A null name throws, and the exception is rethrown wrapped.
		/// </summary>
		public string ToSqlParamName( string pvsParamName ) 
		{
			try 
			{
				return ParameterPrefix + pvsParamName.Trim();
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Unboxes the value as bool, so a null or non-bool value throws rather than giving 0.
		/// </summary>
		private string ParamBoolean( object pvoValue )
		{
			try 
			{
				if ( (bool)pvoValue == true )
					return "1";
				else
					return "0";
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Quotes a date value. Null gives NULL, and a DateTime is first formatted by
		/// DALLib.ToSqlDate. The text is not escaped before quoting.
		/// </summary>
		private string ParamDate( object pvoValue )
		{
			try 
			{
				if ( pvoValue == null ) 
					return "NULL";

				if ( pvoValue is DateTime )
					pvoValue = DAL.DALLib.ToSqlDate( (DateTime)pvoValue );

				// Text equal to this literal, or empty text, is sent as NULL instead of a quoted
				// date.
				if ( pvoValue.ToString() == "1/1/0001 12:00:00 AM" )
					return "NULL";

				if ( pvoValue.ToString() == "" ) 
					return "NULL";

				return "'" + pvoValue.ToString() + "'";
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Null or empty text gives NULL. Anything else is written unquoted through ToString, e.g.
		/// 42 gives 42.
		/// </summary>
		private string ParamNumber( object pvoValue )
		{
			try 
			{
				if ( pvoValue == null ) 
					return "NULL";

				if ( pvoValue.ToString() == "" ) 
					return "NULL";

				return pvoValue.ToString();
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		/// <summary>
		/// Doubles single quotes and wraps the text in them. A null value throws.
		/// </summary>
		private string ParamString( object pvoValue )
		{
			try 
			{
				return "'" + pvoValue.ToString().Replace( "'", "''" ) + "'";
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Builds a column definition from a Dao type, size, attributes, required flag and default.
		/// E.g. dbText, size 50, not required, default "abc" in double quotes gives "[nvarchar]
		/// (50) NULL DEFAULT ('abc')".
		/// </summary>
		public string ToSqlType(DAL.Constants.DataTypeEnum pveDaoDataType, int pviSize, int pviAttributes, bool pvbRequired, object pvoDefaultValue, ref bool pvbIsAutoIncrement )
		{
			string strRet = "";

			try 
			{
				switch( pveDaoDataType )
				{
					case GI.DAL.Constants.DataTypeEnum.dbBoolean:
						strRet = "[bit] ";
						break;
					case GI.DAL.Constants.DataTypeEnum.dbDate:
						strRet = "[datetime] ";
						break;
					case GI.DAL.Constants.DataTypeEnum.dbDouble:
						strRet = "[float] ";
						break;
					case GI.DAL.Constants.DataTypeEnum.dbInteger:
                      	strRet = "[smallint] ";
						break;
					case GI.DAL.Constants.DataTypeEnum.dbLong:
						strRet = "[int] ";
						break;
					case GI.DAL.Constants.DataTypeEnum.dbLongBinary:
						strRet = "[image] ";
						break;
					case GI.DAL.Constants.DataTypeEnum.dbMemo:
						strRet = "[ntext] ";
						break;
					case GI.DAL.Constants.DataTypeEnum.dbSingle:
						strRet = "[real] ";
						break;
					case GI.DAL.Constants.DataTypeEnum.dbText:
						strRet = "[nvarchar] (" + pviSize.ToString() + ")";
						break;
					default:
						strRet = "[unknown] ";
						break;
				}

				// The auto-increment attribute adds IDENTITY(1,1) and also forces NOT NULL below,
				// whatever pvbRequired says.
				if ( ( pviAttributes & (int)DAL.Constants.DaoFieldsAttribute.dbAutoIncrField ) > 0 ) 
					strRet += "IDENTITY(1,1) ";

				if ( pvbRequired == true || ( pviAttributes & (int)DAL.Constants.DaoFieldsAttribute.dbAutoIncrField ) > 0 ) 
					strRet += " NOT NULL ";
				else
					strRet += " NULL ";

				// The default is cast to string, so a non-string default fails the cast and the
				// method throws.
				if ( (string)pvoDefaultValue != "" ) 
				{
					string strDefaultValue	= pvoDefaultValue.ToString();
					strRet					+= "DEFAULT (";

					switch ( pveDaoDataType ) 
					{
						// Double quotes are stripped from each default. A boolean default of "0"
						// gives (0), and anything else gives (1).
						case GI.DAL.Constants.DataTypeEnum.dbBoolean:
							if ( strDefaultValue.Replace( "\"", "" ) == "0" ) 
								strRet += "(0)";
							else
								strRet  += "(1)";
							break;
						case GI.DAL.Constants.DataTypeEnum.dbDate:
							// Date defaults are wrapped in '#' characters. Types without a case
							// here get an empty DEFAULT ().
							strRet += "#" + strDefaultValue.Replace( "\"", "" ) + "#";
							break;
						case GI.DAL.Constants.DataTypeEnum.dbDouble:
							strRet += "(" + strDefaultValue.Replace( "\"", "" ) + ")";
							break;
						case GI.DAL.Constants.DataTypeEnum.dbInteger:
							strRet += "(" + strDefaultValue.Replace( "\"", "" ) + ")";
							break;
						case GI.DAL.Constants.DataTypeEnum.dbLong:
							strRet += "(" + strDefaultValue.Replace( "\"", "" ) + ")";
							break;
						case GI.DAL.Constants.DataTypeEnum.dbMemo:
							strRet += "'" + strDefaultValue.Replace( "\"", "" ) + "'";
							break;
						case GI.DAL.Constants.DataTypeEnum.dbSingle:
							strRet += "(" + strDefaultValue.Replace( "\"", "" ) + ")";
							break;
						case GI.DAL.Constants.DataTypeEnum.dbText:
							strRet += "'" + strDefaultValue.Replace( "\"", "" ) + "'";
							break;
					}
					strRet += ")";
				}
			}
			catch( Exception ex ) 
			{
				throw new Exception( "Error in " + MethodInfo.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return strRet;
		}

		/// <summary>
		/// Throws NotImplementedException carrying the method name.
		/// </summary>
		public string ToSqlTypeName( Constants.DataTypeEnum pveDaoDataType, int pviSize, object pvoDefaultValue )
		{
			throw new NotImplementedException( MethodInfo.GetCurrentMethod().Name );
		}
	}
}
