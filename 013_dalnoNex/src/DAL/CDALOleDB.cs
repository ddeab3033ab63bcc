/*
 * Static helpers that run one SQL text or one OLE DB schema query against a database given by a
 * connection string. They return the result as a DataSet, DataTable, scalar, list, sorted list,
 * string array or tree of nodes. Each call opens its own OleDbConnection, uses it once and closes
 * it in a finally block, so no connection is shared between calls. Failures are rethrown as a
 * plain Exception whose message starts with "Error in" and the method name, and because the try
 * blocks are nested, that prefix can repeat once per level. TreeTables alone keeps one connection
 * open across several tables by passing it to the private ListColumns overload.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;
using System.Collections;
using System.Reflection;

namespace dalnoNex.DAL
{
	internal class CDALOleDB
	{
		public CDALOleDB()
		{
		}

		/// <summary>
		/// The adapter opens and closes the connection itself inside FillSchema and Fill, so no
		/// explicit Open or Close is needed here; tables in the result get the adapter's default
		/// names such as Table.
		/// </summary>
		public static DataSet GetDataSet(string pvsConnectString, string pvsSqlQuery)
		{
			DataSet odsLDS = new DataSet();
			try 
			{
				OleDbConnection odbLConn = new OleDbConnection(pvsConnectString);   
				OleDbDataAdapter oaLDA = new OleDbDataAdapter(pvsSqlQuery,odbLConn);  
				oaLDA.MissingSchemaAction= MissingSchemaAction.Add;  
				// The schema is loaded first so column types and constraints come from the source
				// rather than being inferred from the rows; Add lets Fill create any columns that
				// are still missing.
				oaLDA.FillSchema(odsLDS,SchemaType.Mapped); 
				oaLDA.Fill(odsLDS); 
				return odsLDS;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		public static DataTable DataTableFill(string pvsConnectString, string pvsSqlQuery)
		{
			try
			{
				DataTable odtLDT = new DataTable();   
				OleDbConnection odbLConn = new OleDbConnection(pvsConnectString);   
				OleDbDataAdapter oaLDA = new OleDbDataAdapter(pvsSqlQuery,odbLConn);  
				// Unlike GetDataSet, AddWithKey also brings key information for any columns Fill
				// has to add.
				oaLDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;  
				oaLDA.FillSchema(odtLDT, SchemaType.Mapped); 
				oaLDA.Fill(odtLDT); 
				return odtLDT;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		public static void Execute(string pvsConnectString, string pvsCommand)
		{
			try
			{
				OleDbConnection conn = new OleDbConnection(pvsConnectString);
				try
				{
					OleDbCommand cmm = new OleDbCommand(pvsCommand, conn);
					// If Open throws, the finally block still calls Close, which does nothing on a
					// connection that never opened.
					conn.Open();
					// The number of affected rows is discarded.
					cmm.ExecuteNonQuery(); 
				}
				catch(Exception ex)
				{
					// Because the catches are nested, a failure here reaches the caller as "Error
					// in Execute : Error in Execute : " followed by the original message.
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					conn.Close();
				}
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Names and values are paired by index, so both arrays must follow the order of the
		/// parameter markers in the command, because the OLE DB provider binds text-command
		/// parameters by position rather than by name. The ref arrays are only read.
		/// </summary>
		public static void ExecuteWP(string pvsConnectString, string pvsCommand, ref string[] prsParameterNamesV, ref object[] proParameterValuesV)
		{
			try
			{
				int i;

				OleDbConnection conn = new OleDbConnection(pvsConnectString);
				try
				{
					OleDbCommand cmm = new OleDbCommand(pvsCommand, conn);
					conn.Open();
					// GetUpperBound(0) is the last index, so every name is used. An empty names
					// array gives -1 and adds no parameters. A values array shorter than the names
					// array throws IndexOutOfRangeException, which is then wrapped.
					for(i = 0; i <= prsParameterNamesV.GetUpperBound(0); i++)
					{
						OleDbParameter op = new OleDbParameter(prsParameterNamesV[i], proParameterValuesV[i]);
						cmm.Parameters.Add(op);
					}
					cmm.ExecuteNonQuery(); 
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					conn.Close();
				}
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}
		
		/// <summary>
		/// Returns the first column of the first row as an int, or 0 when there are no rows. A
		/// failure inside the reader block is wrapped three times, e.g. "Error in SqlCmdI : Error
		/// in SqlCmdI : Error in SqlCmdI : ..." followed by the message.
		/// </summary>
		public static int SqlCmdI(string pvsConnectString, string pvsCommand)
		{
			int iReturnV = 0;
			try
			{
				OleDbConnection conn = new OleDbConnection(pvsConnectString);
				try
				{
					OleDbCommand cmm = new OleDbCommand(pvsCommand, conn);
					conn.Open();
					try
					{
						OleDbDataReader dr = cmm.ExecuteReader();
						if (dr.HasRows) 
						{
							dr.Read();
							// A NULL value yields 0. Types named NUMBER or DBTYPE_I4 are read
							// directly as Int32. Any other type goes through Convert.ToInt32,
							// which rounds halves to even, so a decimal 12.5 gives 12 and 13.5
							// gives 14; a value outside the Int32 range throws OverflowException.
							if (dr.IsDBNull(0) ) 
							{ iReturnV = 0; } 
							else if (dr.GetDataTypeName(0) == "NUMBER" || dr.GetDataTypeName(0) == "DBTYPE_I4")
							{
								iReturnV = dr.GetInt32(0);
							}
							else
							{
								// A string result such as "7" is parsed to 7, while text that is
								// not a number throws FormatException.
								iReturnV = Convert.ToInt32(dr.GetValue(0));
							}
						}
						dr.Close();
					}
					catch(Exception ex)
					{
						throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					conn.Close();
				}
				return iReturnV;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Uses ExecuteScalar, so only the first column of the first row counts.
		/// </summary>
		public static decimal SqlCmdN(string pvsConnectString, string pvsCommand)
		{
			decimal dReturnV = 0;
			Object oValue = new Object();
			try
			{
				OleDbConnection conn = new OleDbConnection(pvsConnectString);
				try
				{
					OleDbCommand cmm = new OleDbCommand(pvsCommand, conn);
					conn.Open();
					oValue = cmm.ExecuteScalar();
					// ExecuteScalar returns null when there are no rows, and null matches none of
					// these tests, so dReturnV stays 0. The same holds for any unlisted type, so a
					// string "5" also yields 0. A double 3.25 becomes 3.25m, and a double beyond
					// the decimal range throws OverflowException.
					if(oValue is DBNull) 
					{ dReturnV = 0; }
					else if(oValue is decimal)
					{
						dReturnV = (decimal) oValue; 
					}
					else if(oValue is int || oValue is long || oValue is short || oValue is byte || oValue is double || oValue is float)
					{
						dReturnV = Convert.ToDecimal(oValue);
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					conn.Close();
				}
				return dReturnV;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		public static string SqlCmdS(string pvsConnectString, string pvsCommand)
		{
			string sReturnV = null;
			try
			{
				OleDbConnection conn = new OleDbConnection(pvsConnectString);
				try
				{
					OleDbCommand cmm = new OleDbCommand(pvsCommand, conn);
					conn.Open();
					// Returns null when the query gives no rows. A NULL value becomes DBNull's
					// text, which is an empty string. Numbers and dates take their ToString form
					// in the current culture.
					sReturnV = cmm.ExecuteScalar()?.ToString();
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					conn.Close();
				}
				return sReturnV;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		public static DateTime SqlCmdDT(string pvsConnectString, string pvsCommand)
		{
			DateTime dReturnV;
			dReturnV = new System.DateTime();
			try
			{
				OleDbConnection conn = new OleDbConnection(pvsConnectString);
				try
				{
					OleDbCommand cmm = new OleDbCommand(pvsCommand, conn);
					conn.Open();
					// Convert.ToDateTime turns a null result (no rows) into DateTime.MinValue,
					// throws InvalidCastException for a NULL value, and parses a string result
					// using the current culture.
					dReturnV = Convert.ToDateTime(cmm.ExecuteScalar());
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					conn.Close();
				}
				return dReturnV;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Collects the first column of every row. GetString needs that column to hold non-NULL
		/// text; otherwise the read throws and the whole call fails without returning a partial
		/// list.
		/// </summary>
		public static ArrayList SqlCmdA(string pvsConnectString, string pvsCommand)
		{
			ArrayList oArrayListV = new ArrayList();
			try
			{
				OleDbConnection conn = new OleDbConnection(pvsConnectString);
				try
				{
					OleDbCommand cmm = new OleDbCommand(pvsCommand, conn);
					conn.Open();
					OleDbDataReader dr = cmm.ExecuteReader();
					try
					{
						while (dr.Read())
						{
							oArrayListV.Add(dr.GetString(0));
						}
					}
					catch(Exception ex)
					{
						throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					conn.Close();
				}
				return oArrayListV;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		public static ArrayList SqlCmdFX(string pvsConnectString, string pvsCommand)
		{
			ArrayList oALReturnV = new ArrayList();
			oALReturnV.Clear();
			try
			{
				OleDbConnection conn = new OleDbConnection(pvsConnectString);
				try
				{
					OleDbCommand cmm = new OleDbCommand(pvsCommand, conn);
					conn.Open();
					try
					{
						OleDbDataReader dr = cmm.ExecuteReader();
						if (dr.HasRows)
						{
							while (dr.Read())
							{
								// A new entry is made for every row and is added even when column
								// 0 is NULL; in that case its Label and Data keep whatever the
								// constructor gave them.
								CFlexListEntry ole = new CFlexListEntry();
								if (!dr.IsDBNull(0) ) 
								{
									ole.Label = dr.GetString(0);
									// Data is -1 when the second column is NULL, the integer
									// itself when the column is typed NUMBER or int, and -2 for
									// any other type; a varchar "12", for example, gives -2.
									if (dr.IsDBNull(1)) 
									{ ole.Data = -1; } 
									else if (dr.GetDataTypeName(1) == "NUMBER" || dr.GetFieldType(1) == typeof(int))
									{
										ole.Data = dr.GetInt32(1);
									} 
									else 
									{
										ole.Data = -2;
									}
								}
								oALReturnV.Add(ole);
							}
						}
						dr.Close();
					}
					catch(Exception ex)
					{
						throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					conn.Close();
				}
				return oALReturnV;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		public static ArrayList SqlCmdLE(string pvsConnectString, string pvsCommand)
		{
			ArrayList oALReturnV = new ArrayList();
			CListEntry ip = new CListEntry();
			oALReturnV.Clear();
			try
			{
				OleDbConnection conn = new OleDbConnection(pvsConnectString);
				try
				{
					OleDbCommand cmm = new OleDbCommand(pvsCommand, conn);
					conn.Open();
					try
					{
						OleDbDataReader dr = cmm.ExecuteReader();
						if (dr.HasRows)
						{
							while (dr.Read())
							{
								// Each row gets its own new instance before it is added, so the
								// entries in the list are distinct objects.
								ip = new CListEntry();
								if (!dr.IsDBNull(0) ) 
								{
									ip.Name = dr.GetString(0);
									// ID follows the same rule as Data in SqlCmdFX: -1 for NULL,
									// the value for NUMBER or int columns, and -2 otherwise.
									if (dr.IsDBNull(1)) 
									{ ip.ID = -1; } 
									else if (dr.GetDataTypeName(1) == "NUMBER" || dr.GetFieldType(1) == typeof(int))
									{
										ip.ID = dr.GetInt32(1);
									} 
									else 
									{
										ip.ID = -2;
									}
								}
								oALReturnV.Add(ip);
							}
						}
						dr.Close();
					}
					catch(Exception ex)
					{
						throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					conn.Close();
				}
				return oALReturnV;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Builds a SortedList keyed by the first column's text, with the second column's integer
		/// stored as a string; a row ("Red", 42) becomes key "Red" with value "42". Entries come
		/// back ordered by key, not in query order.
		/// </summary>
		public static SortedList SqlCmdSI(string pvsConnectString, string pvsCommand)
		{
			SortedList oSLReturnV = new SortedList();
			string sKeyV = null;
			string sValueV = null;
			int iValueV = 0;
			try
			{
				OleDbConnection conn = new OleDbConnection(pvsConnectString);
				try
				{
					OleDbCommand cmm = new OleDbCommand(pvsCommand, conn);
					conn.Open();
					OleDbDataReader dr = cmm.ExecuteReader();
					try
					{
						while (dr.Read())
						{
							sKeyV = dr.GetString(0);
							iValueV = dr.GetInt32(1);
							sValueV = iValueV.ToString();
							// SortedList.Add throws ArgumentException on a duplicate key, so two
							// rows with the same first-column text make the whole call fail.
							oSLReturnV.Add(sKeyV, sValueV);
						}
					}
					catch(Exception ex)
					{
						throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
					}
					finally
					{
						// The reader is closed here even when a read fails, before the
						// connection's own finally runs.
						dr.Close();
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					conn.Close();
				}
				return oSLReturnV;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Works like SqlCmdSI, but both columns must be non-NULL text; a duplicate key fails the
		/// call in the same way.
		/// </summary>
		public static SortedList SqlCmdSS(string pvsConnectString, string pvsCommand)
		{
			SortedList oSLReturnV = new SortedList();
			string sKeyV = null;
			string sValueV = null;
			try
			{
				OleDbConnection conn = new OleDbConnection(pvsConnectString);
				try
				{
					OleDbCommand cmm = new OleDbCommand(pvsCommand, conn);
					conn.Open();
					OleDbDataReader dr = cmm.ExecuteReader();
					try
					{
						while (dr.Read())
						{
							sKeyV = dr.GetString(0);
							sValueV = dr.GetString(1);
							oSLReturnV.Add(sKeyV, sValueV);
						}
						dr.Close();
					}
					catch(Exception ex)
					{
						throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					conn.Close();
				}
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return oSLReturnV;
		}

		/// <summary>
		/// Returns the schema names known to the provider as a string array.
		/// </summary>
		public static string[] ListSchemas(string pvsConnectionString)
		{
			ArrayList oArrayListV = new ArrayList();
			string[] osArrayReturn = new string[0];
			int iI = 0;
			try
			{
				OleDbConnection odbL = new OleDbConnection(pvsConnectionString);
				// Open sits outside the inner try, so a failed open is wrapped only by the outer
				// catch, and the finally that closes the connection is not reached.
				odbL.Open();
				try
				{
					// The Schemata rowset takes three restrictions (catalog, schema name, owner).
					// All three are null here, so nothing is filtered, and column 1 of each row is
					// SCHEMA_NAME.
					DataTable odtL = odbL.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Schemata, new object[3]);
					try
					{
						foreach (DataRow row in odtL.Rows)                            
						{
							oArrayListV.Add(row.ItemArray[1].ToString());
						}
					}
					catch(Exception ex)
					{
						throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					odbL.Close();
				}
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
			// Copies the names into a string array; with no schemas the result is a zero-length
			// array, not null.
			if(oArrayListV.Count > 0)
			{
				osArrayReturn = new string[oArrayListV.Count];
				for (iI = 0; iI < oArrayListV.Count; iI++)
				{
					osArrayReturn[iI] = oArrayListV[iI].ToString();
				}
			}
			return osArrayReturn;
		}

		/// <summary>
		/// Adds one child under tn named after the connection's data source, with a "Tables" node
		/// below it, one node per base table, and one node per column under each table. The
		/// connection stays open through the loop because the private ListColumns overload reuses
		/// it, and it is closed once at the end.
		/// </summary>
		public static void TreeTables(string pvsConnectString, string pvsUserName, TreeNode tn)
		{
			string sTableNameV = null;
			TreeNode tnServer = null;
			TreeNode tnTables = null;
			TreeNode tnv = null;

			try
			{
				OleDbConnection odbL = new OleDbConnection();
				odbL.ConnectionString = pvsConnectString;
				odbL.Open();
				// The restrictions are catalog, schema, table name and table type. Only the type
				// is fixed, to "TABLE", so views and other table types are left out. Column 2 of
				// each row is TABLE_NAME.
				DataTable odtL = odbL.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] { null, null, null, "TABLE" });
				try
				{
					tnServer = new TreeNode(odbL.DataSource);
					// The server node takes tn's Tag, so code reading the Tag from the server node
					// gets the same object as from tn.
					tnServer.Tag = tn.Tag; //contains database name
					tn.Nodes.Add(tnServer);

					tnTables = new TreeNode("Tables");
					tnServer.Nodes.Add(tnTables);
					foreach (DataRow row in odtL.Rows)                            
					{
						sTableNameV = row.ItemArray[2].ToString();
						tnv = new TreeNode(sTableNameV);
						tnTables.Nodes.Add(tnv);
						ListColumns(odbL, sTableNameV, tnv);
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					odbL.Close();
				}
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Uses the same table filter as TreeTables and returns the names as a flat string array,
		/// zero-length when nothing matches.
		/// </summary>
		public static string[] ListTables(string pvsConnectionString, string pvsUserName)
		{
			ArrayList oArrayListV = new ArrayList();
			string[] osArrayReturn = new string[0];
			int iI = 0;
			try
			{
				OleDbConnection odbL = new OleDbConnection(pvsConnectionString);
				odbL.Open();
				try
				{
					DataTable odtL = odbL.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] {null, null, null, "TABLE"});
					try
					{
						foreach (DataRow row in odtL.Rows)                            
						{
							oArrayListV.Add(row.ItemArray[2].ToString());
						}
					}
					catch(Exception ex)
					{
						throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					odbL.Close();
				}
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
			if(oArrayListV.Count > 0)
			{
				osArrayReturn = new string[oArrayListV.Count];
				for (iI = 0; iI < oArrayListV.Count; iI++)
				{
					osArrayReturn[iI] = oArrayListV[iI].ToString();
				}
			}
			return osArrayReturn;
		}

		public static ArrayList ListTablesFX(string pvsConnectionString, string pvsUserName)
		{
			ArrayList oArrayListV = new ArrayList();
			try
			{
				OleDbConnection odbL = new OleDbConnection(pvsConnectionString);
				odbL.Open();
				try
				{
					DataTable odtL = odbL.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] { null, null, null, "TABLE" });
					try
					{
						foreach (DataRow row in odtL.Rows)                            
						{
							// Each table becomes an entry with its name as Label and Data fixed at
							// 0.
							CFlexListEntry flTable = new CFlexListEntry();
							flTable.Label = row.ItemArray[2].ToString();
							flTable.Data = 0;
							oArrayListV.Add(flTable);
						}
					}
					catch(Exception ex)
					{
						throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					odbL.Close();
				}
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
			return oArrayListV;
		}

		/// <summary>
		/// Lists the names of objects whose table type is VIEW. The catalog, schema and name
		/// restrictions are null, so views from every schema are included.
		/// </summary>
		public static ArrayList ListViews(string pvsConnectionString, string pvsSchemaName)
		{
			ArrayList oArrayListV = new ArrayList();
			try
			{
				OleDbConnection odbL = new OleDbConnection(pvsConnectionString);
				odbL.Open();
				try
				{
					DataTable odtL = odbL.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] {null, null, null, "VIEW"});
					try
					{
						foreach (DataRow row in odtL.Rows)                            
						{
							oArrayListV.Add(row.ItemArray[2].ToString());
						}
					}
					catch(Exception ex)
					{
						throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					odbL.Close();
				}
				return oArrayListV;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Expects a connection that is already open and leaves it open, so the caller owns opening
		/// and closing. Column names (column 3, COLUMN_NAME) are added under tn in the order the
		/// provider returns them.
		/// </summary>
		private static void ListColumns(OleDbConnection oc, string pvsTableName, TreeNode tn)
		{
			TreeNode tnv = null;

			// Only the table name is restricted, so columns from tables with the same name in
			// other schemas also appear.
			DataTable odtL = oc.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, new object[] { null, null, pvsTableName, null});
			try
			{
				foreach (DataRow row in odtL.Rows)                            
				{
					tnv = new TreeNode(row.ItemArray[3].ToString());
					tn.Nodes.Add(tnv);
				}
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
		}

		/// <summary>
		/// Opens its own connection and returns the column names of pvsObjectName as a string
		/// array, zero-length if none are found, using the same restriction layout as the private
		/// overload.
		/// </summary>
		public static string[] ListColumns(string pvsConnectionString, string pvsSchemaName, string pvsObjectName)
		{
			ArrayList oArrayListV = new ArrayList();
			string[] osArrayReturn = new string[0];
			int iI = 0;

			try
			{
				OleDbConnection odbL = new OleDbConnection(pvsConnectionString);
				odbL.Open();
				try
				{
					DataTable odtL = odbL.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, new object[] { null, null, pvsObjectName, null});
					foreach (DataRow row in odtL.Rows)                            
					{
						oArrayListV.Add(row.ItemArray[3].ToString());
					}
				}
				catch(Exception ex)
				{
					throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
				}
				finally
				{
					odbL.Close();
				}
			}
			catch(Exception ex)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + ex.Message );
			}
			if(oArrayListV.Count > 0)
			{
				osArrayReturn = new string[oArrayListV.Count];
				for (iI = 0; iI < oArrayListV.Count; iI++)
				{
					osArrayReturn[iI] = oArrayListV[iI].ToString();
				}
			}
			return osArrayReturn;
		}
	}	
}
