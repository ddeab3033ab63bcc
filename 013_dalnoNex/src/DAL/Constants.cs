/*
 * Gives callers one static entry point for database work in which the first argument, a
 * ProviderTypes value, picks the class that does the work: CDALSqlServer, CDALOleDB or CDALOdbc.
 * Each dispatch method runs a switch on that value, forwards the connection string and the other
 * arguments unchanged, and returns what the provider class returns. SqlServer reaches every
 * operation, OleDb and ODBC reach only some, and every other value ends in an exception. Nothing
 * is stored between calls, because the connection string travels with each call, so the methods
 * need no set-up and may be called in any order. The class also holds shared enums and three text
 * helpers that inspect a SQL SELECT string without touching a database.
 */
using System;
using System.Collections;

using System.Runtime.InteropServices;
using System.Data;
using System.Collections.Generic;
using System.Windows.Forms;
using VBA;

namespace dalnoNex.DAL
{
    /// <summary>
    /// AutoDual makes COM interop generate a dual class interface from the public instance members.
    /// Static members never appear on that interface, so the static methods below are reachable
    /// only from .NET code.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class Constants
    {
        /// <summary>
        /// Values are powers of two, apart from NONE and iNullProvider, but the enum has no Flags
        /// attribute. Every switch in this class compares against exactly one member, so an OR-ed
        /// value such as SqlServer | OleDb (20) falls into the default branch and is reported as an
        /// unknown provider type.
        /// </summary>
        public enum ProviderTypes
        {
            /// <summary>
            /// NONE matches no case in any switch. ConnectString(NONE, ...), for example, throws
            /// "Error in ConnectString: ConnectString: Unknown Provider Type NONE".
            /// </summary>
            NONE        = 0,
            DAO         = 1,
            MSOracle    = 2,
            SqlServer   = 4,
            MySQL       = 8,
            OleDb       = 16,
            ODBC        = 32,
            Oracle10    = 64,
            ODP         = 128,
            ADODB       = 256,
            Ddtek       = 512,
            Natives     = 1024,
            /// <summary>
            /// iNullProvider is the only negative member, and like NONE it reaches the default
            /// branch of every dispatch method.
            /// </summary>
            iNullProvider = -1,
        }

        /// <summary>
        /// The underlying type is short, so a cast from int needs an explicit narrowing. Members
        /// are not in numeric order, and the numbers are not consecutive: 13 and 14 have no name.
        /// </summary>
        public enum DataTypeEnum : short
        {
            dbTypeNotSet    = -1,
            dbBigInt        = 16,
            dbBinary        = 9,
            dbBoolean       = 1,
            dbByte          = 2,
            dbChar          = 18,
            dbCurrency      = 5,
            /// <summary>
            /// dbDate and dbDateTime share the value 8, so they compare equal, and Enum.ToString on
            /// 8 may return either name. Parse or compare by value, not by the text ToString
            /// produces.
            /// </summary>
            dbDate          = 8,
            dbDateTime      = 8,
            dbDecimal       = 20,
            dbDouble        = 7,
            dbFloat         = 21,
            dbGUID          = 15,
            dbInteger       = 3,
            dbLong          = 4,
            dbLongBinary    = 11,
            dbMemo          = 12,
            dbNumeric       = 19,
            dbSingle        = 6,
            dbText          = 10,
            dbTime          = 22,
            dbTimeStamp     = 23,
            dbVarBinary     = 17
        }

        /// <summary>
        /// The values are single bits apart from the shared 1, so attributes combine with | and are
        /// tested with &amp;. For example, dbAutoIncrField | dbUpdatableField is 48.
        /// </summary>
        public enum FieldAttributeEnum
        {
            dbAutoIncrField 	= 16,
            /// <summary>
            /// dbDescending and dbFixedField both equal 1, so a value of 1 cannot show which of the
            /// two was meant.
            /// </summary>
            dbDescending 	    = 1,
            dbFixedField	    = 1,
            dbHyperlinkField	= 32768,
            dbSystemField	    = 8192,
            dbUpdatableField	= 32,
            dbVariableField	= 2
        }

        /// <summary>
        /// A one-member enum holding the same number, 16, as FieldAttributeEnum.dbAutoIncrField.
        /// The two enums are distinct types, so a value of one needs a cast before it can be
        /// compared with the other.
        /// </summary>
        public enum DaoFieldsAttribute
        {
            dbAutoIncrField = 16
        }

        /// <summary>
        /// Bit values that can be OR-ed together: dbDescending | dbUnique gives 3.
        /// </summary>
        public enum DaoIndexFieldsAttribute
        {
            dbDescending    = 1,
            dbUnique        = 2
        }

        /// <summary>
        /// Broken is 0, so default(DALConnectionState) and an uninitialised field of this type both
        /// read as Broken, not Closed.
        /// </summary>
        public enum DALConnectionState
        {
            Broken      = 0,
            Closed      = 1,
            Connecting  = 2,
            Executing   = 3,
            Fetching    = 4,
            Open        = 5
        }

        /// <summary>
        /// A public parameterless constructor is what lets COM clients create the class. The class
        /// keeps no instance state, so every method below works the same without an instance.
        /// </summary>
        public Constants()
        {
        }

        /// <summary>
        /// Builds a connection string from server and database names alone. Only SqlServer produces
        /// a result, and the work is done by CDALSqlServer.ConnectString. Any exception from that
        /// call is caught below and rethrown as a plain Exception.
        /// </summary>
        public static string ConnectString(ProviderTypes pveProviderType, string pvsServer, string pvsDatabase)
        {
            string sConnectString = "";
            try
            {
                sConnectString = "";
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        sConnectString = CDALSqlServer.ConnectString(pvsServer, pvsDatabase);
                        break;
                    // OleDb and ODBC throw NotImplementedException, but the catch below turns it
                    // into a plain Exception. Callers cannot catch it by type, only read "Error in
                    // ConnectString: " followed by the inner message.
                    case ProviderTypes.OleDb:
                        throw new NotImplementedException();
                    case ProviderTypes.ODBC:
                        throw new NotImplementedException();
                    // For an unsupported value such as MySQL the inner message is "ConnectString:
                    // Unknown Provider Type MySQL", and after the catch wraps it the caller sees
                    // "Error in ConnectString: ConnectString: Unknown Provider Type MySQL".
                    default:
                        throw new Exception("ConnectString: Unknown Provider Type " + pveProviderType.ToString());
                }

                return sConnectString;
            }
            catch (Exception ex)
            {
                // The new Exception carries only the message text. It is built with no
                // InnerException, so the original exception type and stack trace are not passed on
                // to the caller.
                throw new Exception("Error in ConnectString: " + ex.Message);
            }
        }


