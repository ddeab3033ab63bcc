/*
 * Wraps System.Data.OracleClient in static helpers that run SQL against an Oracle database and
 * return the result in a ready-made shape: a DataSet or DataTable, a single int, decimal, string
 * or date, an ArrayList, or a SortedList of key/value pairs. Most public query methods take a
 * connection string, open their own OracleConnection, run one statement and close the connection
 * again, so no state is shared between calls. A second group reads the SYS.ALL_* dictionary views
 * to list schemas, tables, views and columns, either as flat lists or as WinForms TreeNode
 * hierarchies built by treeSchemas, which calls treeTables and treeViews, which in turn call
 * treeColumns, all over one open connection. Most failures are rethrown as a plain Exception whose
 * message is prefixed with "Error in <method> : ", and nested handlers can add that prefix more
 * than once. The ConnectString overloads build the connection strings these methods expect.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using System.Windows.Forms;
using System.Data.OracleClient;
using dalnoNex.IDAL;



namespace dalnoNex.DAL
{
    /// <summary>
    /// Static Oracle helpers plus two instance members. The static methods cannot read the
    /// Connection property; each one builds its own OracleConnection from the string it is given or
    /// uses the connection passed in.
    /// </summary>
    class CDALMsOracle
    {

        /// <summary>
        /// Opening and closing delimiters that ToSqlName puts around an object name. Both are a
        /// double quote, the character Oracle uses for quoted identifiers.
        /// </summary>
        const string SQL_LB = "\"";
        const string SQL_RB = "\"";
        /// <summary>
        /// Backing field for Connection. It is only stored and returned through the property;
        /// nothing in this class creates or opens it.
        /// </summary>
        private IDALConnection _Connection;
        public IDALConnection Connection
        {
            get { return _Connection; }
            set { _Connection = value; }
        }




        /// <summary>
        /// Does nothing. An instance is needed only for ToSqlName and the Connection property.
        /// </summary>
        public CDALMsOracle()
        {
        }



        /// <summary>
        /// Runs a query and returns a new DataSet with one table that holds both the result's
        /// schema and its rows. No explicit Open is needed: the data adapter opens the closed
        /// connection for each Fill call and closes it again afterwards. On any error the
        /// connection is left to the adapter and the message is rethrown with this method's name in
        /// front.
        /// </summary>
        public static DataSet GetDataSet( string pvsConnectString, string pvsSqlQuery)
        {
            DataSet dsA = new DataSet();
            OracleConnection ocA;
            OracleDataAdapter odaA;
            try
            {
                ocA = new OracleConnection( pvsConnectString);
                odaA = new OracleDataAdapter( pvsSqlQuery, ocA);
                // If the result has columns that the schema step did not create, they are added to
                // the table rather than being dropped or causing an error.
                odaA.MissingSchemaAction = MissingSchemaAction.Add;
                // FillSchema runs first and creates the table with its column types and any key
                // information. Fill then loads the rows into that schema, so typed columns exist
                // even when the query returns no rows.
                odaA.FillSchema(dsA, SchemaType.Mapped);
                odaA.Fill(dsA);
                return dsA;
            }
            catch (Exception excA)
            {
                // MethodBase.GetCurrentMethod().Name gives this method's own name, so the caller
                // sees "Error in GetDataSet : <driver message>". Only the message text is carried
                // into the new exception.
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
            }
        }



        /// <summary>
        /// One-argument form that forwards the server with a fixed database name of "master". It
        /// returns the same string as the two-argument overload.
        /// </summary>
        public static string ConnectString(string pvsServer)
        {
            string sRet = "";
            try
            {
                sRet = ConnectString(pvsServer, "master");
                return sRet;
            }
            catch (Exception excA)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
            }
        }



        /// <summary>
        /// Builds a connection string for operating-system authentication. For example, server
        /// "ORCL" gives "integrated security=yes;data source=ORCL;". No User Id or Password keys
        /// are added.
        /// </summary>
        public static string ConnectString(string pvsServer, string pvsDatabase)
        {
            string sRet = "";
            try
            {
                // "integrated security=yes" tells the Oracle client to log on with the current
                // Windows identity rather than with a user name and password.
                sRet = "integrated security=yes;data source=" + pvsServer + ";";
                return sRet;
            }
            catch (Exception excA)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
            }
        }



        /// <summary>
        /// Builds a connection string with explicit credentials. There is no try block here, so a
        /// null user name or password throws NullReferenceException from Trim straight to the
        /// caller, with no prefix added. For example, ("DB1", "", "u1", "p1") gives "data
        /// source=DB1;User Id=u1;Password=p1".
        /// </summary>
        public static string ConnectString(string pvsServer, string pvsDatabase, string pvsUserName, string pvsPassword)
        {
            string sRet = "";
            sRet = "data source=" + pvsServer + ";";
            // Blank or whitespace-only names are left out entirely. A name that passes the check
            // is appended as given, surrounding spaces included.
            if (pvsUserName.Trim().Length > 0)
            {
                sRet = sRet + "User Id=" + pvsUserName + ";";
            }
            if (pvsPassword.Trim().Length > 0)
            {
                // Password is the last key, so it has no trailing semicolon, and the driver
                // accepts the string without one.
                sRet = sRet + "Password=" + pvsPassword;
            }
            return (sRet);
        }




        /// <summary>
        /// Same steps as GetDataSet, but fills a single DataTable. FillSchema sets the column types
        /// before Fill adds the rows, and the adapter opens and closes the connection itself.
        /// </summary>
        public static DataTable DataTableFill(string pvsConnectString, string pvsSqlQuery)
        {
            DataTable dtA = new DataTable();
            OracleConnection ocA;
            OracleDataAdapter odaA;
            try
            {
                ocA = new OracleConnection(pvsConnectString);
                odaA = new OracleDataAdapter(pvsSqlQuery, ocA);
                odaA.MissingSchemaAction = MissingSchemaAction.Add;
                odaA.FillSchema(dtA, SchemaType.Mapped);
                odaA.Fill(dtA);
                return (dtA);
            }
            catch (Exception excA)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
            }
        }



        /// <summary>
        /// Runs a statement that returns no rows, such as an INSERT, UPDATE, DELETE or DDL command,
        /// on a connection opened just for this call. The affected-row count that ExecuteNonQuery
        /// returns is discarded.
        /// </summary>
        public static void Execute(string pvsConnectString, string pvsCommand)
        {
            OracleCommand ocmdA;
            OracleConnection ocA;
            try
            {
                // The connection is created before the inner try so that the finally block always
                // has an object to close. A bad connection string fails here and is wrapped once,
                // by the outer catch. Failures in Open or ExecuteNonQuery are wrapped by both
                // catches, so the message reads "Error in Execute : Error in Execute : ...".
                ocA = new OracleConnection( pvsConnectString);
                try
                {
                    ocmdA = new OracleCommand( pvsCommand, ocA);
                    ocA.Open();
                    ocmdA.ExecuteNonQuery();
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    // Runs on success and on failure. Closing a connection that never opened does
                    // not throw, so the cleanup is the same either way.
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
        }



        /// <summary>
        /// Runs a parameterised non-query. Names and values are paired by index. The arrays are
        /// passed by ref but are only read here, and their contents are unchanged after the call.
        /// </summary>
        public static void ExecuteWP(string pvsConnectString, string pvsCommand,
                                        ref string[] prsParameterNamesV, ref object[] proParameterValuesV)
        {
            OracleCommand ocmdA;
            OracleConnection ocA;
            OracleParameter prmA;
            int iA;
            try
            {

                ocA = new OracleConnection(pvsConnectString);
                try
                {
                    ocmdA = new OracleCommand(pvsCommand, ocA);
                    ocA.Open();
                    // The loop goes from 0 to the last index of the names array. An empty names
                    // array adds no parameters. A values array shorter than the names array throws
                    // IndexOutOfRangeException, which the handlers wrap twice, and extra values
                    // are ignored. For example, names {":A", ":B"} with values {1, "x"} add two
                    // parameters, in that order.
                    for (iA = 0; iA <= prsParameterNamesV.GetUpperBound(0); iA++)
                    {
                        // The two-argument OracleParameter constructor takes the parameter type
                        // from the .NET type of the value. The value is never concatenated into
                        // the command text.
                        prmA = new OracleParameter(prsParameterNamesV[iA], proParameterValuesV[iA]);
                        ocmdA.Parameters.Add(prmA);
                    }
                    ocmdA.ExecuteNonQuery();
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
        }



        /// <summary>
        /// Returns column 0 of the first row as an int. It returns 0 when there are no rows, when
        /// the value is NULL, or when the column is not an Oracle NUMBER. Any further rows and
        /// columns are ignored.
        /// </summary>
        public static int SqlCmdI(string pvsConnectString, string pvsCommand)
        {
            int iRet = 0;
            OracleCommand ocmdA;
            OracleConnection ocA;
            OracleDataReader odrA;
            try
            {
                ocA = new OracleConnection(pvsConnectString);
                try
                {
                    ocmdA = new OracleCommand(pvsCommand, ocA);
                    ocA.Open();
                    try
                    {
                        odrA = ocmdA.ExecuteReader();
                        // Only the first row is read, even if the query returns more.
                        if (odrA.HasRows)
                        {
                            odrA.Read();
                            if (odrA.IsDBNull(0))
                            {
                                iRet = 0;
                            }
                            else
                            {
                                // The database type name is checked before GetInt32, so a VARCHAR2
                                // or DATE column gives 0 rather than a cast error.
                                if (odrA.GetDataTypeName(0) == "NUMBER")
                                {
                                    iRet = odrA.GetInt32(0);
                                }
                            }
                        }
                        // Reached only when nothing has thrown. On an error the reader is not
                        // closed here, and the connection Close in the finally block ends it
                        // instead.
                        odrA.Close();
                    }
                    catch (OracleException excS)
                    {
                        throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excS.Message);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
                // Runs after the finally block has closed the connection, so the value is returned
                // from an already closed connection.
                return iRet;
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
        }



        /// <summary>
        /// Scalar helper for a connection the caller has already opened. It neither opens nor
        /// closes the connection. When ExecuteScalar returns null because there are no rows,
        /// ToString throws, and the error comes back wrapped with this method's name.
        /// </summary>
        private static int iSqlCmd2(OracleConnection oc, string sCommand)
        {
            OracleCommand OC;
            int iRet;
            string sResult = "0";
            try
            {
                OC = new OracleCommand(sCommand, oc);
                sResult = OC.ExecuteScalar().ToString();
            }
            catch (Exception excA)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
            }
            // Result text "Null" gives -1. Any other text goes through Convert.ToInt32, for
            // example "42" gives 42. That conversion is outside the try, so a FormatException or
            // OverflowException reaches the caller without the "Error in" prefix.
            if (sResult == "Null")
            {
                iRet = -1;
            }
            else
            {
                iRet = Convert.ToInt32( sResult);
            }
            return ( iRet);
        }



        /// <summary>
        /// Returns the first column of the first row as a decimal, on a connection opened just for
        /// this call. NULL gives 0. Any other value that is not boxed as a decimal also leaves the
        /// initial 0, and so does a null result when there are no rows.
        /// </summary>
        public static decimal SqlCmdN(string pvsConnectString, string pvsCommand)
        {
            decimal nRet = 0;
            // This placeholder object is always replaced by the ExecuteScalar result before it is
            // read.
            object oRet = new object();
            OracleCommand ocmdA;
            OracleConnection ocA;
            try
            {
                ocA = new OracleConnection( pvsConnectString);
                try
                {
                    ocmdA = new OracleCommand( pvsCommand, ocA);
                    ocA.Open();
                    oRet = ocmdA.ExecuteScalar();
                    // DBNull is tested first. The "is Decimal" test then accepts only a boxed
                    // decimal, so an int or string result falls through without a cast error.
                    if (oRet is DBNull)
                    {
                        nRet = 0;
                    }
                    else if (oRet is Decimal)
                    {
                        nRet = (Decimal)oRet;
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            return nRet;
        }



        /// <summary>
        /// Returns the first column of the first row as text, or null. The connection is opened for
        /// this call and closed in the finally block.
        /// </summary>
        public static string SqlCmdS(string pvsConnectString, string pvsCommand)
        {
            string sRet = null;
            OracleCommand ocmdA;
            OracleConnection ocA;
            try
            {
                ocA = new OracleConnection( pvsConnectString);
                try
                {
                    ocmdA = new OracleCommand( pvsCommand, ocA);
                    ocA.Open();
                    // The ?. operator makes an empty result set, where ExecuteScalar returns null,
                    // give null. A database NULL arrives as DBNull, whose ToString is the empty
                    // string, so callers see null for "no row" and "" for "NULL value".
                    sRet = ocmdA.ExecuteScalar()?.ToString();
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            return sRet;
        }



        /// <summary>
        /// Returns the first scalar of the query as a DateTime. The connection is opened for the
        /// call and closed in the finally block.
        /// </summary>
        public static DateTime SqlCmdDT(string pvsConnectString, string pvsCommand)
        {
            DateTime dtRet = new DateTime();
            OracleCommand ocmdA;
            OracleConnection ocA;
            try
            {
                ocA = new OracleConnection(pvsConnectString);
                try
                {
                    ocmdA = new OracleCommand(pvsCommand, ocA);
                    ocA.Open();
                    // Convert.ToDateTime turns a null result (no rows) into DateTime.MinValue. A
                    // DBNull result throws InvalidCastException, which the handlers wrap twice. A
                    // string result is parsed using the current culture.
                    dtRet = Convert.ToDateTime( ocmdA.ExecuteScalar());

                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            return dtRet;
        }



        /// <summary>
        /// String scalar helper for an already open connection owned by the caller. As in SqlCmdS,
        /// it returns null when there are no rows and "" for a NULL value.
        /// </summary>
        private static string sSqlCmd2(OracleConnection oc, string pvsCommand)
        {
            OracleCommand OC;
            string sRet = null;
            try
            {
                OC = new OracleCommand(pvsCommand, oc);
                sRet = OC.ExecuteScalar()?.ToString();
            }
            catch (Exception excA)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
            }
            return sRet;
        }


        /// <summary>
        /// Collects column 0 of every row into an ArrayList of strings, skipping NULLs. A query
        /// with no rows gives an empty list, never null.
        /// </summary>
        public static ArrayList SqlCmdA(string pvsConnectString, string pvsCommand)
        {
            ArrayList alRet = new ArrayList();
            OracleCommand ocmdA;
            OracleDataReader odrA;
            OracleConnection ocA;

            alRet.Clear();
            try
            {
                ocA = new OracleConnection( pvsConnectString);
                try
                {
                    ocmdA = new OracleCommand( pvsCommand, ocA);
                    ocA.Open();
                    try
                    {
                        odrA = ocmdA.ExecuteReader();
                        // The reader is closed only inside this block. With no rows, the
                        // connection Close in the finally block ends the reader instead.
                        if (odrA.HasRows)
                        {
                            while (odrA.Read())
                            {
                                if (!odrA.IsDBNull(0))
                                {
                                    // GetString needs a character column. A NUMBER column throws
                                    // InvalidCastException, which is not an OracleException, so
                                    // none of the three handlers here catch it. It reaches the
                                    // caller unwrapped after the finally block has closed the
                                    // connection.
                                    alRet.Add( odrA.GetString(0));
                                }
                            }
                            odrA.Close();
                        }
                    }
                    catch (OracleException excS)
                    {
                        throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excS.Message);
                    }
                }
                catch (OracleException excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (OracleException exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            return alRet ;
        }



        /// <summary>
        /// Turns a two-column query into an ArrayList of CListEntry. Column 0 gives Name and column
        /// 1 gives ID. Each row adds exactly one entry, in reader order.
        /// </summary>
        public static ArrayList SqlCmdLE(string pvsConnectString, string pvsCommand)
        {
            ArrayList alRet = new ArrayList();
            OracleCommand ocmdA;
            OracleDataReader odrA;
            OracleConnection ocA;
            CListEntry cblA;
            alRet.Clear();
            try
            {
                ocA = new OracleConnection(pvsConnectString);
                try
                {
                    ocmdA = new OracleCommand(pvsCommand, ocA);
                    ocA.Open();
                    try
                    {
                        odrA = ocmdA.ExecuteReader();
                        if (odrA.HasRows)
                        {
                            while (odrA.Read())
                            {
                                // A new entry is created for every row, including rows whose
                                // column 0 is NULL.
                                cblA = new CListEntry();
                                // When column 0 is NULL, the entry is still added, but neither
                                // Name nor ID is assigned here. Column 1 is only read when column
                                // 0 has a value.
                                if (!odrA.IsDBNull(0))
                                {
                                    cblA.Name = odrA.GetString(0);
                                    // ID codes: -1 for a NULL column 1, the number itself for an
                                    // Oracle NUMBER, and -2 for any other type. For example, row
                                    // ('Red', 7) gives ID 7, ('Red', NULL) gives -1, and ('Red',
                                    // 'x') gives -2. A NUMBER that does not fit in an int makes
                                    // GetInt32 throw, and the error is wrapped by the handlers.
                                    if (odrA.IsDBNull(1))
                                    {
                                        cblA.ID = -1;
                                    }
                                    else if (odrA.GetDataTypeName(1) == "NUMBER")
                                    {
                                        cblA.ID = odrA.GetInt32(1);
                                    }
                                    else
                                    {
                                        cblA.ID = -2;
                                    }
                                }
                                alRet.Add(cblA);
                            }
                        }
                        odrA.Close();
                    }
                    catch (Exception excA)
                    {
                        throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            return alRet;
        }



        /// <summary>
        /// Same row handling as SqlCmdLE, but fills CFlexListEntry, with column 0 in Label and
        /// column 1 in Data, using the same -1 (NULL) and -2 (not NUMBER) codes. Rows whose column
        /// 0 is NULL are still added without Label or Data being set.
        /// </summary>
        public static ArrayList SqlCmdFX(string pvsConnectString, string pvsCommand)
        {
            ArrayList alRet = new ArrayList();
            OracleCommand ocmdA;
            OracleDataReader odrA;
            OracleConnection ocA;
            CFlexListEntry fxlA;

            alRet.Clear();
            try
            {
                ocA = new OracleConnection(pvsConnectString);
                try
                {
                    ocmdA = new OracleCommand(pvsCommand, ocA);
                    ocA.Open();
                    try
                    {
                        odrA = ocmdA.ExecuteReader();
                        if (odrA.HasRows)
                        {
                            while (odrA.Read())
                            {
                                fxlA = new CFlexListEntry();
                                if (!odrA.IsDBNull(0))
                                {
                                    fxlA.Label = odrA.GetString(0);
                                    if (odrA.IsDBNull(1))
                                    {
                                        fxlA.Data = -1;
                                    }
                                    else if (odrA.GetDataTypeName(1) == "NUMBER")
                                    {
                                        fxlA.Data = odrA.GetInt32(1);
                                    }
                                    else
                                    {
                                        fxlA.Data = -2;
                                    }
                                }
                                alRet.Add(fxlA);
                            }
                        }
                        odrA.Close();
                    }
                    catch (Exception excA)
                    {
                        throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            return alRet;
        }



        /// <summary>
        /// Builds a SortedList that maps the string in column 0 to the integer in column 1, with
        /// the integer stored as its decimal text. Entries are ordered by key with the default
        /// comparer, whatever order the rows arrive in.
        /// </summary>
        public static SortedList SqlCmdSI(string pvsConnectString, string pvsCommand)
        {
            SortedList slRet = new SortedList();
            string sKey = null;
            string sData = null;
            int iData = 0;
            OracleCommand ocmdA;
            OracleConnection ocA;
            OracleDataReader odrA;

            try
            {

                ocA = new OracleConnection(pvsConnectString);
                try
                {
                    ocmdA = new OracleCommand(pvsCommand, ocA);
                    ocA.Open();
                    // ExecuteReader runs outside the innermost try, so its errors are wrapped
                    // twice, not three times.
                    odrA = ocmdA.ExecuteReader();
                    try
                    {
                        while (odrA.Read())
                        {
                            // There is no NULL check. GetString or GetInt32 on a NULL throws, and
                            // the whole call fails with no partial list returned.
                            sKey = odrA.GetString(0);
                            iData = odrA.GetInt32(1);
                            sData = iData.ToString();
                            // SortedList.Add rejects a key that is already present. A query that
                            // returns the same key twice fails with a wrapped ArgumentException.
                            // For example, rows ('B', 2) and ('A', 10) give A→"10" and B→"2".
                            slRet.Add( sKey, sData);
                        }
                        odrA.Close();
                    }
                    catch (Exception excA)
                    {
                        throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            return slRet;
        }



        /// <summary>
        /// Same as SqlCmdSI, but both columns are read as strings. Both must be character columns
        /// with no NULLs, and duplicate keys make the call fail.
        /// </summary>
        public static SortedList SqlCmdSS(string pvsConnectString, string pvsCommand)
        {
            SortedList slRet = new SortedList();
            string sKey = null;
            string sData = null;
            OracleCommand ocmdA;
            OracleConnection ocA;
            OracleDataReader odrA;

            try
            {

                ocA = new OracleConnection(pvsConnectString);
                try
                {
                    ocmdA = new OracleCommand(pvsCommand, ocA);
                    ocA.Open();
                    odrA = ocmdA.ExecuteReader();
                    try
                    {
                        while (odrA.Read())
                        {
                            sKey = odrA.GetString(0);
                            sData = odrA.GetString(1);
                            slRet.Add( sKey, sData);
                        }
                        odrA.Close();
                    }
                    catch (Exception excA)
                    {
                        throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            return slRet;
        }



        /// <summary>
        /// Adds one child node per schema under tn. Each schema node gets a "Tables" node and a
        /// "Views" node, each of which holds one node per object, and each object node holds one
        /// node per column. The whole tree is read over a single connection opened here.
        /// </summary>
        public static void treeSchemas(string pvsConnectString, TreeNode tn)
        {
            TreeNode tnA = null;
            try
            {
                string sUserName;
                // The connection is opened here and is shared with treeTables, treeViews and
                // treeColumns. Those methods issue their own queries while this reader is still
                // reading schema names.
                OracleConnection ocA = new OracleConnection();
                ocA.ConnectionString = pvsConnectString;
                ocA.Open();
                // Lists every user visible in ALL_USERS except SYS and SYSTEM. DISTINCT keeps each
                // name once, and with no ORDER BY the schema nodes appear in whatever order the
                // database returns.
                OracleCommand ocmdA = new OracleCommand("select distinct username from SYS.ALL_USERS where username is NOT null and username  not in ( 'SYS', 'SYSTEM' )", ocA);
                OracleDataReader odrA = ocmdA.ExecuteReader();
                try
                {
                    while (odrA.Read())
                    {
                        sUserName = odrA.GetString(0);
                        tnA = new TreeNode(sUserName);
                        // Schema nodes copy the parent's Tag so that handlers can tell which
                        // connection a node came from. Only the "Tables" nodes copy it further
                        // down; view, table and column nodes do not get a Tag.
                        tnA.Tag = tn.Tag;
                        tn.Nodes.Add(tnA);
                        // For each schema, tables are added before views, so "Tables" is always
                        // the first child of a schema node and "Views" the second.
                        treeTables(ocA, sUserName, tnA);
                        treeViews(ocA, sUserName, tnA);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    // The reader is closed before the connection in every case where the loop was
                    // reached, including after an error.
                    odrA.Close();
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
        }



        /// <summary>
        /// Returns the same schema list as treeSchemas, as a string array. NULL names are skipped.
        /// Errors are wrapped once at each nesting level, up to four times.
        /// </summary>
        public static string[] ListSchemas(string pvsConnectionString)
        {
            ArrayList alSchemas = new ArrayList();
            string[] sRet = new String[0];
            int i;
            try
            {
                OracleConnection ocA = new OracleConnection( pvsConnectionString);
                ocA.Open();
                try
                {
                    OracleCommand ocmdA = new OracleCommand("select distinct username from SYS.ALL_USERS where username is NOT null and username  not in ( 'SYS', 'SYSTEM' )", ocA);
                    try
                    {
                        OracleDataReader odrA = ocmdA.ExecuteReader();
                        try
                        {
                            while (odrA.Read())
                            {
                                if (!odrA.IsDBNull(0))
                                {
                                    alSchemas.Add(odrA.GetString(0));
                                }
                            }
                        }
                        catch (Exception excA)
                        {
                            throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                        }
                        finally
                        {
                            odrA.Close();
                        }
                    }
                    catch (Exception excA)
                    {
                        throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            // The array is built after the connection is closed. With no schemas the method
            // returns the zero-length array created at the start, never null.
            if (alSchemas.Count > 0)
            {
                sRet = new String[alSchemas.Count];
                for (i=0;i<alSchemas.Count;i++)
                {
                    sRet[i] = alSchemas[i].ToString();
                }
            }
            return sRet;
        }



        /// <summary>
        /// Adds a "Tables" node under the schema node and one child per table owned by the schema,
        /// each filled with its columns. It uses the caller's open connection and does not close
        /// it.
        /// </summary>
        private static void treeTables(OracleConnection oc, string pvsSchemaName, TreeNode tn)
        {
            string sTableName = null;
            TreeNode tnA = null;
            try
            {
                OracleCommand ocmdA = new OracleCommand("select distinct table_name from SYS.ALL_TABLES where owner = :pOwner", oc);
                // The owner is bound as the :pOwner parameter value, not placed in the SQL text,
                // so it is compared exactly as given. Dictionary names are usually upper case, so
                // "hr" does not match "HR".
                ocmdA.Parameters.AddWithValue("pOwner", pvsSchemaName);
                OracleDataReader odrA = ocmdA.ExecuteReader();
                try
                {
                    // The "Tables" node is added before the loop, so it appears even for a schema
                    // with no tables. It copies the schema node's Tag, but the table nodes under
                    // it do not.
                    TreeNode tnTables = new TreeNode("Tables");
                    tnTables.Tag = tn.Tag;
                    tn.Nodes.Add(tnTables);
                    while (odrA.Read())
                    {
                        sTableName = odrA.GetString(0);
                        tnA = new TreeNode(sTableName);
                        tnTables.Nodes.Add(tnA);
                        // Each table's columns are read on the same connection while this reader
                        // is still open.
                        treeColumns(oc, pvsSchemaName, sTableName, tnA);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    odrA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
        }



        /// <summary>
        /// Returns the table names of one schema as a string array, skipping NULLs. With no tables
        /// it returns an empty array, not null.
        /// </summary>
        public static string[] ListTables(string pvsConnectionString, string pvsSchemaName)
        {
            ArrayList alTables = new ArrayList();
            string[] sRet = new String[0];
            int i;
            try
            {
                OracleConnection ocA = new OracleConnection(pvsConnectionString);
                ocA.Open();
                try
                {
                    OracleCommand ocmdA = new OracleCommand("select distinct table_name from SYS.ALL_TABLES where owner = :pOwner", ocA);
                    ocmdA.Parameters.AddWithValue("pOwner", pvsSchemaName);
                    try
                    {
                        OracleDataReader odrA = ocmdA.ExecuteReader();
                        try
                        {
                            while (odrA.Read())
                            {
                                if (!odrA.IsDBNull(0))
                                {
                                    alTables.Add(odrA.GetString(0));
                                }
                            }
                        }
                        catch (Exception excA)
                        {
                            throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                        }
                        finally
                        {
                            odrA.Close();
                        }
                    }
                    catch (Exception excA)
                    {
                        throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            if (alTables.Count > 0)
            {
                sRet = new String[alTables.Count];

                for (i=0;i<alTables.Count;i++)
                {
                    sRet[i] = alTables[i].ToString();
                }
            }
            return sRet;
        }



        /// <summary>
        /// Returns one CFlexListEntry per table in the schema, holding the name in Label. The
        /// result is an ArrayList, even when it is empty.
        /// </summary>
        public static ArrayList ListTablesFX(string pvsConnectionString, string pvsSchemaName)
        {
            ArrayList alTables = new ArrayList();
            try
            {
                OracleConnection ocA = new OracleConnection( pvsConnectionString);
                ocA.Open();
                try
                {
                    OracleCommand ocmdA = new OracleCommand("select distinct table_name from SYS.ALL_TABLES where owner = :pOwner", ocA);
                    ocmdA.Parameters.AddWithValue("pOwner", pvsSchemaName);
                    try
                    {
                        OracleDataReader odrA = ocmdA.ExecuteReader();
                        try
                        {
                            CFlexListEntry fxlA;
                            while (odrA.Read())
                            {
                                fxlA = new CFlexListEntry();
                                if (!odrA.IsDBNull(0))
                                {
                                    fxlA.Label = odrA.GetString(0);
                                    // Data is always 0 here. NULL names are skipped, whereas
                                    // SqlCmdFX still adds an entry for a NULL label.
                                    fxlA.Data = 0;
                                   alTables.Add(fxlA);                                
                                }
                            }
                        }
                        catch (Exception excA)
                        {
                            throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                        }
                        finally
                        {
                            odrA.Close();
                        }
                    }
                    catch (Exception excA)
                    {
                        throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            return alTables;
        }



        /// <summary>
        /// Adds a "Views" node under tn and one child per view owned by the schema, each filled
        /// with its columns, on the caller's open connection. Unlike treeTables, this method does
        /// not copy the parent's Tag onto the "Views" node.
        /// </summary>
        public static void treeViews(OracleConnection oc, string pvsUserName, TreeNode tn)
        {
            string sTableName = null;
            TreeNode tnA = null;
            try
            {
                OracleCommand ocmdA = new OracleCommand("select distinct view_name from SYS.ALL_VIEWS where owner = :pOwner", oc);
                ocmdA.Parameters.AddWithValue("pOwner", pvsUserName);
                OracleDataReader odrA = ocmdA.ExecuteReader();
                try
                {
                    TreeNode tnTables = new TreeNode("Views");
                    tn.Nodes.Add(tnTables);
                    while (odrA.Read())
                    {
                        sTableName = odrA.GetString(0);
                        tnA = new TreeNode(sTableName);
                        tnTables.Nodes.Add(tnA);
                        // ALL_TAB_COLUMNS lists view columns as well as table columns, so the same
                        // column reader serves both.
                        treeColumns(oc, pvsUserName, sTableName, tnA);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    odrA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
        }



        /// <summary>
        /// Returns the view names of a schema as an ArrayList of strings, skipping NULLs. The table
        /// and column lists above return string arrays instead.
        /// </summary>
        public static ArrayList ListViews(string pvsConnectionString, string pvsSchemaName)
        {
            ArrayList alViews = new ArrayList();
            try
            {
                OracleConnection ocA = new OracleConnection(pvsConnectionString);
                ocA.Open();
                try
                {
                    OracleCommand ocmdA = new OracleCommand("select distinct view_name from SYS.ALL_VIEWS where owner = :pOwner", ocA);
                    ocmdA.Parameters.AddWithValue("pOwner", pvsSchemaName);
                    try
                    {
                        OracleDataReader odrA = ocmdA.ExecuteReader();
                        try
                        {
                            while (odrA.Read())
                            {
                                if (!odrA.IsDBNull(0))
                                {
                                    alViews.Add(odrA.GetString(0));
                                }
                            }
                        }
                        catch (Exception excA)
                        {
                            throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                        }
                        finally
                        {
                            odrA.Close();
                        }
                    }
                    catch (Exception excA)
                    {
                        throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            return alViews;
        }



        /// <summary>
        /// Adds one leaf node per column of the given table or view under tn, using the caller's
        /// open connection. An object with no columns, or a name that matches nothing, adds no
        /// nodes.
        /// </summary>
        public static void treeColumns(OracleConnection oc, string pvsUserName, string pvsObjName, TreeNode tn)
        {
            string sColName = null;
            TreeNode tnA = null;
            try
            {
                // Both owner and table are fixed by the WHERE clause, so the ORDER BY effectively
                // sorts by column_id alone. Columns therefore appear in their definition order
                // rather than alphabetically.
                OracleCommand ocmdA = new OracleCommand("select column_name from SYS.ALL_TAB_COLUMNS " +
                                                            "where owner = :pOwner " +
                                                            "and table_name = :pTable " +
                                                            "order by owner,table_name,column_id",
                                                            oc);
                ocmdA.Parameters.AddWithValue("pOwner", pvsUserName);
                ocmdA.Parameters.AddWithValue("pTable", pvsObjName);
                OracleDataReader odrA = ocmdA.ExecuteReader();
                try
                {
                    while (odrA.Read())
                    {
                        sColName = odrA.GetString(0);
                        tnA = new TreeNode(sColName);
                        tn.Nodes.Add(tnA);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    odrA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
        }



        /// <summary>
        /// Returns the column names of one table or view in definition order, as a string array.
        /// With no match it returns an empty array.
        /// </summary>
        public static string[] ListColumns(string pvsConnectionString, string pvsSchemaName, string pvsObjName)
        {
            ArrayList alCols = new ArrayList();
            string[] sRet = new String[0];
            int i;
            try
            {
                OracleConnection ocA = new OracleConnection(pvsConnectionString);
                ocA.Open();
                try
                {
                    OracleCommand ocmdA = new OracleCommand("select column_name from SYS.ALL_TAB_COLUMNS " +
                                                            "where owner = :pOwner " +
                                                            "and table_name = :pTable " +
                                                            "order by owner,table_name,column_id",
                                                            ocA);
                    ocmdA.Parameters.AddWithValue("pOwner", pvsSchemaName);
                    ocmdA.Parameters.AddWithValue("pTable", pvsObjName);
                    try
                    {
                        OracleDataReader odrA = ocmdA.ExecuteReader();
                        try
                        {
                            while (odrA.Read())
                            {
                                if (!odrA.IsDBNull(0))
                                {
                                    alCols.Add(odrA.GetString(0));
                                }
                            }
                        }
                        catch (Exception excA)
                        {
                            throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                        }
                        finally
                        {
                            odrA.Close();
                        }
                    }
                    catch (Exception excA)
                    {
                        throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                    }
                }
                catch (Exception excA)
                {
                    throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
                }
                finally
                {
                    ocA.Close();
                }
            }
            catch (Exception exc)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exc.Message);
            }
            if (alCols.Count > 0)
            {
                sRet = new String[alCols.Count];

                for (i=0;i<alCols.Count;i++)
                {
                    sRet[i] = alCols[i].ToString();
                }
            }
            return sRet;
        }



        /// <summary>
        /// Wraps a name in double quotes for use in SQL text. Oracle matches quoted identifiers
        /// case-sensitively, so the name must have the exact case it has in the dictionary views.
        /// </summary>
        public string ToSqlName(string pvsObjectName)
        {
            string sRet = "";
            try
            {
                // For example, ORDERS becomes "ORDERS" with the quotes included. A null name is
                // concatenated as an empty string, which gives two quote characters.
                sRet = SQL_LB + pvsObjectName + SQL_RB;
            }
            catch (Exception excA)
            {
                throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + excA.Message);
            }
            return sRet;
        }



    }  // end class
} // end namespace
