/*
 * Builds an ADO.NET data adapter for a query, choosing the SqlClient, OleDb, Odbc or OracleClient
 * implementation from the provider type on a CDALConnection. Each branch creates a new, unopened
 * connection from the same connection string and hands it to the adapter. That adapter opens and
 * closes the connection itself when it is filled. Provider types without a branch yield null
 * rather than an error.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Reflection;

using dalnoNex.IDAL;

namespace dalnoNex.DAL
{
    public class DAFactory
    {
        /// <summary>
        /// Creates a .NET DataAdapter object appropriate for the connection type specified.
        /// </summary>
        /// <param name="cn">CDALConnection object containing connection information.</param>
        /// <param name="sSqlQuery">String representation of a valid SQl query.</param>
        public static IDataAdapter DataAdapterFactory(CDALConnection cn, string sSqlQuery)
        {
            try
            {
                // The switch reads cn.ProviderType, so a null cn throws here and is reported
                // through the catch below.
                switch (cn.ProviderType)
                {
                    case Constants.ProviderTypes.SqlServer:
                        // The connection is only constructed here, never opened. DataAdapter.Fill
                        // opens a closed connection and closes it again afterwards, so the caller
                        // has nothing to open.
                        System.Data.SqlClient.SqlConnection sqlConnection = new System.Data.SqlClient.SqlConnection(cn.ConnectionString);
                        System.Data.SqlClient.SqlDataAdapter sqlDataAdapter = new System.Data.SqlClient.SqlDataAdapter(sSqlQuery, sqlConnection);
                        return sqlDataAdapter;

                    case Constants.ProviderTypes.OleDb:
                        System.Data.OleDb.OleDbConnection oleConnection = new System.Data.OleDb.OleDbConnection(cn.ConnectionString);
                        System.Data.OleDb.OleDbDataAdapter oleDataAdapter = new System.Data.OleDb.OleDbDataAdapter(sSqlQuery, oleConnection);
                        return oleDataAdapter;

                    case Constants.ProviderTypes.ODBC:
                        System.Data.Odbc.OdbcConnection odbcConnection = new System.Data.Odbc.OdbcConnection(cn.ConnectionString);
                        System.Data.Odbc.OdbcDataAdapter odbcDataAdapter = new System.Data.Odbc.OdbcDataAdapter(sSqlQuery, odbcConnection);
                        return odbcDataAdapter;

                    case Constants.ProviderTypes.MSOracle:
                        System.Data.OracleClient.OracleConnection oracleConnection = new System.Data.OracleClient.OracleConnection(cn.ConnectionString);
                        System.Data.OracleClient.OracleDataAdapter oracleDataAdapter = new System.Data.OracleClient.OracleDataAdapter(sSqlQuery, oracleConnection);
                        return oracleDataAdapter;
					// NONE and any other unlisted provider type fall through to return null, so
					// callers must check the result before using it.
					default:
						break;
                }
                return null;
            }
            catch (Exception oException)
            {
                // The original exception type is lost. Only its message survives, prefixed with
                // the name of the running method, for example "Error in DataAdapterFactory : ...".
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }
        }
    }
}
