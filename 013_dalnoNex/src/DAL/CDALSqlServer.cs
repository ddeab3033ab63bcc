/*
 * Static helpers for SQL Server build connection strings, run statements and stored procedures,
 * turn results into scalars, ArrayLists, SortedLists, DataSets and DataTables, and read the sys*
 * catalogs to fill WinForms tree nodes, name arrays and collections of table, index and relation
 * objects. No state is shared beyond two bracket constants; each method that reaches the server
 * opens its own SqlConnection, and the catalog walkers nest, with TreeSchemas driving TreeTables
 * and TreeViews, which drive TreeColumns. Insert and Update compose parameterized text for
 * ExecuteWP, while Indexes and Relations pair a catalog query with a grouping pass. Failures are
 * rethrown as plain System.Exception with an "Error in <method>: " prefix.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

using VBA;
using VBACollectionFactory;

using dalnoNex.IDAL;

namespace dalnoNex.DAL
{

	/// <summary>
	/// Microsoft SQL Server Data Access Layer.
	/// </summary>
	internal class CDALSqlServer
	{
        /// <summary>
        /// Identifier delimiters used by ToSqlName, both to wrap a name and to detect one that
        /// already holds an opening bracket and must be left as it is.
        /// </summary>
        public const string SQL_LB = "[";
        public const string SQL_RB = "]";
		
		#region	Constructors


		#endregion
		#region Private Variables
		#endregion

		#region Public Methods
//////////////////////////////////////////////////////////////////////////////
//  ConnectString
//
//  Build sql server connect string.
//
//  Parameters
//      Sql Server Name String
//
//  Returns
//      Connect String
//
//////////////////////////////////////////////////////////////////////////////
public static string ConnectString (string pvsServer)
{
	string sConnect =	"";
	
    try
	{
		// Delegates to the two-argument overload with the master database, so ConnectString("srv")
		// yields "integrated security=SSPI;data source=srv;initial catalog=master;".
		sConnect = ConnectString(pvsServer, "master");

        return sConnect;
	}
	catch (Exception e)
	{
        throw new Exception("Error in ConnectString: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  ConnectString
//
//  Build sql server connect string.
//
//  Parameters
//      pvsServer, pvsDatabase
//
//  Returns
//      Connect String
//
//////////////////////////////////////////////////////////////////////////////
public static string ConnectString (string pvsServer, string pvsDatabase)
{
	string sConnect = "";
	
	try
	{
		// Plain concatenation with no validation or escaping of the parts; for server "srv" and
		// database "Sales" the result is "integrated security=SSPI;data source=srv;initial
		// catalog=Sales;", always using Windows authentication.
		sConnect =	"integrated security=SSPI;" + 
					"data source=" + pvsServer + ";" + 
					"initial catalog=" + pvsDatabase + ";";

        return sConnect;
	}
	catch (Exception e)
	{
        // The original exception's type and stack are not kept; callers see only System.Exception
        // carrying the prefixed message text.
        throw new Exception("Error in ConnectString: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  ConnectString
//
//  Build sql server connect string.
//
//  Parameters
//      pvsServer, pvsDatabase, pvsUserName, pvsPassword
//
//  Returns
//      Connect String
//
//////////////////////////////////////////////////////////////////////////////
public static string ConnectString (string pvsServer, string pvsDatabase, string pvsUserName, string pvsPassword)
{
	string sConnect = "";
	
	try
	{
		// Server and catalog come first; the authentication part appended below depends only on
		// whether a user name was given.
		sConnect =	"data source=" + pvsServer + ";" +
					"initial catalog=" + pvsDatabase + ";";

        // The user name is trimmed only for the test, so a name of spaces counts as empty and
        // selects integrated security; a null user name throws NullReferenceException, which
        // surfaces as "Error in ConnectString: ...".
        if (pvsUserName.Trim().Length > 0)
        {
            sConnect += "User Id=" + pvsUserName + ";";
            // The password is considered only when a user name is present, and blank passwords are
            // left out entirely; ("srv","db","u","p") gives "data source=srv;initial
            // catalog=db;User Id=u;Password=p" with no closing semicolon.
            if (pvsPassword.Trim().Length > 0)
            {
                sConnect += "Password=" + pvsPassword;
            }
        }
        else
        {
            // Reached for an empty or blank user name whatever the password holds, so
            // ("srv","db","","p") gives "data source=srv;initial catalog=db;integrated
            // security=SSPI;".
            sConnect += "integrated security=SSPI;";
        }

        return sConnect;
	}
	catch (Exception e)
	{
        throw new Exception("Error in ConnectString: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  GetDataSet
//
//  Execute SQL query.  Return as DataSet.
//
//  Parameters
//      pvsConnectString, pvsCommand
//
//  Returns
//      DataSet
//
//////////////////////////////////////////////////////////////////////////////
public static DataSet GetDataSet (string pvsConnectString, string pvsSqlQuery)
{
	DataSet		result = new DataSet();
	
	try
	{
		// The connection is never opened here; SqlDataAdapter opens a closed connection for
		// FillSchema and Fill and closes it again afterwards, so the explicit Close below acts on
		// an already closed connection.
		SqlConnection	cnn = new SqlConnection(pvsConnectString);
		SqlDataAdapter	myCommand = new SqlDataAdapter(pvsSqlQuery, cnn);
		
		// FillSchema runs before Fill so the DataSet's table, named "Table" by default since no
		// table mappings are set, gets column types, keys and constraints from the query before
		// any rows arrive.
		myCommand.FillSchema(result, SchemaType.Mapped);
		
		// Loads every result set the query returns into the schema prepared above; rows that break
		// a key or constraint taken from the schema raise an exception here.
		myCommand.Fill(result);
		
        cnn.Close();
		
		return result;
	}
	catch (Exception e)
	{
        throw new Exception("Error in GetDataSet: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  DataTableFill
//
//  Execute SQL query.  Return as DataTable.
//
//  Parameters
//      pvsConnectString, pvsCommand
//
//  Returns
//      DataTable
//
//////////////////////////////////////////////////////////////////////////////
public static DataTable DataTableFill (string pvsConnectString, string pvsSqlQuery)
{
	DataTable	result = new DataTable();
	
	try
	{
        // Same pattern as GetDataSet, but the rows go straight into one DataTable instead of a
        // DataSet.
        SqlConnection cnn = new SqlConnection(pvsConnectString);
        SqlDataAdapter sDA = new SqlDataAdapter(pvsSqlQuery, cnn);

        // AddWithKey makes the adapter carry primary key information into the table; with a key
        // present, Fill updates an existing row whose key matches instead of appending a second
        // copy.
        sDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;

        // Schema first, then rows, so column types and keys come from the query rather than being
        // inferred from the first rows read.
        sDA.FillSchema(result, SchemaType.Mapped);
        sDA.Fill(result);

        cnn.Close();

        return result;
	}
	catch (Exception e)
	{
        throw new Exception("Error in DataTableFill: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  Execute(
//
//  Execute insert, update, delete
//
//  Parameters
//      pvsConnectString, pvsCommand
//
//  Returns
//      void
//
//////////////////////////////////////////////////////////////////////////////
public static void Execute(string pvsConnectString, string pvsCommand)
{
	try
	{
		// Created outside the inner try so that the finally block can close it on both the success
		// and the failure path.
		SqlConnection 	SQLconnection = new SqlConnection(pvsConnectString);
	
		try
		{
			SqlCommand		SQLcommand = new SqlCommand(pvsCommand, SQLconnection);
			
			SQLconnection.Open();
	
			SQLcommand.ExecuteNonQuery();
		}
		catch (Exception e)
		{
			// An error from Open or ExecuteNonQuery is wrapped here and then wrapped again by the
			// outer catch, so the caller reads "Error in Execute: Error in Execute: <message>"; an
			// invalid connection string fails at the constructor and gets only one prefix.
			throw new Exception("Error in Execute: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
	}
	catch (Exception e)
	{
        throw new Exception("Error in Execute: " + e.Message);
	}
}

//////////////////////////////////////////////////////////////////////////////
//  ExecuteWP(
//
//  Execute insert, update, delete with Parameters
//
//  Parameters
//      pvsConnectString, pvsCommand, prsParameterNamesV, proParameterValuesV
//
//  Returns
//      nothing
//
//////////////////////////////////////////////////////////////////////////////
public static void ExecuteWP(string pvsConnectString, string pvsCommand, ref string[] prsParameterNamesV, ref object[] proParameterValuesV)
{
    try
    {
        // ExecuteWP is the shared executor for Insert and Update: the command text names its
        // parameters and the two arrays supply them pairwise by position.
        SqlConnection SQLconnection = new SqlConnection(pvsConnectString);

        try
        {
            int iCnt;
            SqlParameter myParameter;

            SqlCommand SQLcommand = new SqlCommand(pvsCommand, SQLconnection);

            SQLconnection.Open();

            // The loop runs Length times over the names array, so the values array must hold at
            // least as many entries; with 3 names and 2 values the third iteration throws
            // IndexOutOfRangeException, reported as "Error in ExecuteWP: Error in ExecuteWP: ...".
            for (iCnt = 0; iCnt < prsParameterNamesV.GetUpperBound(0) + 1; iCnt++)
            {
                // A null value is replaced by DBNull.Value so the parameter sends SQL NULL;
                // otherwise SqlParameter infers the SQL type from the .NET type of the value.
                myParameter = new SqlParameter(prsParameterNamesV[iCnt], proParameterValuesV[iCnt] ?? DBNull.Value);
                SQLcommand.Parameters.Add(myParameter);
            }

            SQLcommand.ExecuteNonQuery();
        }
        catch (Exception e)
        {
            // Text of a failed command is not included; only the provider's message is carried,
            // prefixed twice by this catch and the outer one.
            throw new Exception("Error in ExecuteWP: " + e.Message);
        }
        finally
        {
            SQLconnection.Close();
        }
    }
    catch (Exception e)
    {
        throw new Exception("Error in ExecuteWP: " + e.Message);
    }
}


//////////////////////////////////////////////////////////////////////////////
//  ExecuteSP
//
//  Execute insert, update, delete
//
//  Parameters
//		pvsConnectString, pvsStoredProcedureName, prsParameterNamesV, proParameterValuesV
//
//  Returns
//      number of rows affected, as string
//
//////////////////////////////////////////////////////////////////////////////
public static string ExecuteSP(string pvsConnectString, string pvsStoredProcedureName, ref string[] prsParameterNamesV, ref object[] proParameterValuesV)
{
	string	result = "";
	
	try
	{
		SqlConnection 	SQLconnection = new SqlConnection(pvsConnectString);
	
		try
		{
			int				iCnt;
			SqlParameter	myParameter;

			// The connection is opened before the command is built here, unlike the other
			// executors; the order has no effect since the command only records the connection.
			SQLconnection.Open();
			
			SqlCommand		SQLcommand = new SqlCommand(pvsStoredProcedureName, SQLconnection);
				
			// With CommandType.StoredProcedure the text is taken as a procedure name and the
			// parameters are bound by name, so each name must match a procedure parameter,
			// including its "@".
			SQLcommand.CommandType = CommandType.StoredProcedure;
			
			for (iCnt = 0; iCnt < prsParameterNamesV.GetUpperBound(0) + 1; iCnt++)
			{
				// Unlike ExecuteWP, null values are passed through unchanged rather than converted
				// to DBNull.Value.
				myParameter = new SqlParameter(prsParameterNamesV[iCnt], proParameterValuesV[iCnt]);
				SQLcommand.Parameters.Add(myParameter);
			}

			// ExecuteNonQuery returns the affected row count, turned into text here, so 3 rows
			// give "3"; when the procedure reports no counts the server returns -1, giving "-1".
			result = SQLcommand.ExecuteNonQuery().ToString();
		}
		catch (Exception e)
		{
			throw new Exception("Error in ExecuteSP: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
	}
	catch (Exception e)
	{
        throw new Exception("Error in ExecuteSP: " + e.Message);
	}

	return result;
}

//////////////////////////////////////////////////////////////////////////////
//  Scalar functions
//
//  Execute sql query that return one row, one column  I = int32, N = Decimal, S = String, DT = date
//
//  Parameters
//      pvsConnectString, pvsCommand
//
//  Returns
//      int
//
//////////////////////////////////////////////////////////////////////////////
public static int SqlCmdI(string pvsConnectString, string pvsCommand)
{
	int result =	0;
	
	try
	{
        object o;

        SqlConnection SQLconnection = new SqlConnection(pvsConnectString);

        try
        {
            SqlCommand SQLcommand = new SqlCommand(pvsCommand, SQLconnection);

            SQLconnection.Open();

            // ExecuteScalar returns the first column of the first row and ignores the rest; it
            // returns null when the query yields no rows and DBNull when that cell is NULL.
            o = SQLcommand.ExecuteScalar();

            // Both the no-row case and a NULL cell collapse to 0, so callers cannot tell them from
            // a real zero.
            if (o == null || o is System.DBNull)
            {
                result = 0;
            }
            else
            {
                // Convert.ToInt32 accepts any convertible value: a string "12" gives 12, a decimal
                // 3.7 rounds to 4 and 2.5 rounds to even, giving 2; a value beyond the Int32 range
                // throws OverflowException, wrapped twice.
                result = Convert.ToInt32(o);
            }
        }
        catch (Exception e)
        {
            throw new Exception("Error in SqlCmdI: " + e.Message);
        }
        finally
        {
            SQLconnection.Close();
        }
	}
	catch (Exception e)
	{
        throw new Exception("Error in SqlCmdI: " + e.Message);
	}

	return result;
	}

//////////////////////////////////////////////////////////////////////////////
//  Scalar functions
//
//  Execute sql query that return one row, one column  I = int32, N = Decimal, S = String, DT = date
//
//  Parameters
//      pvsConnectString, pvsCommand
//
//  Returns
//      decimal
//
//////////////////////////////////////////////////////////////////////////////
public static decimal SqlCmdN(string pvsConnectString, string pvsCommand)
{
    decimal result = 0;
	
	try
	{
		object o;
	
		SqlConnection 	SQLconnection = new SqlConnection(pvsConnectString);
	
		try
		{
			SqlCommand		SQLcommand = new SqlCommand(pvsCommand, SQLconnection);
	
			SQLconnection.Open();
	
			// Result handling below depends on the exact boxed type returned by the provider, not
			// on the SQL text.
			o = SQLcommand.ExecuteScalar();
	
			// Only DBNull is tested here; a null from a query with no rows falls through both type
			// tests below and also leaves the result at 0.
			if(o is System.DBNull)
			{
				result = 0;
			}
			else
			{
				// A decimal is taken as is, keeping its full precision and scale.
				if (o is decimal)
				{
					result = ((decimal)o);
				}
				
				// These numeric types go through Convert.ToDecimal; a double such as 1.5 gives
				// 1.5m, and a value too large for decimal throws OverflowException. Any other
				// type, such as a string or a bit column's bool, leaves the result at 0 without
				// error.
				if (o is int || o is long || o is short || o is byte || o is double || o is float)
				{
					result = Convert.ToDecimal(o);
				}
			}
		}
		catch (Exception e)
		{
			throw new Exception("Error in SqlCmdN: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
	
		return result;
	}
	catch (Exception e)
	{
		throw new Exception("Error in SqlCmdN: " + e.Message);
	}
	}
//////////////////////////////////////////////////////////////////////////////
//  Scalar functions
//
//  Execute sql query that return one row, one column  I = int32, N = Decimal, S = String, DT = date
//
//  Parameters
//      pvsConnectString, pvsCommand
//
//  Returns
//      string
//
//////////////////////////////////////////////////////////////////////////////
public static string SqlCmdS(string pvsConnectString, string pvsCommand)
{
    object o;
    string result = null;
	
	try
	{
		SqlConnection 	SQLconnection = new SqlConnection(pvsConnectString);
	
		try
		{
			SqlCommand		SQLcommand = new SqlCommand(pvsCommand, SQLconnection);
	
			SQLconnection.Open();
	
			o = SQLcommand.ExecuteScalar();
	
			// No rows and a NULL cell both give null, so callers must test for null rather than
			// for an empty string.
			if(o == null || o is System.DBNull)
			{
				result = null;
			}
			else
			{
				// ToString uses the current culture, so a decimal 5.25 can come back as "5.25" or
				// "5,25", and dates are formatted in the local pattern.
				result = o.ToString();
			}
		}
		catch (Exception e)
		{
			throw new Exception("Error in SqlCmdS: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
	
		return result;
	}
	catch (Exception e)
	{
		throw new Exception("Error in SqlCmdS: " + e.Message);
	}
	}
//////////////////////////////////////////////////////////////////////////////
//  Scalar functions
//
//  Execute sql query that return one row, one column  I = int32, N = Decimal, S = String, DT = date
//
//  Parameters
//      pvsConnectString, pvsCommand
//
//  Returns
//      DateTime
//
//////////////////////////////////////////////////////////////////////////////
public static DateTime SqlCmdDT(string pvsConnectString, string pvsCommand)
{
	object	o;
	DateTime result = new DateTime();
	
	try
	{
		SqlConnection 	SQLconnection = new SqlConnection(pvsConnectString);
	
		try
		{
			SqlCommand		SQLcommand = new SqlCommand(pvsCommand, SQLconnection);
	
			SQLconnection.Open();
	
			o = SQLcommand.ExecuteScalar();
	
			// DBNull yields default(DateTime), which is DateTime.MinValue.
			if(o is System.DBNull)
			{
				result = new DateTime();
			}
			else
			{
				// When the query returns no rows, o is null and Convert.ToDateTime(null) also
				// returns DateTime.MinValue; a string value is parsed with the current culture,
				// and text that is not a date throws FormatException.
				result = Convert.ToDateTime(o);
			}
		}
		catch (Exception e)
		{
			throw new Exception("Error in SqlCmdDT: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
	
		return result;
	}
	catch (Exception e)
	{
		throw new Exception("Error in SqlCmdDT: " + e.Message);
	}
}

//////////////////////////////////////////////////////////////////////////////
//  SqlCmdA
//
//  Execute SQL query.  Return as ArrayList
//
//  Parameters
//		Sql Connection String, Sql Command
//
//  Returns
//      ArrayList
//
//////////////////////////////////////////////////////////////////////////////
public static System.Collections.ArrayList SqlCmdA(string pvsConnectString, string pvsCommand)
{
    ArrayList result = new ArrayList();

    try
	{
		SqlConnection 	SQLconnection = new SqlConnection(pvsConnectString);
	
		try
		{
			SqlCommand		SQLcommand = new SqlCommand(pvsCommand, SQLconnection);
	
			SQLconnection.Open();
	
			// The reader stays open on this connection until the loop ends; closing the connection
			// in the finally block below also ends the reader if an error interrupted it.
			SqlDataReader	SQLreader = SQLcommand.ExecuteReader();

            try
			{
				while(SQLreader.Read())
				{
					// GetString requires the first column to be character data: a NULL cell or a
					// numeric column throws, reported with three "Error in SqlCmdA: " prefixes
					// since three catch blocks wrap it in turn.
					result.Add(SQLreader.GetString(0));
				}
	
				SQLreader.Close();
			}
			catch (Exception e)
			{
                throw new Exception("Error in SqlCmdA: " + e.Message);
			}
		}
		catch (Exception e)
		{
            throw new Exception("Error in SqlCmdA: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
	
		return result;
	}
	catch (Exception e)
	{
        throw new Exception("Error in SqlCmdA: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  SqlCmdLE
//
//  Execute SQL query.  Return as ListEntry arraylist.
//
//  Parameters
//		Sql Connection String, Sql Command
//
//  Returns
//      ArrayList
//
//////////////////////////////////////////////////////////////////////////////
public static System.Collections.ArrayList SqlCmdLE(string pvsConnectString, string pvsCommand)
{
    ArrayList result = new ArrayList();
	
	result.Clear();
	
	try
	{
		SqlConnection 	SQLconnection = new SqlConnection(pvsConnectString);
	
		try
		{
			SqlCommand		SQLcommand = new SqlCommand(pvsCommand, SQLconnection);
	
			SQLconnection.Open();
			
			try
			{
				SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
				
				// HasRows spares the loop when the result is empty, giving an empty ArrayList
				// rather than null.
				if (SQLreader.HasRows)
				{
					while(SQLreader.Read())
					{
						// One entry is created for every row, and it is added below even when the
						// first column is NULL, in which case it keeps the values CListEntry's
						// constructor gave it.
						CListEntry lE = new CListEntry();
				
                        if(!SQLreader.IsDBNull(0))
						{
							lE.Name = SQLreader.GetString(0);
							// The second column fixes the ID: NULL gives -1 and only a type
							// reported as "decimal" is converted; an int column therefore gets -2,
							// as any other type does.
							if (SQLreader.IsDBNull(1))
							{
								lE.ID = -1;
							}
							else if (SQLreader.GetDataTypeName(1) == "decimal")
							{
								// Convert.ToInt32 rounds decimals half to even, so 7.5 gives 8 and
								// 6.5 gives 6; values outside the Int32 range throw and abort the
								// whole list.
								lE.ID = Convert.ToInt32(SQLreader.GetDecimal(1));
							}
							else
							{
								lE.ID = -2;
							}
						}
						result.Add(lE);
					}
				}
				
				SQLreader.Close();
			}
			catch (Exception e)
			{
                throw new Exception("Error in SqlCmdLE: " + e.Message);
			}
		}
		catch (Exception e)
		{
            throw new Exception("Error in SqlCmdLE: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
	
		return result;
	}
	catch (Exception e)
	{
        throw new Exception("Error in SqlCmdLE: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  SqlCmdFX
//
//  Execute SQL query.  Return as Flex Combo ArrayList
//
//  Parameters
//		Sql Connection String, Sql Command
//
//  Returns
//      ArrayList
//
//////////////////////////////////////////////////////////////////////////////
public static System.Collections.ArrayList SqlCmdFX(string pvsConnectString, string pvsCommand)
{
	ArrayList	result = new ArrayList();
	
	result.Clear();

    try
	{
		SqlConnection 	SQLconnection = new SqlConnection(pvsConnectString);
	
		try
		{
			SqlCommand		SQLcommand = new SqlCommand(pvsCommand, SQLconnection);
	
			SQLconnection.Open();
			
			try
			{
				SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
				
				// Same shape as SqlCmdLE, but each row becomes a CFlexListEntry with Label and
				// Data instead of Name and ID.
				if (SQLreader.HasRows)
				{
					while(SQLreader.Read())
					{
						CFlexListEntry lE = new CFlexListEntry();
				
                        if(!SQLreader.IsDBNull(0))
						{
							lE.Label = SQLreader.GetString(0);
							// Data is -1 for NULL, a converted value for "decimal", the value
							// itself for "int", and -2 for any other type such as bigint or
							// smallint.
							if (SQLreader.IsDBNull(1))
							{
								lE.Data = -1;
							}
							else if (SQLreader.GetDataTypeName(1) == "decimal")
							{
								lE.Data = Convert.ToInt32(SQLreader.GetDecimal(1));
							}
							else if (SQLreader.GetDataTypeName(1) == "int")
							{
								lE.Data = SQLreader.GetInt32(1);
							}
							else
							{
								lE.Data = -2;
							}
						}
						// Rows whose label column is NULL are still added, carrying whatever
						// CFlexListEntry's constructor set.
						result.Add(lE);
					}
				}
				
				SQLreader.Close();
			}
			catch (Exception e)
			{
                throw new Exception("Error in SqlCmdFX: " + e.Message);
			}
		}
		catch (Exception e)
		{
            throw new Exception("Error in SqlCmdFX: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
	
		return result;
	}
	catch (Exception e)
	{
        throw new Exception("Error in SqlCmdFX: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  SqlCmdSI
//
//  Execute SQL query.  Return as SortedList SI
//
//  Parameters
//		Sql Connection String, Sql Command
//
//  Returns
//      SortedList
//
//////////////////////////////////////////////////////////////////////////////
public static System.Collections.SortedList SqlCmdSI(string sConnectString, string sCommand)
{
	SortedList	list1 = new SortedList();
	string		sName = null;
	string		sID = null;
	
    try
	{
		SqlConnection 	SQLconnection = new SqlConnection(sConnectString);
	
		try
		{
			SqlCommand		SQLcommand = new SqlCommand(sCommand, SQLconnection);
	
			SQLconnection.Open();
	
			SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
	
			try
			{
				while(SQLreader.Read())
				{
					// Column 0 becomes the key; a NULL there makes GetString throw, and the whole
					// call fails.
					sName = SQLreader.GetString(0);
					// The type of column 1 decides how the value becomes text: decimal and int are
					// formatted with ToString, any other type stores null.
					string dt = SQLreader.GetDataTypeName(1);
					switch (dt)
					{
						case "decimal":
							// Decimal ToString keeps the scale and uses the current culture, so a
							// stored 5.00 becomes "5.00" or "5,00".
							sID = (SQLreader.GetDecimal(1)).ToString();
							break;
						case "int":
							sID = (SQLreader.GetInt32(1)).ToString();
							break;
						default:
							sID = null;
							break;
					}
				
					// SortedList.Add throws ArgumentException on a key already present, so a query
					// returning the same name twice fails the call; keys are kept ordered by the
					// list's default comparer, not in query order.
					list1.Add(sName, sID);
				}
	
				SQLreader.Close();
			}
			catch (Exception e)
			{
                throw new Exception("Error in SqlCmdSI: " + e.Message);
			}
		}
		catch (Exception e)
		{
            throw new Exception("Error in SqlCmdSI: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}

		return list1;
	}
	catch (Exception e)
	{
        throw new Exception("Error in SqlCmdSI: " + e.Message);
	}
}
//////////////////////////////////////////////////////////////////////////////
//  SqlCmdSS
//
//  Execute SQL query.  Return as SortedList SS
//
//  Parameters
//		Sql Connection String, Sql Command
//
//  Returns
//      SortedList
//
//////////////////////////////////////////////////////////////////////////////
public static System.Collections.SortedList SqlCmdSS(string pvsConnectString, string pvsCommand)
{
	SortedList	list1 = new SortedList();
	string		sKey = null;
	string		sValue = null;
	
	try
	{
		SqlConnection 	SQLconnection = new SqlConnection(pvsConnectString);
	
		try
		{
			SqlCommand		SQLcommand = new SqlCommand(pvsCommand, SQLconnection);
	
			SQLconnection.Open();
	
			SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
	
			try
			{
				while(SQLreader.Read())
				{
					// Rows with a NULL key are skipped; a NULL in the value column is not, and
					// GetString then throws.
					if(!SQLreader.IsDBNull(0))
					{
						sKey = SQLreader.GetString(0);
						sValue = SQLreader.GetString(1);
						// Like SqlCmdSI, a duplicate key throws ArgumentException and ends the
						// call with the prefixed message.
						list1.Add(sKey, sValue);
					}
				}
	
				SQLreader.Close();
			}
			catch (Exception e)
			{
                throw new Exception("Error in SqlCmdSS: " + e.Message);
			}
		}
		catch (Exception e)
		{
            throw new Exception("Error in SqlCmdSS: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
	
		return list1;
	}
	catch (Exception e)
	{
        throw new Exception("Error in SqlCmdSS: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  TreeSchemas
//
//  Add nodes to tree to represent sql server databases and their objects.
//
//  Parameters
//      Sql Server Connection String, parent TreeNode
//
//  Returns
//      void
//
//////////////////////////////////////////////////////////////////////////////
public static void TreeSchemas(string pvsSqlConnectionString, TreeNode tn)
{
	string			sDatabase =	null;
	TreeNode		tnDatabase = null;

    try
	{
		// This connection and its reader stay open for the whole walk while TreeTables and
		// TreeViews open further connections of their own for each database.
		SqlConnection	SQLconnection = new SqlConnection();

		SQLconnection.ConnectionString = pvsSqlConnectionString;

        SQLconnection.Open();

		// sysdatabases is read in the connection's initial catalog, giving one row per database on
		// the server, sorted by name.
		SqlCommand		SQLcommand = new SqlCommand("select name from sysdatabases order by name", SQLconnection);

		SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
	
        try
		{
			while(SQLreader.Read())
			{
				sDatabase = SQLreader.GetString(0);
		
				tnDatabase = new TreeNode(sDatabase);
		
				// Each database node inherits the parent's Tag, so whatever the caller stored
				// there is reachable from every database node.
				tnDatabase.Tag = tn.Tag;	
		
				tn.Nodes.Add(tnDatabase);
		
				// For every database a "Tables" and then a "Views" branch is built; with 3
				// databases of 10 tables and 2 views each, the walk opens 1 + 3 × (1 + 10 + 1 + 2)
				// = 43 connections.
				TreeTables(pvsSqlConnectionString, sDatabase, tnDatabase);
		
				TreeViews(pvsSqlConnectionString, sDatabase, tnDatabase);
			}
		}
		catch (Exception e)
		{
			// A single database that cannot be entered makes ChangeDatabase fail in TreeTables,
			// which aborts the whole walk; nodes already added stay in the tree.
			throw new Exception("Error in TreeSchemas: " + e.Message);
		}
		finally
		{
			// The reader is closed before the connection, releasing the result set first.
			SQLreader.Close();
			SQLconnection.Close();
		}
	}
	catch (Exception e)
	{
        throw new Exception("Error in TreeSchemas: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  ListSchemas
//
//  List to sql server databases.
//
//  Parameters
//      Sql Server Connection String
//
//  Returns
//      Array of strings
//
//////////////////////////////////////////////////////////////////////////////
public static string[] ListSchemas(string pvsConnectionString)
{
	ArrayList	alSchemas = new ArrayList();
	string[] result = new string[0];
	int i = 0;
	
	try
	{
		
		SqlConnection	SQLconnection = new SqlConnection(pvsConnectionString);
	
		SQLconnection.Open();

		try
		{
			// Same catalog query as TreeSchemas; names are gathered into an ArrayList first
			// because the row count is unknown until the reader ends.
			SqlCommand		SQLcommand = new SqlCommand("select name from sysdatabases order by name", SQLconnection);

			try
			{
				SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
		
				try
				{
					while(SQLreader.Read())
					{
						if (!SQLreader.IsDBNull(0))
						{
							alSchemas.Add(SQLreader.GetString(0));
						}
					}
	
					// An empty server list returns the zero-length array created at the start,
					// never null.
					if (alSchemas.Count > 0)
					{
						result = new string[alSchemas.Count];
						i = 0;
		
						for (; i < alSchemas.Count; i++)
						{
							result[i] = alSchemas[i].ToString();
						}
					}
				}
				catch (Exception e)
				{
					throw new Exception("Error in ListSchemas: " + e.Message);
				}
				finally
				{
					SQLreader.Close();
				}
			}
			catch (Exception e)
			{
				throw new Exception("Error in ListSchemas: " + e.Message);
			}
		}
		catch (Exception e)
		{
			throw new Exception("Error in ListSchemas: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
	
		return result;
	}
	catch (Exception e)
	{
		throw new Exception("Error in ListSchemas: " + e.Message);
	}
}



//////////////////////////////////////////////////////////////////////////////
//  TreeTables
//
//  Add nodes to tree to represent user tables.
//
//  Parameters
//      Sql Server Connection String, User Name, parent TreeNode
//
//  Returns
//      void
//
//////////////////////////////////////////////////////////////////////////////
public static void TreeTables(string pvsSqlConnectionString, string pvsUserName, TreeNode tn)
{
	string		sTableName =	null;
	int			iTableID =		0;
	TreeNode	tnTable = null;

    try
	{
		SqlConnection	SQLconnection = new SqlConnection();

		SQLconnection.ConnectionString = pvsSqlConnectionString;

        SQLconnection.Open();
    
		// sysobjects is per-database, so the connection must switch to the named database before
		// the query; TreeSchemas passes a database name here.
		SQLconnection.ChangeDatabase(pvsUserName);

        // xtype 'U' selects user tables; the id column is carried along so TreeColumns can find
        // each table's columns.
        SqlCommand		SQLcommand = new SqlCommand("select name, id from sysobjects where xtype = 'U' order by name", SQLconnection);

        SqlDataReader	SQLreader = SQLcommand.ExecuteReader();

        try
		{
        	// The "Tables" node is added under the parent even when the database holds no user
        	// tables, leaving an empty branch.
        	TreeNode	tnTablesRoot = new TreeNode("Tables");

            tn.Nodes.Add(tnTablesRoot);
        
        	while(SQLreader.Read())
			{
				sTableName = SQLreader.GetString(0);
	
				// GetInt32 matches sysobjects.id, an int column; its value is the key that
				// TreeColumns uses in syscolumns.
				iTableID = SQLreader.GetInt32(1);
	
				tnTable = new TreeNode(sTableName);
		
                tnTablesRoot.Nodes.Add(tnTable);
	  	
                // Each table opens a further connection through TreeColumns while this reader is
                // still open on its own connection.
                TreeColumns(pvsSqlConnectionString, pvsUserName, iTableID, tnTable);
            }
		}
		catch (Exception e)
		{
			throw new Exception("Error in TreeTables: " + e.Message);
		}
		finally
		{
			SQLreader.Close();
			SQLconnection.Close();
		}
	}
	catch (Exception e)
	{
        throw new Exception("Error in TreeTables: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  ListTables
//
//  List to sql server tables.
//
//  Parameters
//      Sql Server Connection String, schema name
//
//  Returns
//      Array of strings
//
//////////////////////////////////////////////////////////////////////////////
public static string[] ListTables(string pvsConnectionString, string pvsSchemaName)
{
	ArrayList	arrTables = new ArrayList();
	string[] result = new string[0];
	int i = 0;

    try
	{
		SqlConnection	SQLconnection = new SqlConnection(pvsConnectionString);
	
		SQLconnection.Open();

		// The database is switched before the query, so the tables listed are those of the schema
		// argument, not of the connection string's catalog.
		SQLconnection.ChangeDatabase(pvsSchemaName);

		try
		{
			SqlCommand		SQLcommand = new SqlCommand("select name from sysobjects where xtype = 'U' order by name", SQLconnection);

			try
			{
				SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
	
				try
				{
		       		while(SQLreader.Read())
					{
						if (!SQLreader.IsDBNull(0))
						{
							arrTables.Add(SQLreader.GetString(0));
						}
					}
				}
				catch (Exception e)
				{
					throw new Exception("Error in ListTables: " + e.Message);
				}
				finally
				{
					SQLreader.Close();
				}
			}
			catch (Exception e)
			{
				throw new Exception("Error in ListTables: " + e.Message);
			}
		}
        catch (Exception e)
		{
			throw new Exception("Error in ListTables: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
    	
		// Conversion to a string array happens after the connection is closed; no tables gives a
		// zero-length array rather than null.
		if (arrTables.Count > 0)
		{
			result = new string[arrTables.Count];
			i = 0;

			for (; i < arrTables.Count; i++)
			{
				result[i] = arrTables[i].ToString();
			}
		}
    	
		return result;
	}
	catch (Exception e)
	{
        throw new Exception("Error in ListTables: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  ListTablesFX
//
//  List to sql server tables as Flex combo ArrayList.
//
//  Parameters
//      Sql Server Connection String, schema name
//
//  Returns
//      ArrayList of flex list entries
//
//////////////////////////////////////////////////////////////////////////////
public static System.Collections.ArrayList ListTablesFX(string pvsConnectionString, string pvsSchemaName)
{
	ArrayList	arrTables = new ArrayList();

    try
	{
		SqlConnection	SQLconnection = new SqlConnection(pvsConnectionString);
	
		SQLconnection.Open();

		// The database switch decides which catalog's sysobjects is read.
		SQLconnection.ChangeDatabase(pvsSchemaName);

		try
		{
			SqlCommand		SQLcommand = new SqlCommand("select name, id from sysobjects where xtype = 'U' order by name", SQLconnection);

			try
			{
				SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
	
				try
				{
        			while(SQLreader.Read())
					{
						CFlexListEntry	fLE = new CFlexListEntry();
						
            			// Rows with a NULL name are skipped here, unlike ListTablesLE, which adds
            			// an empty entry for them.
            			if(!SQLreader.IsDBNull(0))
						{
							fLE.Label = SQLreader.GetString(0);
							// Data holds the sysobjects id of the table, an Int32 read directly.
							fLE.Data = SQLreader.GetInt32(1);
							arrTables.Add(fLE);
						}
					}
				}
				catch (Exception e)
				{
					throw new Exception("Error in ListTablesFX: " + e.Message);
				}
				finally
				{
					SQLreader.Close();
				}
			}
			catch (Exception e)
			{
				throw new Exception("Error in ListTablesFX: " + e.Message);
			}
		}
        catch (Exception e)
		{
			throw new Exception("Error in ListTablesFX: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
		
		return arrTables;
	}
	catch (Exception e)
	{
        throw new Exception("Error in ListTablesFX: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  ListTablesLE
//
//  List to sql server tables as ListEntry.
//
//  Parameters
//      Sql Server Connection String, schema name
//
//  Returns
//      ArrayList of list entries
//
//////////////////////////////////////////////////////////////////////////////
public static System.Collections.ArrayList ListTablesLE(string pvsConnectionString, string pvsSchemaName)
{
	System.Collections.ArrayList	arrTables = new ArrayList();

    try
	{
		SqlConnection	SQLconnection = new SqlConnection(pvsConnectionString);
	
		SQLconnection.Open();

		SQLconnection.ChangeDatabase(pvsSchemaName);

		try
		{
			SqlCommand		SQLcommand = new SqlCommand("select name, id from sysobjects where xtype = 'U' order by name", SQLconnection);

			try
			{
				SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
	
				try
				{
        			while(SQLreader.Read())
					{
						CListEntry	lE = new CListEntry();
						
            			// The entry is added even when the name is NULL, leaving Name and ID at
            			// their constructor values.
            			if(!SQLreader.IsDBNull(0))
						{
							lE.Name = SQLreader.GetString(0);
							lE.ID = SQLreader.GetInt32(1);
						}
						arrTables.Add(lE);
					}
				}
				catch (Exception e)
				{
					throw new Exception("Error in ListTablesLE: " + e.Message);
				}
				finally
				{
					SQLreader.Close();
				}
			}
			catch (Exception e)
			{
				throw new Exception("Error in ListTablesLE: " + e.Message);
			}
		}
        catch (Exception e)
		{
			throw new Exception("Error in ListTablesLE: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
		
		return arrTables;
	}
	catch (Exception e)
	{
        throw new Exception("Error in ListTablesLE: " + e.Message);
	}
}



//////////////////////////////////////////////////////////////////////////////
//  TreeViews
//
//  Add nodes to tree to represent user views.
//
//  Parameters
//      Sql Server Connection String, User Name, parent TreeNode
//
//  Returns
//      void
//
//////////////////////////////////////////////////////////////////////////////
public static void TreeViews(string pvsSqlConnectionString, string pvsUserName, TreeNode tn)
{
	string		sViewName =	null;
	int			iViewID =	0;
	TreeNode	tnView =	null;

    try
	{
		SqlConnection	SQLconnection = new SqlConnection();

		SQLconnection.ConnectionString = pvsSqlConnectionString;

        SQLconnection.Open();
    
		SQLconnection.ChangeDatabase(pvsUserName);

        // xtype 'V' selects views; otherwise this mirrors TreeTables, and TreeColumns reads view
        // columns from syscolumns in the same way.
        SqlCommand		SQLcommand = new SqlCommand("select name, id from sysobjects where xtype = 'V' order by name", SQLconnection);

        SqlDataReader	SQLreader = SQLcommand.ExecuteReader();

        try
		{
        	// The "Views" node is always added, so every database node ends with a "Tables" and a
        	// "Views" child even when both are empty.
        	TreeNode	tnViewsRoot = new TreeNode("Views");

            tn.Nodes.Add(tnViewsRoot);
        
        	while(SQLreader.Read())
			{
				sViewName = SQLreader.GetString(0);
	
				iViewID = SQLreader.GetInt32(1);
	
				tnView = new TreeNode(sViewName);
		
                tnViewsRoot.Nodes.Add(tnView);
	  	
                TreeColumns(pvsSqlConnectionString, pvsUserName, iViewID, tnView);
            }
		}
		catch (Exception e)
		{
			throw new Exception("Error in TreeViews: " + e.Message);
		}
		finally
		{
			SQLreader.Close();
			SQLconnection.Close();
		}
	}
	catch (Exception e)
	{
        throw new Exception("Error in TreeViews: " + e.Message);
	}
}

//////////////////////////////////////////////////////////////////////////////
//  ListViews
//
//  List to sql server views.
//
//  Parameters
//      Sql Server Connection String, schema name
//
//  Returns
//      ArrayList of strings
//
//////////////////////////////////////////////////////////////////////////////
public static System.Collections.ArrayList ListViews(string pvsConnectionString, string pvsSchemaName)
{
	ArrayList	arrViews = new ArrayList();

    try
	{
		SqlConnection	SQLconnection = new SqlConnection(pvsConnectionString);
	
		SQLconnection.Open();

		SQLconnection.ChangeDatabase(pvsSchemaName);

		try
		{
			// Unlike ListTables, the view names are returned as the ArrayList itself, not copied
			// into a string array.
			SqlCommand		SQLcommand = new SqlCommand("select name from sysobjects where xtype = 'V' order by name", SQLconnection);

			try
			{
				SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
	
				try
				{
        			while(SQLreader.Read())
					{
						if (!SQLreader.IsDBNull(0))
						{
							arrViews.Add(SQLreader.GetString(0));
						}
					}
				}
				catch (Exception e)
				{
					throw new Exception("Error in ListViews: " + e.Message);
				}
				finally
				{
					SQLreader.Close();
				}
			}
			catch (Exception e)
			{
				throw new Exception("Error in ListViews: " + e.Message);
			}
		}
        catch (Exception e)
		{
			throw new Exception("Error in ListViews: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
		
		return arrViews;
	}
	catch (Exception e)
	{
        throw new Exception("Error in ListViews: " + e.Message);
	}
}

//////////////////////////////////////////////////////////////////////////////
//  ListViewsLE
//
//  List to sql server views as ListEntry.
//
//  Parameters
//      Sql Server Connection String, schema name
//
//  Returns
//      ArrayList of list entries
//
//////////////////////////////////////////////////////////////////////////////
public static System.Collections.ArrayList ListViewsLE(string pvsConnectionString, string pvsSchemaName)
{
	System.Collections.ArrayList	arrViews = new ArrayList();

    try
	{
		SqlConnection	SQLconnection = new SqlConnection(pvsConnectionString);
	
		SQLconnection.Open();

		SQLconnection.ChangeDatabase(pvsSchemaName);

		try
		{
			SqlCommand		SQLcommand = new SqlCommand("select name, id from sysobjects where xtype = 'V' order by name", SQLconnection);

			try
			{
				SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
	
				try
				{
        			while(SQLreader.Read())
					{
						CListEntry	lE = new CListEntry();
						
            			if(!SQLreader.IsDBNull(0))
						{
							lE.Name = SQLreader.GetString(0);
							// ID is the view's sysobjects id; a row with a NULL name still adds an
							// entry with constructor values.
							lE.ID = SQLreader.GetInt32(1);
						}
						arrViews.Add(lE);
					}
				}
				catch (Exception e)
				{
					throw new Exception("Error in ListViewsLE: " + e.Message);
				}
				finally
				{
					SQLreader.Close();
				}
			}
			catch (Exception e)
			{
				throw new Exception("Error in ListViewsLE: " + e.Message);
			}
		}
        catch (Exception e)
		{
			throw new Exception("Error in ListViewsLE: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
		
		return arrViews;
	}
	catch (Exception e)
	{
        throw new Exception("Error in ListViewsLE: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  ListIndexes
//
//  Return datatable with index and column information for all tables in connection.
//
//  Parameters
//      connection string.
//
//  Returns
//      Datatable
//
//////////////////////////////////////////////////////////////////////////////
public static System.Data.DataTable ListIndexes(string pvsConnectionString)
{
    DataTable dtListIndexes = new DataTable();
	
    try
	{
		// One row per index key column: TableName, IndexName, IndexAttributes from
		// sysindexes.status and ColumnName, limited to user tables and to indid 1 through 254,
		// ordered by table, index and key position so that BuildTableIndexes can group consecutive
		// rows.
		string sCommand =	"select o.name as 'TableName', i.name as 'IndexName', "
                          + "i.status as 'IndexAttributes', c.name as 'ColumnName' "
                          + " from sysobjects o, sysindexes i "
                          + " INNER JOIN sysindexkeys k ON i.id = k.id AND i.indid = k.indid "
                          + " INNER JOIN syscolumns c ON c.id = k.id AND c.colid = k.colid "
                          + " WHERE i.id = o.id "
                          + " AND o.type = 'U' "
                          + " AND i.indid > 0 AND i.indid < 255 "
                          + " ORDER BY o.name, i.name, k.keyno ";

        // Runs in the database named by the connection string, since no ChangeDatabase is made
        // here.
        dtListIndexes = DataTableFill(pvsConnectionString, sCommand);
	}
	catch (Exception e)
	{
        throw new Exception("Error in ListIndexes: " + e.Message);
	}

    return dtListIndexes;
}

//////////////////////////////////////////////////////////////////////////////
//  ListIndexes
//
//  Return datatable with index and column information for a table.
//
//  Parameters
//      connection string, table name
//
//  Returns
//      DataTable
//
//////////////////////////////////////////////////////////////////////////////
public static System.Data.DataTable ListIndexes(string pvsConnectionString, string pvsTableName)
{
    try
	{
        DataTable dtListIndexes = new DataTable();

		// Same query as the one-argument overload with a filter on one table name; single quotes
		// in the name are doubled to stay inside the literal, and a null name becomes an empty
		// string that matches no table, giving an empty DataTable.
		string sCommand =	"select o.name as 'TableName', i.name as 'IndexName', "
                          + "i.status as 'IndexAttributes', c.name as 'ColumnName' "
                          + " from sysobjects o, sysindexes i "
                          + " INNER JOIN sysindexkeys k ON i.id = k.id AND i.indid = k.indid "
                          + " INNER JOIN syscolumns c ON c.id = k.id AND c.colid = k.colid "
                          + " WHERE i.id = o.id "
                          + " AND o.type = 'U' "
                          + " AND i.indid > 0 AND i.indid < 255 "
                          + " AND o.name = '" + (pvsTableName ?? "").Replace("'", "''") + "'"
                          + " ORDER BY o.name, i.name, k.keyno ";

        dtListIndexes = DataTableFill(pvsConnectionString, sCommand);

        return dtListIndexes;
	}
	catch (Exception e)
	{
        throw new Exception("Error in ListIndexes: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  BuildTableIndexes
//
//  Given a datatable containing index information, add indexes to tables and return table collection.
//
//  Parameters
//      datatable
//
//  Returns
//      Collection of table objects, each with index objects.
//
//////////////////////////////////////////////////////////////////////////////
internal static VBA.Collection BuildTableIndexes(System.Data.DataTable oDataTable)
{
    try
	{
        CollectionFactory oCF = new CollectionFactory();

        CDAL_Field oField = new CDAL_Field();

        CDAL_Index oIndex = new CDAL_Index();

        CDAL_Table oTable = new CDAL_Table();

        int iIndexStatus = 0;

        string sIndexName = "";

        string sTableName = "";

        object omissing = System.Reflection.Missing.Value;


        VBA.Collection oCollection = oCF.NewVBACollection();

        // An empty table skips the loop and returns an empty collection, which also avoids adding
        // the placeholder objects created above.
        if (oDataTable.Rows.Count > 0)
        {
            foreach (System.Data.DataRow dr in oDataTable.Rows)
            {

                // Rows are grouped by watching for a change of table name, then of index name, so
                // the input must be sorted by table and index as ListIndexes returns it; if one
                // table's rows were split apart, its second Add would reuse the key and fail.
                if (dr.ItemArray[0].ToString() != sTableName)
                {
                    // An empty sTableName means no table has been started yet, so on the first row
                    // nothing is flushed; on later table changes the open index is stored in the
                    // open table, and that table in the result.
                    if (sTableName != "")
                    {
                        oTable.Indexes.Add(oIndex, oIndex.Name, omissing, omissing);
                        oCollection.Add(oTable, oTable.Name, omissing, omissing);
                    }

                    sTableName = dr.ItemArray[0].ToString();
                    oTable = new CDAL_Table(sTableName);

                    sIndexName = dr.ItemArray[1].ToString();
                    oIndex = new CDAL_Index(sIndexName);

                    // The unbox to int needs the IndexAttributes cell to hold an Int32; another
                    // numeric type throws InvalidCastException.
                    iIndexStatus = (int)dr.ItemArray[2];
                    // Bit 0x0800 sets Primary and bit 0x0002 sets Unique; a status of 2050
                    // (0x0802) sets both, and 2 sets only Unique.
                    if ((iIndexStatus & 0x0800) > 0)
                    {
                        oIndex.Primary = true;
                    }
                    if ((iIndexStatus & 0x0002) > 0)
                    {
                        oIndex.Unique = true;
                    }
                    oField = new CDAL_Field(dr.ItemArray[3].ToString());
                    oIndex.Fields.Add(oField, oField.Name, omissing, omissing);
                }
                else
                {
                    // Same table, new index name: the finished index is stored in the current
                    // table before a new one starts; the same name means another key column of the
                    // index being built.
                    if (dr.ItemArray[1].ToString() != sIndexName)
                    {
                        if (sIndexName != "")
                        {
                            oTable.Indexes.Add(oIndex, oIndex.Name, omissing, omissing);
                        }
                        sIndexName = dr.ItemArray[1].ToString();
                        oIndex = new CDAL_Index(sIndexName);

                        iIndexStatus = (int)dr.ItemArray[2];
                        if ((iIndexStatus & 0x0800) > 0)
                        {
                            oIndex.Primary = true;
                        }
                        if ((iIndexStatus & 0x0002) > 0)
                        {
                            oIndex.Unique = true;
                        }
                    }
                    // For rows (T1,IX,c1), (T1,IX,c2), (T1,PK,id), (T2,IX2,x) the pass gives T1
                    // with IX holding c1 and c2 plus PK holding id, then T2 with IX2 holding x.
                    oField = new CDAL_Field(dr.ItemArray[3].ToString());
                    oIndex.Fields.Add(oField, oField.Name, omissing, omissing);
                }
            }

            // The loop only flushes on a change, so the last index and table must be stored here
            // after the last row.
            oTable.Indexes.Add(oIndex, oIndex.Name, omissing, omissing);
            oCollection.Add(oTable, oTable.Name, omissing, omissing);
        }

        return oCollection;
	}
	catch (Exception e)
	{
        throw new Exception("Error in BuildTableIndexes: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  Indexes
//
//  Return collection of tables, each containing indexes for database.
//
//  Parameters
//      connection string.
//
//  Returns
//      Collection
//
//////////////////////////////////////////////////////////////////////////////
public static VBA.Collection Indexes(string pvsConnectionString)
{
    try
	{
        DataTable dtListIndexes;

        VBA.Collection cIndexes;

        // Indexes of every user table in the connection's database, grouped into a collection of
        // tables keyed by table name.
        dtListIndexes = ListIndexes(pvsConnectionString);

        cIndexes = BuildTableIndexes(dtListIndexes);

        return cIndexes;
	}
	catch (Exception e)
	{
        throw new Exception("Error in Indexes: " + e.Message);
	}
}

//////////////////////////////////////////////////////////////////////////////
//  Indexes
//
//  Return collection of tables, each containing indexes for a table.
//
//  Parameters
//      connection string, table name
//
//  Returns
//      Collection
//
//////////////////////////////////////////////////////////////////////////////
public static VBA.Collection Indexes(string pvsConnectionString, string pvsTableName)
{
    try
	{
        DataTable dtListIndexes;

        VBA.Collection cIndexes;

        // The one-table overload returns a collection of at most one table; an unknown name gives
        // an empty collection.
        dtListIndexes = ListIndexes(pvsConnectionString, pvsTableName);

        cIndexes = BuildTableIndexes (dtListIndexes);

        return cIndexes;
	}
	catch (Exception e)
	{
        throw new Exception("Error in Indexes: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  ListRelations
//
//  Return datatable with relation and column information for all tables in connection.
//
//  Parameters
//      connection string.
//
//  Returns
//      Datatable
//
//////////////////////////////////////////////////////////////////////////////
public static System.Data.DataTable ListRelations(string pvsConnectionString)
{
    DataTable dtListRelations = new DataTable();
	
    try
	{
		// One row per foreign key column pair: constraint name, referencing table and column,
		// referenced table and column, ordered by constraint name and then by the referencing
		// column's colid, so the rows of one constraint are contiguous.
		string sCommand =	"SELECT OBJECT_NAME(f.constid) AS 'ForeignKey',"
                        + "OBJECT_NAME(f.fkeyid) AS 'FKTable',"
		                + "c1.[name] AS 'FKColumnName',"
                        + "OBJECT_NAME(f.rkeyid) AS 'PKTable',"
		                + "c2.[name] AS 'PKColumnName' FROM sysforeignkeys f "
                        + " INNER JOIN syscolumns c1 ON f.fkeyid = c1.[id] AND f.fkey = c1.colid "
                        + " INNER JOIN syscolumns c2 ON f.rkeyid = c2.[id] AND f.rkey = c2.colid "
                        + "ORDER BY 1, c1.colid ";
		
        dtListRelations = DataTableFill(pvsConnectionString, sCommand);
	}
	catch (Exception e)
	{
        throw new Exception("Error in ListRelations: " + e.Message);
	}

    return dtListRelations;
}


//////////////////////////////////////////////////////////////////////////////
//  Relations
//
//  Read the relation information of the database and return a collection of 
//  CDAL_Relation objects.
//
//  Parameters
//      Connection String.
//
//  Returns
//      Collection
//
//////////////////////////////////////////////////////////////////////////////
public static VBA.Collection Relations(string pvsConnectionString)
{
    try
	{
        CollectionFactory oCF = new CollectionFactory();

        VBA.Collection oCollection = oCF.NewVBACollection();

        CDAL_Relation oCDALRelation = new CDAL_Relation();

        DataTable dtListRelations = new DataTable();

        string sRelationName = "";

        object omissing = System.Reflection.Missing.Value;


        dtListRelations = ListRelations(pvsConnectionString);

        if (dtListRelations.Rows.Count > 0)
        {      
            foreach (DataRow dr in dtListRelations.Rows)
            {
                // A change of constraint name closes the previous relation; rows of a multi-column
                // key add one field each to the relation being built.
                if (dr.ItemArray[0].ToString() != sRelationName)
                {
                    if (sRelationName != "")
                    {
                        oCollection.Add(oCDALRelation, sRelationName, omissing, omissing);
                    }
                    sRelationName = dr.ItemArray[0].ToString();
                    oCDALRelation = new CDAL_Relation(sRelationName);
                    // Table is the referenced table in column 3 and ForeignTable the referencing
                    // table in column 1.
                    oCDALRelation.Table = dr.ItemArray[3].ToString();
                    oCDALRelation.ForeignTable = dr.ItemArray[1].ToString();
                    // Each field pairs the referencing column name with the referenced column
                    // name, taken from columns 2 and 4.
                    CDAL_Field oField = new CDAL_Field(dr.ItemArray[2].ToString(), dr.ItemArray[4].ToString());
                    oCDALRelation.Fields.Add(oField, oField.Name, omissing, omissing);
                }
                else
                {
                    CDAL_Field oField = new CDAL_Field(dr.ItemArray[2].ToString(), dr.ItemArray[4].ToString());
                    oCDALRelation.Fields.Add(oField, oField.Name, omissing, omissing);
                }
            }

            // The last relation is never followed by a change of name, so it is added after the
            // loop; on an empty result this is skipped and an empty collection returns.
            oCollection.Add(oCDALRelation, oCDALRelation.Name, omissing, omissing);
        }

        return oCollection;
	}
	catch (Exception e)
	{
        throw new Exception("Error in Relations: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  RelationsDAO
//
//  Read the relation information of the database and return a CDAL_Relations object.
//
//  Parameters
//      Connection String.
//
//  Returns
//      Relations object
//
//////////////////////////////////////////////////////////////////////////////
public static CDAL_Relations RelationsDAO(string pvsConnectionString)
{
    try
	{
        CDAL_Relations oCDALRelations = new CDAL_Relations();

        CDAL_Relation oCDALRelation = new CDAL_Relation();

        DataTable dtListRelations = new DataTable();

        string sRelationName = "";

        object omissing = System.Reflection.Missing.Value;


        dtListRelations = ListRelations(pvsConnectionString);

        if (dtListRelations.Rows.Count > 0)
        {
            foreach (DataRow dr in dtListRelations.Rows)
            {
                if (dr.ItemArray[0].ToString() != sRelationName)
                {
                    if (sRelationName != "")
                    {
                        // Same grouping as Relations, but finished relations are appended to a
                        // CDAL_Relations object instead of being added to a keyed VBA collection.
                        oCDALRelations.Append(oCDALRelation);
                    }
                    sRelationName = dr.ItemArray[0].ToString();
                    oCDALRelation = new CDAL_Relation(sRelationName);
                    oCDALRelation.Table = dr.ItemArray[3].ToString();
                    oCDALRelation.ForeignTable = dr.ItemArray[1].ToString();
                    CDAL_Field oField = new CDAL_Field(dr.ItemArray[2].ToString(), dr.ItemArray[4].ToString());
                    oCDALRelation.Fields.Add(oField, oField.Name, omissing, omissing);
                }
                else
                {
                    CDAL_Field oField = new CDAL_Field(dr.ItemArray[2].ToString(), dr.ItemArray[4].ToString());
                    oCDALRelation.Fields.Add(oField, oField.Name, omissing, omissing);
                }
            }

            // Appends the final relation, which the loop itself never flushes.
            oCDALRelations.Append(oCDALRelation);
        }

        return oCDALRelations;
	}
	catch (Exception e)
	{
        throw new Exception("Error in RelationsDAO: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  TreeColumns
//
//  Add nodes to tree to represent user columns.
//
//  Parameters
//      Sql Server Connection String, User Name, TableID, tn
//
//  Returns
//      void
//
//////////////////////////////////////////////////////////////////////////////
public static void TreeColumns(string pvsSqlConnectionString, string pvsUserName, int priTableId, TreeNode tn)
{
	string		sColumnName =	null;
	TreeNode	tnColumn = null;

    try
	{
		SqlConnection	SQLconnection = new SqlConnection();

		SQLconnection.ConnectionString = pvsSqlConnectionString;

        SQLconnection.Open();
    
		SQLconnection.ChangeDatabase(pvsUserName);

        // The table id is an int, so the text built here holds only digits; colid order gives the
        // columns in their catalog order.
        SqlCommand		SQLcommand = new SqlCommand("select name from syscolumns where id = " + priTableId.ToString() + " order by colid", SQLconnection);

        SqlDataReader	SQLreader = SQLcommand.ExecuteReader();

        try
		{
            // One child node per column is added under the given table or view node, each plain
            // text with no Tag.
            while(SQLreader.Read())
			{
			    sColumnName = SQLreader.GetString(0);

				tnColumn = new TreeNode(sColumnName);
		
				tn.Nodes.Add(tnColumn);
	  		}
		}
		catch (Exception e)
		{
			throw new Exception("Error in TreeColumns: " + e.Message);
		}
		finally
		{
			SQLreader.Close();
			SQLconnection.Close();
		}
	}
	catch (Exception e)
	{
        throw new Exception("Error in TreeColumns: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  ListColumns
//
//  List to sql server tables and columns into a datatable.
//
//  Parameters
//      Sql Server Connection String
//
//  Returns
//      DataTable
//
//////////////////////////////////////////////////////////////////////////////
public static System.Data.DataTable ListColumns(string pvsConnectionString)
{
    DataTable result = new DataTable();
	
	try
	{
		// Two columns are both called "name"; the adapter renames the second to "name1", so
		// callers find the table name in "name" and the column name in "name1".
		string sCmd = "select o.name, c.name, c.xtype, c.length, c.xscale, c.colstat, c.isnullable, c.cdefault, c.colorder "
		            + "from sysobjects o "
					+ " inner join syscolumns c on c.id = o.id "
					+ " where o.xtype = 'U' "
					+ " order by o.name, c.colorder";
				
		// Runs in the connection string's database; only user tables are included, ordered by
		// table and column order.
		result = DataTableFill(pvsConnectionString, sCmd);
	}
	catch (Exception e)
	{
        throw new Exception("Error in ListColumns: " + e.Message);
	}

	return result;
}


//////////////////////////////////////////////////////////////////////////////
//  ListColumnNames
//
//  List to column names given data base name, schema name, table name.
//
//  Parameters
//      Sql Server Connection String, schema name, table name
//
//  Returns
//      Array of strings
//
//////////////////////////////////////////////////////////////////////////////
public static string[] ListColumnNames(string pvsConnectionString, string pvsSchemaName, string pvsTableName)
{
	ArrayList	arrColumns = new ArrayList();
	string[] result = new string[0];
	int i = 0;

    try
	{
		SqlConnection	SQLconnection = new SqlConnection(pvsConnectionString);
	
		SQLconnection.Open();

		SQLconnection.ChangeDatabase(pvsSchemaName);

		try
		{
			// The filter is on name alone with no xtype test, so a view with that name has its
			// columns listed as well; single quotes are doubled to stay inside the literal.
			string			sCmd = "select c.name from syscolumns c inner join sysobjects t on t.id = c.id where t.name = '" + (pvsTableName ?? "").Replace("'", "''") + "' order by c.colorder";
			SqlCommand		SQLcommand = new SqlCommand(sCmd, SQLconnection);

			try
			{
				SqlDataReader	SQLreader = SQLcommand.ExecuteReader();
	
				try
				{
        			while(SQLreader.Read())
					{
						if(!SQLreader.IsDBNull(0))
						{
							arrColumns.Add(SQLreader.GetString(0));
						}
					}
				}
				catch (Exception e)
				{
					throw new Exception("Error in ListColumnNames: " + e.Message);
				}
				finally
				{
					SQLreader.Close();
				}
			}
			catch (Exception e)
			{
				throw new Exception("Error in ListColumnNames: " + e.Message);
			}
		}
        catch (Exception e)
		{
			throw new Exception("Error in ListColumnNames: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
		
		if (arrColumns.Count > 0)
		{
			result = new string[arrColumns.Count];
			i = 0;

			for (; i < arrColumns.Count; i++)
			{
				result[i] = arrColumns[i].ToString();
			}
		}
		
		return result;
	}
	catch (Exception e)
	{
        throw new Exception("Error in ListColumnNames: " + e.Message);
	}
}

//////////////////////////////////////////////////////////////////////////////
//  GetColumnLength
//
//  Get column length int given database, schema, colname, tableid.
//
//  Parameters
//      Sql Server Connection String, schema name, columnname, tableid
//
//  Returns
//      Column Length
//
//////////////////////////////////////////////////////////////////////////////
public static int GetColumnLength(string pvsConnectionString, string pvsSchemaName, string pvsColumnName, int priTableId) 
{
	int result = 0;

    try
	{
		SqlConnection	SQLconnection = new SqlConnection(pvsConnectionString);
	
		SQLconnection.Open();

		SQLconnection.ChangeDatabase(pvsSchemaName);

		try
		{
			string			sCommand;
			SqlCommand		SQLcommand;
			SqlDataReader	SQLreader;
			
			// Matches one column of the table whose sysobjects id is given; the column name has
			// its single quotes doubled, and a null name throws NullReferenceException.
			sCommand = "select length from syscolumns where id = " + priTableId.ToString()
			         + " and name =" + "'" + pvsColumnName.Replace("'", "''") + "'";

            SQLcommand = new SqlCommand(sCommand, SQLconnection);

			try
			{
				SQLreader = SQLcommand.ExecuteReader();
	
			 	try
				{
        			while(SQLreader.Read())
					{
						if(!SQLreader.IsDBNull(0))
						{
							// syscolumns.length arrives as smallint and is read with GetInt16; a
							// decimal is converted; any other type leaves the result at 0, as do
							// no rows and NULL.
							switch (SQLreader.GetDataTypeName(0))
							{
								case "smallint":
									result = SQLreader.GetInt16(0);
									break;

								case "decimal":
									result = Convert.ToInt32(SQLreader.GetDecimal(0));
									break;
							}
						}
					}
				}
				catch (Exception e)
				{
					throw new Exception("Error in GetColumnLength: " + e.Message);
				}
				finally
				{
					SQLreader.Close();
				}
			}
			catch (Exception e)
			{
				throw new Exception("Error in GetColumnLength: " + e.Message);
			}
		}
        catch (Exception e)
		{
			throw new Exception("Error in GetColumnLength: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
		
		return result;
	}
	catch (Exception e)
	{
        throw new Exception("Error in GetColumnLength: " + e.Message);
	}
}

//////////////////////////////////////////////////////////////////////////////
//  GetTableName
//
//  Get Table Name given database, schema, tableid.
//
//  Parameters
//      Connection, schema name, tableid
//
//  Returns
//      Table Name
//
//////////////////////////////////////////////////////////////////////////////
public static string GetTableName(IDALConnection cn, string pvsSchemaName, int priTableId) 
{
    string result = null;

    try
	{
		SqlConnection	SQLconnection = new SqlConnection(cn.ConnectionString);
	
		SQLconnection.Open();

		SQLconnection.ChangeDatabase(pvsSchemaName);

		try
		{
			string			sCommand;
			SqlCommand		SQLcommand;
			SqlDataReader	SQLreader;
			
			// Only a user table with that id matches, so a view id or an unknown id returns null.
			sCommand = "select name from sysobjects where id = " + priTableId.ToString() + " and xtype = 'U' ";
		
            SQLcommand = new SqlCommand(sCommand, SQLconnection);

			try
			{
				SQLreader = SQLcommand.ExecuteReader();
	
			 	try
				{
        			// At most one row is expected; if several came back the last name read would
        			// be returned.
        			while(SQLreader.Read())
					{
						if(!SQLreader.IsDBNull(0))
						{
							result = SQLreader.GetString(0);
						}
					}
				}
				catch (Exception e)
				{
					throw new Exception("Error in GetTableName: " + e.Message);
				}
				finally
				{
					SQLreader.Close();
				}
			}
			catch (Exception e)
			{
				throw new Exception("Error in GetTableName: " + e.Message);
			}
		}
        catch (Exception e)
		{
			throw new Exception("Error in GetTableName: " + e.Message);
		}
		finally
		{
			SQLconnection.Close();
		}
		
		return result;
	}
	catch (Exception e)
	{
        throw new Exception("Error in GetTableName: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  TableExists
//
//  Check for existence of given table in database.
//
//  Parameters
//      Sql Server Connection String, table name
//
//  Return true if table exists.
//
//////////////////////////////////////////////////////////////////////////////
public static bool TableExists(string pvsConnectionString, string pvsTableName)
{
    try
	{
		int 	iResult;
	
		// Counts user tables with that exact name in the connection string's database; the name
		// has its single quotes doubled.
		string sCommand = "select count(*) from sysobjects where xtype = 'U' "
						+ "and name = '" + pvsTableName.Replace("'", "''") + "'";

        iResult = SqlCmdI(pvsConnectionString, sCommand);
    
		// SqlCmdI maps a NULL or missing result to 0, so any failure to count without an exception
		// reads as "table absent".
		if (iResult > 0)
	    {
			return true;
		}
		else
		{
			return false;
		}
	}
	catch (Exception e)
	{
		throw new Exception("Error in TableExists: " + e.Message);
	}
}

//////////////////////////////////////////////////////////////////////////////
//	ToSqlName
//
//	Place objects created by users that contain special characters inside brackets.
//
//  Parameters
//		pvsObjectName
//
//  Returns
//      Object name in brackets
//
//////////////////////////////////////////////////////////////////////////////
public static string ToSqlName(string pvsObjectName)
{
    string result = "";

    try
	{
		// A name containing "[" anywhere is taken as already delimited and returned unchanged, so
		// "[dbo].[T]" stays as given.
		if (pvsObjectName.IndexOf(SQL_LB,0) >= 0)
		{
			return pvsObjectName;
		}
		else
		{
			// Otherwise the name is wrapped in brackets, so "Order Details" becomes "[Order
			// Details]".
			result = SQL_LB + pvsObjectName.Replace("'","''") + SQL_RB;
		}
	}
	catch (Exception e)
	{
        throw new Exception("Error in ToSqlName: " + e.Message);
	}
	return result;
}
#region SqlCommands
//////////////////////////////////////////////////////////////////////////////
//	Update
//		
//  Execute SQL Update command
//
//  Parameters
//		pvsConnectionString, pvsTableName, prsPrimaryKeyNames, proPrimaryKeyValues, prsColumnNames, proColumnValues
//
//  Returns
//      void
//
//////////////////////////////////////////////////////////////////////////////
public static void Update(string pvsConnectionString, string pvsTableName, 
                          ref string[] prsPrimaryKeyNames, ref object[] proPrimaryKeyValues,
						  ref string[] prsColumnNames, ref object[] proColumnValues)
{
    try
	{
        int		iCnt;

        // The combined arrays hold the SET values first and the key values after them, indexed to
        // match the parameter numbers.
        string[] pNames = new string[proPrimaryKeyValues.Length + proColumnValues.Length];

        object[] pValues = new object[proPrimaryKeyValues.Length + proColumnValues.Length];

		// Mismatched name and value arrays are rejected before any SQL is built; the message
		// reaches the caller as "Error in Update: CDALSqlServer.Update: ...".
		if (prsPrimaryKeyNames.Length != proPrimaryKeyValues.Length)
		{
			throw(new Exception("CDALSqlServer.Update: Primary Key name and value array sizes must be the same."));	
		}
		if (prsColumnNames.Length != proColumnValues.Length)
		{
			throw(new Exception("CDALSqlServer.Update: Column name and value array sizes must be the same."));	
		}

        System.Text.StringBuilder sbCommand = new System.Text.StringBuilder("UPDATE " + CDALSqlServer.ToSqlName(pvsTableName) + " SET ");

		// SET columns take parameters @param0 to @param(n-1) in order; with columns Name and Qty
		// this writes "[Name] = @param0,[Qty] = @param1".
		for (iCnt = 0; iCnt < proColumnValues.Length; iCnt++)
		{
			pNames[iCnt] = "@param" + iCnt.ToString().Trim();
			pValues[iCnt] = proColumnValues[iCnt];
			if (iCnt == 0)
			{
			    sbCommand.Append(ToSqlName(prsColumnNames[iCnt])  + " = " + pNames[iCnt]);
			}
			else
			{
				sbCommand.Append("," + ToSqlName(prsColumnNames[iCnt])  + " = " + pNames[iCnt]);
			}
		}

		sbCommand.Append(" WHERE ");

		// Key parameters continue the numbering after the columns; with two columns and key Id the
		// full text is "UPDATE [T] SET [Name] = @param0,[Qty] = @param1 WHERE Id = @param2", key
		// names being written as given without ToSqlName.
		for (iCnt = 0; iCnt < proPrimaryKeyValues.Length; iCnt++)
		{
			pNames[iCnt + proColumnValues.Length] = "@param" + (iCnt + proColumnValues.Length).ToString().Trim();
			pValues[iCnt + proColumnValues.Length] = proPrimaryKeyValues[iCnt];
			if (iCnt == 0)
			{
			    // Several keys are joined with AND, each compared for equality; with no keys the
			    // text ends in "WHERE " and the server rejects it.
			    sbCommand.Append(prsPrimaryKeyNames[iCnt]  + " = " + pNames[iCnt + proColumnValues.Length]);
			}
			else
			{
				sbCommand.Append(" AND " + prsPrimaryKeyNames[iCnt]  + " = " + pNames[iCnt + proColumnValues.Length]);
			}
		}

        // ExecuteWP binds pNames[i] to pValues[i], turning any null value into DBNull.Value.
        CDALSqlServer.ExecuteWP(pvsConnectionString, sbCommand.ToString(), ref pNames, ref pValues);
	}
	catch (Exception e)
	{
        throw new Exception("Error in Update: " + e.Message);
	}
}


//////////////////////////////////////////////////////////////////////////////
//  Insert
//
//  Execute SQL Insert command.
//
//  Parameters
//		pvsConnectionString, pvsTableName, prsColumnNames, proColumnValues
//
//  Returns
//      void
//
//////////////////////////////////////////////////////////////////////////////
public static void Insert(string pvsConnectionString, string pvsTableName, ref string[] prsColumnNames, ref object[] proColumnValues)
{
    try
	{
	    int    iCnt;

        // Parameter names are sized by the column names array while the loops run over the values
        // array, so the two must be the same length: fewer names throws here, more names makes
        // ExecuteWP fail on the missing value.
        string[] pNames = new string[prsColumnNames.Length];
  
        System.Text.StringBuilder sbCommand = new System.Text.StringBuilder("INSERT INTO " + CDALSqlServer.ToSqlName(pvsTableName) + " ( ");

        // Column list and placeholders are built in two passes with the same order, so column i
        // always pairs with @param(i).
        for (iCnt = 0; iCnt < proColumnValues.Length; iCnt++)
		{
			if (iCnt == 0)
			{
                sbCommand.Append(ToSqlName(prsColumnNames[iCnt]));
			}
			else
			{
				sbCommand.Append("," + ToSqlName(prsColumnNames[iCnt]));
			}
            
			pNames[iCnt] = "@param" + iCnt.ToString().Trim();
		}

		sbCommand.Append(") VALUES ( ");

		// With columns A and B the finished text is "INSERT INTO [T] ( [A],[B]) VALUES (
		// @param0,@param1 )".
		for (iCnt = 0; iCnt < proColumnValues.Length; iCnt++)
		{
			if (iCnt == 0)
			{
			    sbCommand.Append(pNames[iCnt]);
			}
			else
			{
				sbCommand.Append("," + pNames[iCnt]);
			}
		}

		sbCommand.Append(" )");

        // The caller's values array is passed straight through without copying; ExecuteWP only
        // reads it.
        CDALSqlServer.ExecuteWP(pvsConnectionString, sbCommand.ToString(), ref pNames, ref proColumnValues);
	}
	catch (Exception e)
	{
        throw new Exception("Error in Insert: " + e.Message);
	}
}

#endregion
		#endregion
	}
}
