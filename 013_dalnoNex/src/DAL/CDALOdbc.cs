/*
 * Static ODBC helpers that each take a connection string and SQL text, open their own
 * OdbcConnection, and return the result in one fixed shape. That shape is a DataSet or DataTable
 * with schema, nothing for a non-query, a typed scalar, or a list or sorted list built from the
 * first one or two columns. The command-based methods create the connection before an inner try,
 * so that try's finally can close it whatever happens; the adapter-based methods leave opening and
 * closing to the adapter. Every nesting level rewraps errors as "Error in <method> : <message>",
 * so one failure surfaces with the prefix repeated once per level it passes through.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.Odbc;

namespace dalnoNex.DAL
{
    /// <summary>
    /// No access modifier, so the class is internal to its assembly; every other member is static,
    /// so instances hold no state.
    /// </summary>
    class CDALOdbc
    {
        public CDALOdbc()
        {
        }

        /// <summary>
        /// Returns the records of a Sql Query. 
        /// </summary>
        /// <param name="sConnectString">string</param>
        /// <param name="sSqlQuery">string</param>
        /// <returns>DataSet</returns>
        public static DataSet GetDataSet(string sConnectString, string sSqlQuery)
        {
            // FillSchema runs first with SchemaType.Mapped, so the table structure and column
            // types exist before Fill adds rows. MissingSchemaAction.Add then lets Fill add any
            // columns the schema pass did not create, without key information. The adapter opens
            // and closes the closed connection itself for each of the two calls.
            DataSet ds = new DataSet();

            try
            {
                // Create an ODBC connection
                OdbcConnection MyConnection = new OdbcConnection(sConnectString);

                // Create an ODBC data adapter using the query and connection objects.
                OdbcDataAdapter MyCommand = new OdbcDataAdapter(sSqlQuery, MyConnection);

                //required to make AcceptChanges work! SQL SELECT statement
                //must return a primary key field!
                MyCommand.MissingSchemaAction = MissingSchemaAction.Add;

                //the FillSchema method creates the tables and columns
                MyCommand.FillSchema(ds, SchemaType.Mapped);

                // Fill the table with dataset
                MyCommand.Fill(ds);

                // Returns the DataSet holding the table or tables the query produced.
                return ds;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Execute a Sql Query
        /// </summary>
        /// <param name="sConnectString">string</param>
        /// <param name="sSqlQuery">string</param>
        /// <returns>DataTable</returns>
        public static DataTable DataTableFill(string sConnectString, string sSqlQuery)
        {
            // Same pattern as GetDataSet, but into one DataTable and with AddWithKey, which also
            // carries the source's primary key into dataTable.PrimaryKey when the SELECT returns
            // the key columns.
            DataTable dataTable = new DataTable();

            try
            {
                // Create an ODBC connection.
                OdbcConnection MyConnection = new OdbcConnection(sConnectString);

                // Create an ODBC data adapter using the query and connection objects.
                OdbcDataAdapter MyCommand = new OdbcDataAdapter(sSqlQuery, MyConnection);

                //required to make AcceptChanges work! SQL SELECT statement
                //must return a primary key field!
                MyCommand.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                //the FillSchema method creates the tables and columns
                MyCommand.FillSchema(dataTable, SchemaType.Mapped);

                // Fill the table with dataset
                MyCommand.Fill(dataTable);

                return dataTable;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Executes a Sql Statement
        /// </summary>
        /// <param name="sConnectString">string</param>
        /// <param name="sCommand">string</param>        
        public static void Execute(string sConnectString, string sCommand)
        {
            try
            {
                // Created outside the inner try so that its finally can always reach it; Close on
                // a connection that never opened does nothing.
                OdbcConnection MyConnection = new OdbcConnection(sConnectString);
                try
                {
                    OdbcCommand MyCommand = new OdbcCommand(sCommand, MyConnection);
                    // Open comes after the command is built but before ExecuteNonQuery, which
                    // needs an open connection.
                    MyConnection.Open();
                    // The affected-row count that ExecuteNonQuery returns is discarded.
                    MyCommand.ExecuteNonQuery();
                }

                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                }
                finally
                {
                    MyConnection.Close();
                }
            }

            catch (Exception ex)
            {
                // An inner failure passes through both handlers and arrives as "Error in Execute :
                // Error in Execute : <message>".
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Executes an SQL statement with parameters.
        /// </summary>
        /// <param name="pvsConnectString">string</param>
        /// <param name="pvsCommand">string</param>
        /// <param name="prsParameterNamesV">string Array</param>
        /// <param name="proParameterValuesV">object Array</param>
        public static void ExecuteWP(string pvsConnectString, string pvsCommand, ref string[] prsParameterNamesV, ref object[] proParameterValuesV)
        {
            // Same open-run-close pattern as Execute, adding one OdbcParameter per array entry
            // before running; neither array is reassigned, even though both are passed by ref.
            try
            {
                OdbcConnection MyConnection = new OdbcConnection(pvsConnectString);
                try
                {
                    OdbcCommand MyCommand = new OdbcCommand(pvsCommand, MyConnection);
                    MyConnection.Open();
                    // Runs to the upper bound of the names array, so the values array must have at
                    // least as many elements or indexing throws. ODBC binds parameters by position
                    // to ? markers, so the order of the two arrays must match the order of the
                    // markers in the command text. Example: names {"@a","@b"} with values {1,"x"}
                    // bind 1 to the first marker and "x" to the second.
                    for (int iIndex = 0; iIndex <= prsParameterNamesV.GetUpperBound(0); iIndex++)
                    {
                        // Each name is paired with the value at the same index.
                        OdbcParameter MyParameter = new OdbcParameter(prsParameterNamesV[iIndex], proParameterValuesV[iIndex]);
                        MyCommand.Parameters.Add(MyParameter);
                    }
                    MyCommand.ExecuteNonQuery();
                }

                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                }
                finally
                {
                    MyConnection.Close();
                }
            }

            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Executes a SQL Query that should return a scalar (single) Integer value.
        /// </summary>
        /// <param name="sConnectString">string</param>
        /// <param name="sCommand">string</param>
        /// <returns>Integer</returns>
        public static int SqlCmdI(string sConnectString, string sCommand)
        {

            // Returns 0 when the query yields no rows or when the first column of the first row is
            // NULL; only that single value is read.
            int iData = 0;
            try
            {
                OdbcConnection MyConnection = new OdbcConnection(sConnectString);
                try
                {
                    OdbcCommand MyCommand = new OdbcCommand(sCommand, MyConnection);
                    MyConnection.Open();

                    try
                    {
                        OdbcDataReader MyDataReader = MyCommand.ExecuteReader();

                        // Call Read before accessing data.
                        if (MyDataReader.HasRows)
                        {
                            // HasRows only tells whether rows exist, so Read is still needed to
                            // move onto the first row before any Get call.
                            MyDataReader.Read();
                            //Some Output Types Do not support Nulls!
                            //test for Null
                            if (MyDataReader.IsDBNull(0))
                            {
                                iData = 0;
                            }
                            else
                            {
                                // Test for the data type
                                switch (MyDataReader.GetDataTypeName(0))
                                {
                                    // Type names come from the driver; for "NUMBER" the value is
                                    // read directly as a 32-bit integer.
                                    case "NUMBER":
                                        {
                                            iData = MyDataReader.GetInt32(0);
                                            break;
                                        }

                                    // For "integer unsigned" the value is read as a 64-bit integer
                                    // and then cast to int.
                                    case "integer unsigned":
                                        {
                                            iData = (int)MyDataReader.GetInt64(0);
                                            break;
                                        }

                                    default:
                                        {
                                            // Any other type goes through Convert.ToInt32, which
                                            // rounds fractional values to the nearest integer with
                                            // ties to even (2.5 gives 2, 3.5 gives 4) and parses
                                            // numeric strings such as "42".
                                            iData = Convert.ToInt32(MyDataReader.GetValue(0));
                                            break;
                                        }

                                }
                            }
                        }
                        // Call Close when done reading.
                        MyDataReader.Close();

                    }

                    catch (Exception ex)
                    {
                        throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                    }
                }

                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                }
                finally
                {
                    MyConnection.Close();
                }
            }

            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
            // Reached only on success; every error path has already thrown.
            return iData;
        }

        /// <summary>
        /// Executes a SQL Query that should return a scalar (single) Numeric value.
        /// </summary>
        /// <param name="pvsConnectString">string</param>
        /// <param name="pvsCommand">string</param>
        /// <returns>Decimal</returns>
        public static decimal SqlCmdN(string pvsConnectString, string pvsCommand)
        {
            // Starts at 0 and stays 0 for DBNull, for the null that ExecuteScalar returns when
            // there are no rows, and for any type not listed below, such as a string.
            decimal iData = 0;
            object vData = new object();

            try
            {
                OdbcConnection MyConnection = new OdbcConnection(pvsConnectString);
                try
                {
                    OdbcCommand MyCommand = new OdbcCommand(pvsCommand, MyConnection);
                    MyConnection.Open();
                    // ExecuteScalar reads only the first column of the first row.
                    vData = MyCommand.ExecuteScalar();
                    if (vData is System.DBNull)
                    {
                        iData = 0;
                    }
                    else if (vData is decimal)
                    {
                        // Decimal values are unboxed directly.
                        iData = (decimal)vData;
                    }
                    else if (vData is int || vData is long || vData is short || vData is byte || vData is double || vData is float)
                    {
                        // The other listed numeric types are converted with Convert.ToDecimal; for
                        // example, a double 1.25 becomes 1.25m.
                        iData = Convert.ToDecimal(vData);
                    }

                }

                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                }
                finally
                {
                    MyConnection.Close();
                }
            }

            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
            return iData;
        }

        /// <summary>
        /// Executes a SQL Query that should return a scalar (single) String value.
        /// </summary>
        /// <param name="pvsConnectString">string</param>
        /// <param name="pvsCommand">string</param>
        /// <returns>string</returns>
        public static string SqlCmdS(string pvsConnectString, string pvsCommand)
        {
            string sData = null;
            try
            {
                OdbcConnection MyConnection = new OdbcConnection(pvsConnectString);
                try
                {
                    OdbcCommand MyCommand = new OdbcCommand(pvsCommand, MyConnection);
                    MyConnection.Open();
                    // The null-conditional returns null when there are no rows, while a NULL
                    // column value gives DBNull's ToString, an empty string, so the two cases can
                    // be told apart.
                    sData = MyCommand.ExecuteScalar()?.ToString();
                }

                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                }
                finally
                {
                    MyConnection.Close();
                }

                return sData;
            }

            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Executes a SQL Query that should return a sinlge date value.
        /// </summary>
        /// <param name="pvsConnectString">string</param>
        /// <param name="pvsCommand">string</param>
        /// <returns>DateTime</returns>
        public static DateTime SqlCmdDT(string pvsConnectString, string pvsCommand)
        {

            DateTime dtData;
            // Initial value only; on success the converted query result replaces it.
            dtData = System.DateTime.MinValue;
            try
            {
                OdbcConnection MyConnection = new OdbcConnection(pvsConnectString);
                try
                {
                    OdbcCommand MyCommand = new OdbcCommand(pvsCommand, MyConnection);
                    MyConnection.Open();
                    // Convert.ToDateTime returns DateTime.MinValue for the null of an empty
                    // result, parses strings with the current culture, and throws
                    // InvalidCastException for a NULL column (DBNull).
                    dtData = Convert.ToDateTime(MyCommand.ExecuteScalar());
                }
                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);

                }
                finally
                {
                    MyConnection.Close();
                }

                return dtData;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Returns an Array of String Values from the first field of the record set front a SQL Statement
        /// </summary>
        /// <param name="pvsConnectString">string</param>
        /// <param name="pvsCommand">string</param>
        /// <returns>ArrayList</returns>
        public static ArrayList SqlCmdA(string pvsConnectString, string pvsCommand)
        {
            // Collects column 0 of every row, in order. That column must hold non-NULL strings,
            // because GetString raises an exception otherwise and the whole call fails.
            ArrayList aResult = new ArrayList();

            try
            {
                OdbcConnection MyConnection = new OdbcConnection(pvsConnectString);
                try
                {
                    OdbcCommand MyCommand = new OdbcCommand(pvsCommand, MyConnection);
                    MyConnection.Open();
                    OdbcDataReader MyDataReader;
                    MyDataReader = MyCommand.ExecuteReader();

                    try
                    {
                        // Read returns false after the last row, so an empty result yields an
                        // empty list.
                        while (MyDataReader.Read())
                        {
                            aResult.Add(MyDataReader.GetString(0));
                        }
                    }

                    catch (Exception ex)
                    {
                        throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                    }
                }

                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                }
                finally
                {
                    MyConnection.Close();
                }
            }

            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
            return aResult;
        }

        /// <summary>
        /// Returns an Arraylist of CFlexListEntry Records 
        /// </summary>
        /// <param name="pvsConnectString">string</param>
        /// <param name="pvsCommand">string</param>
        /// <returns>arraylist</returns>
        public static ArrayList SqlCmdFX(string pvsConnectString, string pvsCommand)
        {
            // Builds one CFlexListEntry per row from the first two columns. Label comes from
            // column 0; Data is -1 when column 1 is NULL, the integer when the driver reports
            // "NUMBER" or the field type is int, and -2 for any other type. Example: rows ("Red",
            // 3), ("Blue", NULL) and ("Green", a non-int 2.5) give Data 3, -1 and -2.
            ArrayList aResult = new ArrayList();
            CFlexListEntry LE;

            aResult.Clear();
            try
            {
                OdbcConnection MyConnection = new OdbcConnection(pvsConnectString);
                try
                {
                    OdbcCommand MyCommand = new OdbcCommand(pvsCommand, MyConnection);
                    MyConnection.Open();
                    try
                    {
                        OdbcDataReader MyDataReader = MyCommand.ExecuteReader();
                        if (MyDataReader.HasRows)
                        {
                            while (MyDataReader.Read())
                            {
                                LE = new CFlexListEntry();
                                // A row whose column 0 is NULL is still added, with neither Label
                                // nor Data assigned here.
                                if (!MyDataReader.IsDBNull(0))
                                {
                                    LE.Label = MyDataReader.GetString(0);
                                    if (MyDataReader.IsDBNull(1))
                                    {
                                        LE.Data = -1;
                                    }
                                    else if (MyDataReader.GetDataTypeName(1) == "NUMBER" || MyDataReader.GetFieldType(1) == typeof(int))
                                    {
                                        LE.Data = MyDataReader.GetInt32(1);
                                    }
                                    else
                                    {
                                        LE.Data = -2;
                                    }
                                }
                                aResult.Add(LE);
                            }
                        }
                        // The reader is closed here, before the finally closes the connection.
                        MyDataReader.Close();
                    }

                    catch (Exception ex)
                    {
                        throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                    }
                }

                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);

                }
                finally
                {
                    MyConnection.Close();
                }
            }

            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
            return aResult;
        }

        /// <summary>
        /// Returns an Arraylist of CListEntry Records     
        /// </summary>
        /// <param name="pvsConnectString">string</param>
        /// <param name="pvsCommand">string</param>
        /// <returns>arraylist</returns>

        public static ArrayList SqlCmdLE(string pvsConnectString, string pvsCommand)
        {
            // Same row mapping as SqlCmdFX but into CListEntry: column 0 goes to Name, and column
            // 1 goes to ID with the same -1 and -2 markers.
            ArrayList aResult = new ArrayList();
            CListEntry LE = new CListEntry();

            aResult.Clear();
            try
            {
                OdbcConnection MyConnection = new OdbcConnection(pvsConnectString);
                try
                {
                    OdbcCommand MyCommand = new OdbcCommand(pvsCommand, MyConnection);
                    MyConnection.Open();
                    try
                    {
                        OdbcDataReader MyDataReader = MyCommand.ExecuteReader();
                        if (MyDataReader.HasRows)
                        {
                            while (MyDataReader.Read())
                            {
                                LE = new CListEntry();
                                if (!MyDataReader.IsDBNull(0))
                                {
                                    LE.Name = MyDataReader.GetString(0);
                                    if (MyDataReader.IsDBNull(1))
                                    {
                                        LE.ID = -1;
                                    }
                                    else if (MyDataReader.GetDataTypeName(1) == "NUMBER" || MyDataReader.GetFieldType(1) == typeof(int))
                                    {
                                        LE.ID = MyDataReader.GetInt32(1);
                                    }
                                    else
                                    {
                                        LE.ID = -2;
                                    }
                                }
                                // Added even when column 0 is NULL, with Name and ID left as the
                                // CListEntry constructor set them.
                                aResult.Add(LE);
                            }
                        }
                        MyDataReader.Close();
                    }

                    catch (Exception ex)
                    {
                        throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                    }
                }

                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);

                }
                finally
                {
                    MyConnection.Close();
                }
            }

            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
            return aResult;
        }

        /// <summary>
        ///  Returns an Sorted List with Integer Values 
        ///  List Should have two fields with a string(varchar) a int (number) 
        /// </summary>
        /// <param name="pvsConnectString">string</param>
        /// <param name="pvsCommand">string</param>
        /// <returns>sortedlist</returns>
        public static System.Collections.SortedList SqlCmdSI(string pvsConnectString, string pvsCommand)
        {
            // Builds a SortedList keyed by column 0, with column 1 read as a 32-bit integer and
            // stored as its string form; for example, 7 becomes "7". Keys are kept in the order of
            // the default comparer. A repeated key makes SortedList.Add throw ArgumentException,
            // failing the whole call, and a NULL in either column makes the typed Get call fail.
            SortedList slXList = new SortedList();
            string sKey = null;
            string sValue = null;
            int iValue = 0;

            try
            {
                OdbcConnection MyConnection = new OdbcConnection(pvsConnectString);
                try
                {
                    OdbcCommand MyCommand = new OdbcCommand(pvsCommand, MyConnection);
                    MyConnection.Open();
                    OdbcDataReader MyDataReader;
                    MyDataReader = MyCommand.ExecuteReader();

                    try
                    {
                        while (MyDataReader.Read())
                        {
                            sKey = MyDataReader.GetString(0);
                            iValue = MyDataReader.GetInt32(1);
                            sValue = iValue.ToString();
                            slXList.Add(sKey, sValue);
                        }
                        MyDataReader.Close();
                    }

                    catch (Exception ex)
                    {
                        throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                    }
                }

                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                }
                finally
                {
                    MyConnection.Close();
                }
            }

            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
            return slXList;
        }

        /// <summary>
        /// Returns an SortedList with String Values 
        /// </summary>
        /// <param name="pvsConnectString">string</param>
        /// <param name="pvsCommand">string</param>
        /// <returns>sortedlist</returns>
        public static SortedList SqlCmdSS(string pvsConnectString, string pvsCommand)
        {
            // Like SqlCmdSI, but both columns must be strings and the value is stored unchanged;
            // duplicate keys and NULLs fail the call in the same way.
            SortedList slXList = new SortedList();
            string sKey = null;
            string sValue = null;

            try
            {
                OdbcConnection MyConnection = new OdbcConnection(pvsConnectString);
                try
                {
                    OdbcCommand MyCommand = new OdbcCommand(pvsCommand, MyConnection);
                    MyConnection.Open();
                    OdbcDataReader MyDataReader;
                    MyDataReader = MyCommand.ExecuteReader();

                    try
                    {
                        while (MyDataReader.Read())
                        {
                            sKey = MyDataReader.GetString(0);
                            sValue = MyDataReader.GetString(1);
                            slXList.Add(sKey, sValue);
                        }
                        MyDataReader.Close();
                    }

                    catch (Exception ex)
                    {
                        throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);

                    }
                }

                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);

                }
                finally
                {
                    MyConnection.Close();
                }
            }

            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }

            return slXList;
        }
    }
}