        /// <summary>
        /// Same dispatch as the two-name overload, but the user and password are passed to
        /// CDALSqlServer as well. OleDb and ODBC again throw NotImplementedException, which reaches
        /// the caller wrapped.
        /// </summary>
        public static string ConnectString(ProviderTypes pveProviderType, string pvsServer, string pvsDatabase, string pvsUser, string pvsPassword)
        {
            string sConnectString = "";
            try
            {
                sConnectString = "";
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        sConnectString = CDALSqlServer.ConnectString(pvsServer, pvsDatabase, pvsUser, pvsPassword);
                        break;
                    case ProviderTypes.OleDb:
                        throw new NotImplementedException();
                    case ProviderTypes.ODBC:
                        throw new NotImplementedException();
                    default:
                        throw new Exception("ConnectString: Unknown Provider Type " + pveProviderType.ToString());
                }

                return sConnectString;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ConnectString: " + ex.Message);
            }
        }

        /// <summary>
        /// Reports whether the SQL text contains the word JOIN or UNION with a space on each side,
        /// ignoring case under the current culture. A null argument throws inside the try and
        /// reaches the caller as "Error in HasJoinOrUnion: " plus the runtime's message.
        /// </summary>
        public static bool HasJoinOrUnion(string pvsSqlSelect)
        {
            try
            {
                int iPosStart;
                // The search needs the literal spaces, so "a\nJOIN b" or ")JOIN(" is not found.
                // Any other " JOIN " counts, including one inside a string literal or a column
                // alias. Example: "SELECT * FROM a JOIN b" finds " JOIN " at index 15, so the
                // method returns true.
                iPosStart = pvsSqlSelect.IndexOf(" JOIN ", StringComparison.CurrentCultureIgnoreCase);

                // The test is > 0, not >= 0, so a match at index 0, which needs a leading space as
                // in " JOIN x", is treated as no match.
                if (iPosStart > 0)
                {
                    return true;
                }

                // Reached only when no JOIN was found. The same spacing rule and the same > 0 test
                // apply to UNION.
                iPosStart = pvsSqlSelect.IndexOf(" UNION ", StringComparison.CurrentCultureIgnoreCase);

                if (iPosStart > 0)
                {
                    return true;
                }
                return false;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in HasJoinOrUnion: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the text in front of the first "ORDER BY", ignoring case under the current
        /// culture, or the input unchanged when there is none. The result is not trimmed.
        /// </summary>
        public static string RemoveOrderBy(string pvsSqlSelect)
        {
            try
            {
                int iPosEnd;
                string sSqlWork;
                iPosEnd = pvsSqlSelect.Length;
                int iPosStart;
                // The first occurrence anywhere is taken, including one inside a subquery or a
                // string literal, and everything after it is dropped. The search is for one space
                // between the words, so "ORDER  BY" is not found and the input comes back
                // unchanged.
                iPosStart = pvsSqlSelect.IndexOf("ORDER BY", StringComparison.CurrentCultureIgnoreCase);

                // As in HasJoinOrUnion, a match at index 0 fails the > 0 test, so input that
                // begins with "ORDER BY" is returned whole.
                if (iPosStart > 0)
                {
                    // Example: "SELECT a FROM t ORDER BY a" has "ORDER BY" at index 16, so the
                    // result is "SELECT a FROM t ", keeping its trailing space.
                    sSqlWork = pvsSqlSelect.Substring(0, iPosStart);
                    return sSqlWork;
                }

                return pvsSqlSelect;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in RemoveOrderBy: " + ex.Message);
            }
        }

        /// <summary>
        /// Pulls the text between " FROM " and the next " WHERE ", or if there is no WHERE the next
        /// " ORDER BY ", or else the end of the string, and trims it. The text comes from the
        /// caller's string, so its case is kept. Returns "" when there is no " FROM ".
        /// </summary>
        public static string GetTableName(string pvsSqlSelect)
        {
            string sSqlSelectU;
            string sTableName = "";
            int iPosStart = -1;
            int iPosEnd = -1;

            try
            {
                // The search runs on an upper-case copy, but the Substring calls below cut the
                // original string at the positions found. This works because upper-casing is
                // expected to leave every character position in place.
                sSqlSelectU = pvsSqlSelect.ToUpper();

                // Find start of Table Name.
                iPosStart = sSqlSelectU.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase);

                // Only the first " FROM " counts. With a subquery in the select list, for example,
                // the text after the inner FROM is what gets returned.
                if (iPosStart > -1)
                {
                    // 6 is the length of " FROM ", so the search for " WHERE " begins right after
                    // it. A WHERE that comes earlier in the text, for instance inside a subquery
                    // in the select list, cannot end the name.
                    iPosEnd = sSqlSelectU.IndexOf(" WHERE ", (iPosStart + 6), StringComparison.OrdinalIgnoreCase);

                    // Find end of Table Name.
                    if (iPosEnd > -1)
                    {
                        // Example: in "SELECT * FROM Orders WHERE Id = 1", " FROM " is at index 8
                        // and " WHERE " at index 20. The length is 20 - 8 - 6 = 6, which gives
                        // "Orders".
                        sTableName = pvsSqlSelect.Substring(iPosStart + 6, (iPosEnd - iPosStart - 6)).Trim();
                    }
                    else
                    {
                        // With no WHERE, " ORDER BY " ends the name. Other clauses are not looked
                        // for, so "SELECT * FROM t GROUP BY x" returns "t GROUP BY x". A query
                        // with joins returns the whole join text, such as "a JOIN b ON ...".
                        iPosEnd = sSqlSelectU.IndexOf(" ORDER BY ", (iPosStart + 6), StringComparison.OrdinalIgnoreCase);

                        if (iPosEnd > -1)
                        {
                            sTableName = pvsSqlSelect.Substring(iPosStart + 6, (iPosEnd - iPosStart - 6)).Trim();
                        }
                        else
                        {
                            // The Table Name runs to the end of the string.
                            sTableName = pvsSqlSelect.Substring(iPosStart + 6).Trim();
                        }
                    }

                    
                }
                else
                {
                    // With no " FROM " found, for example in "SELECT 1" or when FROM is preceded
                    // by a newline, the result is the empty string and not null.
                    sTableName = "";
                }
                return sTableName;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in GetTableName: " + ex.Message);
            }
        }

        /// <summary>
        /// Builds a list of "display name|enum name" strings. Concatenation calls ToString on the
        /// enum, which gives its member name, so a caller can split each entry on '|' and parse the
        /// right side back into ProviderTypes.
        /// </summary>
        public static System.Collections.ArrayList ListProviderTypes()
        {
            System.Collections.ArrayList varProviders = new System.Collections.ArrayList();

            // Gives "MS Oracle|MSOracle", and the next line gives "SQL Server|SqlServer". Only
            // these two providers are listed, although other members exist and MSOracle is
            // rejected by most methods here.
            varProviders.Add("MS Oracle" + "|" + Constants.ProviderTypes.MSOracle);
            varProviders.Add("SQL Server" + "|" + Constants.ProviderTypes.SqlServer);

            return varProviders;
        }

        /// <summary>
        /// Returns the schema names from CDALOleDB or CDALSqlServer. ODBC throws
        /// NotSupportedException, and any other value gets the unknown-provider message, both
        /// wrapped as "Error in ListSchemas: ...".
        /// </summary>
        public static string[] ListSchemas(ProviderTypes pveProviderType, string pvsConnectionString)
        {
            try
            {
                string[] asSchemas = new string[0];

                switch (pveProviderType)
                {
                    case ProviderTypes.OleDb:
                        asSchemas = CDALOleDB.ListSchemas(pvsConnectionString);
                        break;
                    case ProviderTypes.SqlServer:
                        asSchemas = CDALSqlServer.ListSchemas(pvsConnectionString);
                        break;
                    case ProviderTypes.ODBC:
                        // NotSupportedException reaches the caller as a plain Exception whose
                        // message starts "Error in ListSchemas: ", so it cannot be caught by its
                        // own type.
                        throw new NotSupportedException();

                    default:
                        throw new Exception("ListSchemas: Unknown Provider Type " + pveProviderType.ToString());
                }

                return asSchemas;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ListSchemas: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns an ArrayList from the SqlServer or OleDb class for the given schema. The
        /// string-array form of the same request is ListTables below. ODBC is rejected with
        /// NotSupportedException.
        /// </summary>
        public static System.Collections.ArrayList ListTablesFX(ProviderTypes pveProviderType, string pvsConnectionString, string pvsSchemaName)
        {
            try
            {
                System.Collections.ArrayList asTables = new System.Collections.ArrayList();

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        asTables = CDALSqlServer.ListTablesFX(pvsConnectionString, pvsSchemaName);
                        break;
                    case ProviderTypes.OleDb:
                        asTables = CDALOleDB.ListTablesFX(pvsConnectionString, pvsSchemaName);
                        break;
                    case ProviderTypes.ODBC:
                        throw new NotSupportedException();
                    default:
                        throw new Exception("ListTablesFX: Unknown Provider Type " + pveProviderType.ToString());
                }

                return asTables;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ListTablesFX: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the table list as a string array from SqlServer or OleDb for the given schema.
        /// ODBC and unknown provider types throw, and the error arrives wrapped with the prefix
        /// "Error in ListTables: ".
        /// </summary>
        public static string[] ListTables(ProviderTypes pveProviderType, string pvsConnectionString, string pvsSchemaName)
        {
            try
            {
                string[] asTables = new string[0];

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        asTables = CDALSqlServer.ListTables(pvsConnectionString, pvsSchemaName);
                        break;
                    case ProviderTypes.OleDb:
                        asTables = CDALOleDB.ListTables(pvsConnectionString, pvsSchemaName);
                        break;
                    case ProviderTypes.ODBC:
                        throw new NotSupportedException();
                    default:
                        throw new Exception("ListTables: Unknown Provider Type " + pveProviderType.ToString());
                }

                return asTables;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ListTables: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the views of a schema as an ArrayList from SqlServer or OleDb. ODBC throws
        /// NotSupportedException and other values get the unknown-provider message, both wrapped.
        /// </summary>
        public static System.Collections.ArrayList ListViews(ProviderTypes pveProviderType, string pvsConnectionString, string pvsSchemaName)
        {
            try
            {
                System.Collections.ArrayList asViews = new System.Collections.ArrayList();

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        asViews = CDALSqlServer.ListViews(pvsConnectionString, pvsSchemaName);
                        break;
                    case ProviderTypes.OleDb:
                        asViews = CDALOleDB.ListViews(pvsConnectionString, pvsSchemaName);
                        break;
                    case ProviderTypes.ODBC:
                        throw new NotSupportedException();
                    default:
                        throw new Exception("ListViews: Unknown Provider Type " + pveProviderType.ToString());
                }

                return asViews;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ListViews: " + ex.Message);
            }
        }

        /// <summary>
        /// Takes only a connection string, with no schema or object name, and returns a DataTable
        /// that only CDALSqlServer supplies. Other providers throw.
        /// </summary>
        public static System.Data.DataTable ListColumns(ProviderTypes pveProviderType, string pvsConnectionString)
        {
            try
            {
                System.Data.DataTable moTable = new System.Data.DataTable();

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        moTable = CDALSqlServer.ListColumns(pvsConnectionString);
                        break;
                    case ProviderTypes.OleDb:
                        // The caller sees "Error in ListColumns: CDAL/OleDb.ListColumns()",
                        // because the catch passes on only the message.
                        throw new NotImplementedException("CDAL/OleDb.ListColumns()");
                    case ProviderTypes.ODBC:
                        throw new NotSupportedException();
                    default:
                        throw new Exception("ListColumns: Unknown Provider Type " + pveProviderType.ToString());
                }

                return moTable;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ListColumns: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the column names of one schema object. For OleDb the work goes to
        /// CDALOleDB.ListColumns, with a different name, which takes the same schema and object
        /// arguments.
        /// </summary>
        public static string[] ListColumnNames(ProviderTypes pveProviderType, string pvsConnectionString, string pvsSchemaName, string pvsObjectName)
        {
            try
            {
                string[] asTables = new string[0];

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        asTables = CDALSqlServer.ListColumnNames(pvsConnectionString, pvsSchemaName, pvsObjectName);
                        break;
                    case ProviderTypes.OleDb:
                        asTables = CDALOleDB.ListColumns(pvsConnectionString, pvsSchemaName, pvsObjectName);
                        break;
                    case ProviderTypes.ODBC:
                        throw new NotSupportedException();
                    default:
                        throw new Exception("ListColumnNames: Unknown Provider Type " + pveProviderType.ToString());
                }

                return asTables;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ListColumnNames: " + ex.Message);
            }
        }

        /// <summary>
        /// Supports SqlServer only. Even OleDb and ODBC, which other methods accept, reach the
        /// default branch and are reported as "Unknown Provider Type".
        /// </summary>
        public static System.Data.DataTable ListIndexes(ProviderTypes pveProviderType, string pvsConnectionString)
        {
            try
            {
                System.Data.DataTable moTable = new System.Data.DataTable();

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        moTable = CDALSqlServer.ListIndexes(pvsConnectionString);
                        break;
                    // The message reads "Unknown" even for a known member. For OleDb the caller
                    // sees "Error in ListIndexes: ListIndexes: Unknown Provider Type OleDb".
                    default:
                        throw new Exception("ListIndexes: Unknown Provider Type " + pveProviderType.ToString());
                }

                return moTable;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ListIndexes: " + ex.Message);
            }
        }

        /// <summary>
        /// This overload narrows the index list to one table. It has the same SqlServer-only
        /// dispatch and the same error text as the overload above.
        /// </summary>
        public static System.Data.DataTable ListIndexes(ProviderTypes pveProviderType, string pvsConnectionString, string pvsTableName)
        {
            try
            {
                System.Data.DataTable moTable = new System.Data.DataTable();

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        moTable = CDALSqlServer.ListIndexes(pvsConnectionString, pvsTableName);
                        break;
                    default:
                        throw new Exception("ListIndexes: Unknown Provider Type " + pveProviderType.ToString());
                }

                return moTable;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ListIndexes: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns a VBA.Collection built by CDALSqlServer.Indexes. Every other provider type
        /// throws.
        /// </summary>
        public static VBA.Collection Indexes(ProviderTypes pveProviderType, string pvsConnectionString)
        {
            VBA.Collection odicIndexes;
            VBACollectionFactory.CollectionFactory cf;
            try
            {
                // The COM collection factory is created before the switch runs. A failure there,
                // such as the COM class not being available, surfaces as "Error in Indexes: ..."
                // even for provider types that would otherwise be rejected.
                cf = new VBACollectionFactory.CollectionFactoryClass();
                odicIndexes = cf.NewVBACollection();

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        odicIndexes = CDALSqlServer.Indexes(pvsConnectionString);
                        break;
                    default:
                        throw new Exception("Indexes: Unknown Provider Type " + pveProviderType.ToString());
                }

                return odicIndexes;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in Indexes: " + ex.Message);
            }
        }

        /// <summary>
        /// This overload narrows the indexes to one table. The factory is again created before the
        /// provider is checked, and only SqlServer reaches a provider call.
        /// </summary>
        public static VBA.Collection Indexes(ProviderTypes pveProviderType, string pvsConnectionString, string pvsTableName)
        {
            VBA.Collection odicIndexes;
            VBACollectionFactory.CollectionFactory cf;
            try
            {
                cf = new VBACollectionFactory.CollectionFactoryClass();
                odicIndexes = cf.NewVBACollection();

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        odicIndexes = CDALSqlServer.Indexes(pvsConnectionString, pvsTableName);
                        break;
                    default:
                        throw new Exception("Indexes: Unknown Provider Type " + pveProviderType.ToString());
                }

                return odicIndexes;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in Indexes: " + ex.Message);
            }
        }

        /// <summary>
        /// Inserts one row through CDALSqlServer only. The two arrays are passed by ref straight
        /// through, so if CDALSqlServer.Insert assigns a new array to either parameter, the
        /// caller's variable sees that change.
        /// </summary>
        public static void Insert(ProviderTypes pveProviderType, string pvsConnectionString, string pvsTableName,
            ref string[] prsColumnNames, ref object[] proColumnValues
            )
        {
            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        CDALSqlServer.Insert(pvsConnectionString, pvsTableName, ref prsColumnNames, ref proColumnValues);
                        break;
                    default:
                        throw new Exception("Insert: Unknown Provider Type " + pveProviderType.ToString());
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error in Insert: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns a DataTable of relations from CDALSqlServer only. Unlike the other methods, its
        /// default-branch message is built with reflection.
        /// </summary>
        public static System.Data.DataTable ListRelations(ProviderTypes pveProviderType, string pvsConnectionString)
        {
            try
            {
                System.Data.DataTable moTable = new System.Data.DataTable();

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        moTable = CDALSqlServer.ListRelations(pvsConnectionString);
                        break;
                    default:
                        // GetCurrentMethod().Name gives "ListRelations" here. For OleDb the caller
                        // sees "Error in ListRelations: ListRelations: Unknown Provider Type
                        // OleDb".
                        throw new Exception(System.Reflection.MethodInfo.GetCurrentMethod().Name + ": " + "Unknown Provider Type " + pveProviderType.ToString());
                }

                return moTable;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ListRelations: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the relations as a VBA.Collection from CDALSqlServer. The COM factory is created
        /// first, so a factory failure is reported before the provider type is checked.
        /// </summary>
        public static VBA.Collection Relations(ProviderTypes pveProviderType, string pvsConnectionString)
        {
            VBA.Collection odicRelations;
            VBACollectionFactory.CollectionFactory cf;
            try
            {
                cf = new VBACollectionFactory.CollectionFactoryClass();
                odicRelations = cf.NewVBACollection();

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        odicRelations = CDALSqlServer.Relations(pvsConnectionString);
                        break;
                    default:
                        throw new Exception("Relations: Unknown Provider Type " + pveProviderType.ToString());
                }

                return odicRelations;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in Relations: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns relations as dalnoNex.IDAL.CDAL_Relations, supplied by
        /// CDALSqlServer.RelationsDAO only. A CDAL_Relations instance is constructed before the
        /// switch, so an exception from that constructor is wrapped the same way as a provider
        /// error.
        /// </summary>
        public static dalnoNex.IDAL.CDAL_Relations RelationsDAO(ProviderTypes pveProviderType, string pvsConnectionString)
        {
            dalnoNex.IDAL.CDAL_Relations odicRelations;

            try
            {
                odicRelations = new dalnoNex.IDAL.CDAL_Relations();

                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        odicRelations = CDALSqlServer.RelationsDAO(pvsConnectionString);
                        break;
                    default:
                        throw new Exception("RelationsDAO: Unknown Provider Type " + pveProviderType.ToString());
                }

                return odicRelations;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in RelationsDAO: " + ex.Message);
            }
        }

        // convert DataTable rows to an ArrayList of ArrayLists
        public static System.Collections.ArrayList ConvertDataTableToArrayList(System.Data.DataTable pvoDataTable)
        {
            // The outer list gets one entry per row, in the order of the Rows collection. Each
            // entry is an inner ArrayList of that row's values in Columns order: a table with 2
            // rows and 3 columns gives a list of 2 lists of 3 items each. An empty table gives an
            // empty list, and a null table throws, wrapped as "Error in
            // ConvertDataTableToArrayList: ...".
            System.Collections.ArrayList clsDataSet = new System.Collections.ArrayList();
            System.Data.DataRow dr;
            try
            {
                foreach (System.Data.DataRow tempLoopVar_dr in pvoDataTable.Rows)
                {
                    dr = tempLoopVar_dr;
                    System.Collections.ArrayList clsRow = new System.Collections.ArrayList();
                    foreach (System.Data.DataColumn dc in pvoDataTable.Columns)
                    {
                        // The indexer returns DBNull.Value for a database null, so inner lists can
                        // hold DBNull.Value, which callers must test for rather than null.
                        clsRow.Add(dr[dc]);
                    }
                    clsDataSet.Add(clsRow);
                }

                return clsDataSet;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ConvertDataTableToArrayList: " + ex.Message);
            }

        }

        /// <summary>
        /// Runs the SQL query through the provider chosen by the first argument and returns its
        /// DataSet. This is one of the operations that all three providers support. The DataSet
        /// constructed first is returned only if the selected provider call assigns it back.
        /// </summary>
        public static System.Data.DataSet GetDataSet(ProviderTypes pveProviderType, string pvsConnectionString, string pvsSqlQuery)
        {
            System.Data.DataSet TempDataSet;
            TempDataSet = new System.Data.DataSet();

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        TempDataSet = CDALSqlServer.GetDataSet(pvsConnectionString, pvsSqlQuery);
                        break;
                    case ProviderTypes.OleDb:
                        TempDataSet = CDALOleDB.GetDataSet(pvsConnectionString, pvsSqlQuery);
                        break;
                    case ProviderTypes.ODBC:
                        TempDataSet = CDALOdbc.GetDataSet(pvsConnectionString, pvsSqlQuery);
                        break;
                    default:
                        throw new Exception("GetDataSet: Unknown Provider Type " + pveProviderType.ToString());
                }

                return TempDataSet;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in GetDataSet: " + ex.Message);
            }
        }

        /// <summary>
        /// Same three-way dispatch as GetDataSet, but the result is a single DataTable. Errors
        /// arrive with the prefix "Error in DataTableFill: ".
        /// </summary>
        public static System.Data.DataTable DataTableFill(ProviderTypes pveProviderType, string pvsConnectionString, string pvsSqlQuery)
        {
            System.Data.DataTable TempDataTable;
            TempDataTable = new System.Data.DataTable();

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        TempDataTable = CDALSqlServer.DataTableFill(pvsConnectionString, pvsSqlQuery);
                        break;
                    case ProviderTypes.OleDb:
                        TempDataTable = CDALOleDB.DataTableFill(pvsConnectionString, pvsSqlQuery);
                        break;
                    case ProviderTypes.ODBC:
                        TempDataTable = CDALOdbc.DataTableFill(pvsConnectionString, pvsSqlQuery);
                        break;
                    default:
                        throw new Exception("DataTableFill: Unknown Provider Type " + pveProviderType.ToString());
                }

                return TempDataTable;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in DataTableFill: " + ex.Message);
            }
        }

        /// <summary>
        /// Runs a command that returns nothing, through SqlServer, OleDb or ODBC. Provider failures
        /// reach the caller only as "Error in Execute: " plus the inner message.
        /// </summary>
        public static void Execute(ProviderTypes pveProviderType, string pvsConnectionString, string pvsCommand)
        {
            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        CDALSqlServer.Execute(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.OleDb:
                        CDALOleDB.Execute(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.ODBC:
                        CDALOdbc.Execute(pvsConnectionString, pvsCommand);
                        break;
                    default:
                        throw new Exception("Execute: Unknown Provider Type " + pveProviderType.ToString());
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error in Execute: " + ex.Message);
            }
        }

        /// <summary>
        /// Executes pvsCommand with parameters for any of the three providers. The name and value
        /// arrays are passed by ref, so reassignments made inside the provider call reach the
        /// caller's variables.
        /// </summary>
        public static void ExecuteWP(ProviderTypes pveProviderType, string pvsConnectionString, string pvsCommand, ref string[] prsParameterNamesV, ref object[] proParameterValuesV)
        {
            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        CDALSqlServer.ExecuteWP(pvsConnectionString, pvsCommand, ref prsParameterNamesV, ref proParameterValuesV);
                        break;
                    case ProviderTypes.OleDb:
                        CDALOleDB.ExecuteWP(pvsConnectionString, pvsCommand, ref prsParameterNamesV, ref proParameterValuesV);
                        break;
                    case ProviderTypes.ODBC:
                        CDALOdbc.ExecuteWP(pvsConnectionString, pvsCommand, ref prsParameterNamesV, ref proParameterValuesV);
                        break;
                    default:
                        throw new Exception("ExecuteWP: Unknown Provider Type " + pveProviderType.ToString());
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ExecuteWP: " + ex.Message);
            }
        }

        /// <summary>
        /// Calls a stored procedure and returns the string that CDALSqlServer.ExecuteSP produces.
        /// MSOracle, OleDb and ODBC throw NotImplementedException, which reaches the caller
        /// wrapped.
        /// </summary>
        public static string ExecuteSP(ProviderTypes pveProviderType, string pvsConnectionString, string pvsStoredProcedureName, ref string[] prsParameterNamesV, ref object[] proParameterValuesV)
        {
            string sReturnValue = "";

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.MSOracle:
                        throw new NotImplementedException();
                    case ProviderTypes.SqlServer:
                        sReturnValue = CDALSqlServer.ExecuteSP(pvsConnectionString, pvsStoredProcedureName, ref prsParameterNamesV, ref proParameterValuesV);
                        break;
                    case ProviderTypes.OleDb:
                        throw new NotImplementedException();
                    case ProviderTypes.ODBC:
                        throw new NotImplementedException();
                    default:
                        throw new Exception("ExecuteSP: Unknown Provider Type " + pveProviderType.ToString());
                }

                return sReturnValue;
            }
            catch (Exception ex)
            {
                // This prefix is spelled "Error in ExecutesP: ", with a lower-case s and an
                // upper-case P, so any code that matches message text must use this exact form.
                throw new Exception("Error in ExecutesP: " + ex.Message);
            }
        }

        /// <summary>
        /// Runs the command and returns the provider's string result. The local starts as null, and
        /// whatever the provider returns, null included, is passed back unchanged.
        /// </summary>
        public static string SqlCmdS(ProviderTypes pveProviderType, string pvsConnectionString, string pvsCommand)
        {
            string varData = null;

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        varData = CDALSqlServer.SqlCmdS(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.OleDb:
                        varData = CDALOleDB.SqlCmdS(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.ODBC:
                        varData = CDALOdbc.SqlCmdS(pvsConnectionString, pvsCommand);
                        break;
                    default:
                        throw new Exception("SqlCmdS: Unknown Provider Type " + pveProviderType.ToString());
                }
                return varData;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in SqlCmdS: " + ex.Message);
            }
        }

        /// <summary>
        /// Same three-provider dispatch, returning the provider's int result. The initial 0 is
        /// returned only if the provider call itself returns 0. A failed call throws and never
        /// returns 0.
        /// </summary>
        public static int SqlCmdI(ProviderTypes pveProviderType, string pvsConnectionString, string pvsCommand)
        {
            int varData = 0;

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        varData = CDALSqlServer.SqlCmdI(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.OleDb:
                        varData = CDALOleDB.SqlCmdI(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.ODBC:
                        varData = CDALOdbc.SqlCmdI(pvsConnectionString, pvsCommand);
                        break;
                    default:
                        throw new Exception("SqlCmdI: Unknown Provider Type " + pveProviderType.ToString());
                }

                return varData;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in SqlCmdI: " + ex.Message);
            }
        }

        /// <summary>
        /// Same dispatch as SqlCmdI, returning a decimal from the selected provider class. Errors
        /// carry the prefix "Error in SqlCmdN: ".
        /// </summary>
        public static decimal SqlCmdN(ProviderTypes pveProviderType, string pvsConnectionString, string pvsCommand)
        {
            Decimal varData = 0;

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        varData = CDALSqlServer.SqlCmdN(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.OleDb:
                        varData = CDALOleDB.SqlCmdN(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.ODBC:
                        varData = CDALOdbc.SqlCmdN(pvsConnectionString, pvsCommand);
                        break;
                    default:
                        throw new Exception("SqlCmdN: Unknown Provider Type " + pveProviderType.ToString());
                }

                return varData;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in SqlCmdN: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns a DateTime from the chosen provider. The local starts at default(DateTime), and
        /// any failure throws rather than returning that value.
        /// </summary>
        public static System.DateTime SqlCmdDT(ProviderTypes pveProviderType, string pvsConnectionString, string pvsCommand)
        {
            DateTime varDT = new DateTime();

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        varDT = CDALSqlServer.SqlCmdDT(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.OleDb:
                        varDT = CDALOleDB.SqlCmdDT(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.ODBC:
                        varDT = CDALOdbc.SqlCmdDT(pvsConnectionString, pvsCommand);
                        break;
                    default:
                        throw new Exception("SqlCmdDT: Unknown Provider Type " + pveProviderType.ToString());
                }

                return varDT;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in SqlCmdDT: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the ArrayList that the selected provider's SqlCmdA builds from the command. The
        /// list is passed through as it is, with no copying.
        /// </summary>
        public static System.Collections.ArrayList SqlCmdA(ProviderTypes pveProviderType, string pvsConnectionString, string pvsCommand)
        {
            System.Collections.ArrayList varData = new System.Collections.ArrayList();

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        varData = CDALSqlServer.SqlCmdA(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.OleDb:
                        varData = CDALOleDB.SqlCmdA(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.ODBC:
                        varData = CDALOdbc.SqlCmdA(pvsConnectionString, pvsCommand);
                        break;
                    default:
                        throw new Exception("SqlCmdA: Unknown Provider Type " + pveProviderType.ToString());
                }

                return varData;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in SqlCmdA: " + ex.Message);
            }
        }

        /// <summary>
        /// Same dispatch and wrapping as SqlCmdA, forwarding to each provider's SqlCmdLE and
        /// returning its ArrayList.
        /// </summary>
        public static System.Collections.ArrayList SqlCmdLE(ProviderTypes pveProviderType, string pvsConnectionString, string pvsCommand)
        {
            System.Collections.ArrayList varData = new System.Collections.ArrayList();

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        varData = CDALSqlServer.SqlCmdLE(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.OleDb:
                        varData = CDALOleDB.SqlCmdLE(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.ODBC:
                        varData = CDALOdbc.SqlCmdLE(pvsConnectionString, pvsCommand);
                        break;
                    default:
                        throw new Exception("SqlCmdLE: Unknown Provider Type " + pveProviderType.ToString());
                }

                return varData;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in SqlCmdLE: " + ex.Message);
            }
        }

        /// <summary>
        /// Same dispatch and wrapping as SqlCmdA, forwarding to each provider's SqlCmdFX and
        /// returning its ArrayList.
        /// </summary>
        public static System.Collections.ArrayList SqlCmdFX(ProviderTypes pveProviderType, string pvsConnectionString, string pvsCommand)
        {
            System.Collections.ArrayList varData = new System.Collections.ArrayList();

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        varData = CDALSqlServer.SqlCmdFX(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.OleDb:
                        varData = CDALOleDB.SqlCmdFX(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.ODBC:
                        varData = CDALOdbc.SqlCmdFX(pvsConnectionString, pvsCommand);
                        break;
                    default:
                        throw new Exception("SqlCmdFX: Unknown Provider Type " + pveProviderType.ToString());
                }

                return varData;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in SqlCmdFX: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the SortedList built by the provider's SqlCmdSI. A SortedList keeps its entries
        /// ordered by key, and adding a key that is already present throws.
        /// </summary>
        public static System.Collections.SortedList SqlCmdSI(ProviderTypes pveProviderType, string pvsConnectionString, string pvsCommand)
        {
            System.Collections.SortedList varData = new System.Collections.SortedList();

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        varData = CDALSqlServer.SqlCmdSI(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.OleDb:
                        varData = CDALOleDB.SqlCmdSI(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.ODBC:
                        varData = CDALOdbc.SqlCmdSI(pvsConnectionString, pvsCommand);
                        break;
                    default:
                        throw new Exception("SqlCmdSI: Unknown Provider Type " + pveProviderType.ToString());
                }

                return varData;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in SqlCmdSI: " + ex.Message);
            }
        }

        /// <summary>
        /// Same as SqlCmdSI, but forwards to each provider's SqlCmdSS and returns that SortedList.
        /// </summary>
        public static System.Collections.SortedList SqlCmdSS(ProviderTypes pveProviderType, string pvsConnectionString, string pvsCommand)
        {
            System.Collections.SortedList varData = new System.Collections.SortedList();

            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        varData = CDALSqlServer.SqlCmdSS(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.OleDb:
                        varData = CDALOleDB.SqlCmdSS(pvsConnectionString, pvsCommand);
                        break;
                    case ProviderTypes.ODBC:
                        varData = CDALOdbc.SqlCmdSS(pvsConnectionString, pvsCommand);
                        break;
                    default:
                        throw new Exception("SqlCmdSS: Unknown Provider Type " + pveProviderType.ToString());
                }

                return varData;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in SqlCmdSS: " + ex.Message);
            }
        }

        /// <summary>
        /// Asks CDALSqlServer whether the named table exists. Other provider types throw rather
        /// than returning false, so false means SqlServer answered no.
        /// </summary>
        public static bool TableExists(ProviderTypes pveProviderType, string pvsConnectionString, string pvsTableName)
        {
            try
            {
                // No initial value is needed: the compiler accepts this because the default branch
                // throws, so the return line is reached only after the SqlServer assignment.
                bool blnTableExists;
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        blnTableExists = CDALSqlServer.TableExists(pvsConnectionString, pvsTableName);
                        break;
                    default:
                        throw new Exception("TableExists: Unknown Provider Type " + pveProviderType.ToString());
                }
                return blnTableExists;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in TableExists: " + ex.Message);
            }
        }

        /// <summary>
        /// Turns a name into the form a provider's SQL expects. SqlServer delegates to
        /// CDALSqlServer.ToSqlName, MSOracle and OleDb return the name unchanged, and ODBC throws
        /// NotSupportedException, which reaches the caller wrapped.
        /// </summary>
        public static string ToSqlName(Constants.ProviderTypes pveProviderType, string pvsName)
        {
            string sSqlName = "";

            try
            {
                switch (pveProviderType)
                {
                    // Example: ToSqlName(OleDb, "Order Details") returns "Order Details" as it is,
                    // with no quoting or brackets added.
                    case ProviderTypes.MSOracle:
                        sSqlName = pvsName;
                        break;
                    case ProviderTypes.SqlServer:
                        sSqlName = CDALSqlServer.ToSqlName(pvsName);
                        break;
                    case ProviderTypes.OleDb:
                        sSqlName = pvsName;
                        break;
                    case ProviderTypes.ODBC:
                        throw new NotSupportedException();
                    default:
                        throw new Exception("ToSqlName: Unknown Provider Type " + pveProviderType.ToString());
                }
                return sSqlName;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in ToSqlName: " + ex.Message);
            }
        }

        /// <summary>
        /// Passes the Windows Forms TreeNode to CDALSqlServer.TreeSchemas. The node is passed by
        /// reference type, so that call works directly on the caller's tree.
        /// </summary>
        public static void TreeSchemas(ProviderTypes pveProviderType, string pvsConnectionString, TreeNode tn)
        {
            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.SqlServer:
                        CDALSqlServer.TreeSchemas(pvsConnectionString, tn);
                        break;
                    // OleDb and ODBC fall through with no action and no error, so the node comes
                    // back unchanged. This differs from most methods here, which throw for
                    // providers they cannot serve.
                    case ProviderTypes.OleDb:
                        break;
                    case ProviderTypes.ODBC:
                        break;
                    default:
                        throw new Exception("TreeSchemas: Unknown Provider Type " + pveProviderType.ToString());
                }

            }
            catch (Exception ex)
            {
                throw new Exception("Error in TreeSchemas: " + ex.Message);
            }
        }

        /// <summary>
        /// Hands the TreeNode and the user name to CDALSqlServer or CDALOleDB. MSOracle and ODBC
        /// throw NotImplementedException, which is wrapped as "Error in TreeTables: ...".
        /// </summary>
        public static void TreeTables(ProviderTypes pveProviderType, string pvsConnectionString, string  pvsUserName, TreeNode tn)
        {
            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.MSOracle:
                        throw new NotImplementedException();
                    case ProviderTypes.SqlServer:
                        CDALSqlServer.TreeTables(pvsConnectionString, pvsUserName, tn);
                        break;
                    case ProviderTypes.OleDb:
                        CDALOleDB.TreeTables(pvsConnectionString, pvsUserName, tn);
                        break;
                    case ProviderTypes.ODBC:
                        throw new NotImplementedException();
                    default:
                        throw new Exception("TreeTables: Unknown Provider Type " + pveProviderType.ToString());
                }

            }
            catch (Exception ex)
            {
                throw new Exception("Error in TreeTables: " + ex.Message);
            }
        }

        /// <summary>
        /// Updates rows in pvsTableName through CDALSqlServer only. It passes the key names and
        /// values, then the column names and values, all by ref. Every other provider type throws,
        /// and the error arrives wrapped as "Error in Update: ...".
        /// </summary>
        public static void Update(ProviderTypes pveProviderType, string pvsConnectionString, string pvsTableName, 
            ref string[] prsPrimaryKeyNames, ref object[] proPrimaryKeyValues, 
            ref string[] prsColumnNames, ref object[] proColumnValues
            )
        {
            try
            {
                switch (pveProviderType)
                {
                    case ProviderTypes.MSOracle:
                        throw new NotImplementedException();
                    case ProviderTypes.SqlServer:
                        // The four arrays are forwarded in the order key names, key values, column
                        // names, column values. Swapping any pair in this call would compile,
                        // because the types match, but would hand keys and columns to the wrong
                        // parameters.
                        CDALSqlServer.Update(pvsConnectionString, pvsTableName, 
                            ref prsPrimaryKeyNames, ref proPrimaryKeyValues, ref prsColumnNames, ref proColumnValues);
                        break;
                    case ProviderTypes.OleDb:
                        throw new NotImplementedException();
                    case ProviderTypes.ODBC:
                        throw new NotImplementedException();
                    default:
                        throw new Exception("Update: Unknown Provider Type " + pveProviderType.ToString());
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error in Update: " + ex.Message);
            }
        }
    }

}
