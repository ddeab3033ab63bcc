/*
 * Wraps a DataTable as a recordset-style object. Fill runs the stored SQL text through
 * Constants.DataTableFill, using the provider type and connection string of the held
 * CDALConnection, and swaps in the resulting table. When rows come back it clears EOF and BOF and
 * points the current row at row 0. AddRow, UpdateRow and DeleteRow change or read an in-memory
 * row, then build INSERT, UPDATE or DELETE text from column names and DALLib.ToSqlParam values and
 * run it through Constants.Execute; SqlWhereClause supplies the key condition from dt.PrimaryKey.
 * GetRows, ToArrayList and ColumnToArray copy loaded values out, and the generated statements use
 * dt.TableName and dt.PrimaryKey as they stand.
 */
using System;
using System.Collections;
using System.Data;
using System.Xml;
using dalnoNex.IDAL;

namespace dalnoNex.DAL
{
    /// <summary>
    /// AutoDual gives COM clients a dual class interface, so the public properties and methods can
    /// be called both early-bound and through IDispatch.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class CDALDataTable
    {
        #region Properties
        /// <summary>
        /// Fill resets this to 0; otherwise it changes only through the setter, and nothing else in
        /// this class uses it.
        /// </summary>
        private int _AbsolutePosition;
        public int AbsolutePosition
        {
            get { return _AbsolutePosition; }
            set { _AbsolutePosition = value; }
        }

        /// <summary>
        /// Index into dt.Rows of the row held in _dr; only the constructor and Fill set it, both to
        /// 0, and it has no setter.
        /// </summary>
        private int _CurrentRecord;
        public int CurrentRecord
        {
            get { return _CurrentRecord; }
        }

        /// <summary>
        /// Reads the live table, so rows added by AddRow or removed by DeleteRow show up at once,
        /// unlike EOF, which only Fill updates.
        /// </summary>
        public int RecordCount
        {
            get { return _dt.Rows.Count; }
        }

        private CDALConnection _cn;
        public CDALConnection cn
        {
            get { return _cn; }
            set { _cn = value; }
        }

        private string _SqlQuery;
        public string SqlQuery
        {
            get { return _SqlQuery; }
            set { _SqlQuery = value; }
        }

        /// <summary>
        /// Fill points this at dt.Rows[0] when the query returns rows.
        /// </summary>
        private DataRow _dr;
        public DataRow dr
        {
            get { return _dr; }
            set { _dr = value; }
        }

        private DataTable _dt;
        public DataTable dt
        {
            get { return _dt; }
            set { _dt = value; }
        }

        public DataColumnCollection Columns
        {
            get { return _dt.Columns; }
        }

        public DataRowCollection Rows
        {
            get { return _dt.Rows; }
        }

        /// <summary>
        /// Simply !EOF, so it reports the outcome of the last Fill rather than the current row
        /// count; GetRows and ColumnToArray return empty results while it is false.
        /// </summary>
        public bool HasData
        {
            get { return !_EOF; }
        }

        private bool _BOF;
        public bool BOF
        {
            get { return _BOF; }
        }

        private bool _EOF;
        public bool EOF
        {
            get { return _EOF; }
        }
        #endregion

        #region Constructors and Destructors.
        /// <summary>
        /// Starts at EOF and BOF with an empty table and a new connection, so the read helpers
        /// yield empty results until a Fill returns rows.
        /// </summary>
        public CDALDataTable()
        {
            _EOF = true;
            _BOF = true;
            _CurrentRecord = 0;
            _AbsolutePosition = 0;
            _cn = new CDALConnection();
            _dt = new DataTable();
        }

        /// <summary>
        /// The cast throws InvalidCastException when the IDALConnection passed in is not a
        /// CDALConnection.
        /// </summary>
        public CDALDataTable(IDALConnection pvoSqlConnection)
            : this()
        {
            _cn = (CDALConnection)pvoSqlConnection;

        }

        /// <summary>
        /// Runs the query during construction, so a failing query makes the constructor itself
        /// throw.
        /// </summary>
        public CDALDataTable(CDALConnection pvoSqlConnection, string pvsSqlQuery)
            : this()
        {
            _cn = pvoSqlConnection;
            this.Fill(pvsSqlQuery);
        }
        #endregion

        #region Methods Exposed

        /// <summary>
        /// EOF is set before the query so that an empty result or a thrown error leaves HasData
        /// false. Example: a query returning 3 rows gives EOF false, _dr = Rows[0] and RecordCount
        /// 3; a query returning 0 rows keeps EOF true.
        /// </summary>
        public DataTable Fill()
        {
            _dt = new DataTable();
            _EOF = true;

            try
            {            
                _dt = Constants.DataTableFill(_cn.ProviderType, _cn.ConnectionString, this.SqlQuery);
                if (_dt.Rows.Count > 0)
                {
                    _EOF = false;
                    _BOF = false;
                    _CurrentRecord = 0;
                    _AbsolutePosition = 0;
                    _dr = _dt.Rows[_CurrentRecord];
                }
                return dt;
            }

            catch (Exception ex)
            {
                // The rethrown exception carries only the text "Error in Fill : " followed by the
                // inner message.
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Errors from the inner Fill arrive already prefixed, so a failure reads "Error in Fill :
        /// Error in Fill : &lt;message&gt;".
        /// </summary>
        public DataTable Fill(string psSqlQuery)
        {
            try
            {
                _SqlQuery = psSqlQuery;
                return this.Fill();
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// The new connection stays on the object and is also used by later AddRow, UpdateRow and
        /// DeleteRow calls.
        /// </summary>
        public DataTable Fill(CDALConnection pvoSqlConnection, string pvsSqlQuery)
        {
            try
            {
                _cn = pvoSqlConnection;
                _SqlQuery = pvsSqlQuery;
                return this.Fill();
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// The result is column-major, indexed [column, row], and holds at most piMaxRows rows
        /// taken from the top. Example: with 5 rows and 3 columns, piMaxRows 10 gives a [3,5] array
        /// and piMaxRows 2 gives [3,2]. A negative piMaxRows makes the array allocation throw.
        /// </summary>
        public object[,] GetRows(int piMaxRows)
        {
            // Returned as it is when HasData is false: one all-null slot per column.
            object[,] tmpArray = new object[dt.Columns.Count, 1];
            int iDataRows = 0;

            try
            {
                if (this.HasData)
                {
                    if (piMaxRows > dt.Rows.Count)
                    {
                        iDataRows = dt.Rows.Count;
                    }
                    else
                    {
                        iDataRows = piMaxRows;
                    }
                    tmpArray = new object[dt.Columns.Count, iDataRows];
                    for (int iRow = 0; iRow < iDataRows; iRow++)
                    {
                        for (int iCol = 0; iCol < dt.Columns.Count; iCol++)
                        {
                            tmpArray[iCol, iRow] = dt.Rows[iRow].ItemArray[iCol];
                        }
                    }
                }
                return tmpArray;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// The row has the table's columns but is not yet in dt.Rows; fill it in and pass it to
        /// AddRow.
        /// </summary>
        public DataRow NewRow()
        {
            DataRow dr = dt.NewRow();
            return (dr);
        }

        /// <summary>
        /// Add a row.
        /// </summary>
        /// <param name="dr">DataRow, ex:mydt.NewRow()</param>
        /// <returns>bool</returns>
        public bool AddRow(DataRow dr)
        {
            ArrayList aFields;
            ArrayList aValues;
            string sSql;
            try
            {
                // The row joins the local table before the INSERT runs, so if Execute throws, the
                // row is still in dt.
                dt.Rows.Add(dr);

                aFields = new ArrayList();
                aValues = new ArrayList();

                // The text is assembled as SQL_INSERT + table name + (column list) + SQL_VALUES +
                // (value list), with every column in ordinal order so names and values line up.
                sSql = dalnoNex.DAL.DALLib.SQL_INSERT + dt.TableName;
                foreach (DataColumn dc in dt.Columns)
                {
                    aFields.Add(dc.ColumnName);
                    aValues.Add(dalnoNex.DAL.DALLib.ToSqlParam(dr.ItemArray[dc.Ordinal]));
                }

                sSql = sSql + DALLib.ToParenList(aFields, ",");
                sSql = sSql + DALLib.SQL_VALUES;
                sSql = sSql + DALLib.ToParenList(aValues, ",");

                Constants.Execute(cn.ProviderType, cn.ConnectionString, sSql);

                // Failures throw, so the method never returns false.
                return true;
            }

            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Delete a row.
        /// </summary>
        /// <param name="dr">DataRow, ex:mydt.Row[0]</param>
        /// <returns>True</returns>
        public bool DeleteRow(DataRow dr)
        {
            string sSql;
            try
            {
                // Build The SQL Delete
                sSql = dalnoNex.DAL.DALLib.SQL_DELETE + dt.TableName;
                // Key values are read here, before Rows.Remove detaches the row and its values can
                // no longer be read.
                sSql = sSql + SqlWhereClause(dt.PrimaryKey, dr);
                // Remove the Row from the dt
                dt.Rows.Remove(dr);
                // Execute the Delete
                Constants.Execute(cn.ProviderType, cn.ConnectionString, sSql);

                return true;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Update a row.
        /// </summary>
        /// <param name="dr">DataRow</param>
        /// <returns>bool</returns>
        public bool UpdateRow(DataRow dr)
        {
            string sSql;
            ArrayList aFields;

            try
            {
                // Build Sql Update
                sSql = dalnoNex.DAL.DALLib.SQL_UPDATE + dt.TableName;
                // Every column, key columns included, goes into the SET list as name = value. dt
                // itself is not touched: the caller edits dr first, and its current values are
                // what get written.
                sSql = sSql + DALLib.SQL_SET;
                aFields = new ArrayList();
                foreach (DataColumn dc in dt.Columns)
                {
                    aFields.Add(dc.ColumnName + " = " + DALLib.ToSqlParam(dr.ItemArray[dc.Ordinal]));
                }

                sSql = sSql + DALLib.ToCommaList(aFields);
                sSql = sSql + SqlWhereClause(dt.PrimaryKey, dr);
                // Execute the Update
                Constants.Execute(cn.ProviderType, cn.ConnectionString, sSql);
                return true;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the where clause of the current row.
        /// </summary>
        /// <param name="pcPrimaryKeyColumns">DataColumn array</param>
        /// <param name="dr">DataRow</param>
        /// <returns>string</returns>
        public string SqlWhereClause(DataColumn[] pcPrimaryKeyColumns, DataRow dr)
        {
            // Builds SQL_WHERE followed by the key conditions joined with SQL_AND through
            // ToParenList. Example: key columns Id and Year give the parts "Id = <ToSqlParam(Id)>"
            // and "Year = <ToSqlParam(Year)>". Values come from the row passed in, not from _dr.
            string sClause = "";
            ArrayList aClauseParts;
            try
            {
                aClauseParts = new ArrayList();
                foreach (DataColumn dc in pcPrimaryKeyColumns)
                {
                    aClauseParts.Add(dc.ColumnName + " = " + DALLib.ToSqlParam(dr.ItemArray[dc.Ordinal]));
                }

                sClause = sClause + DALLib.SQL_WHERE + DALLib.ToParenList(aClauseParts, DALLib.SQL_AND);
                return sClause;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the data contained in a DataTable as an ArrayList of Arrays.
        /// </summary>
        /// <returns>ArrayList</returns>
        public ArrayList ToArrayList()
        {
            // Not gated by HasData: every row currently in dt becomes an inner ArrayList of its
            // values in column order.
            ArrayList aResult = new ArrayList();
            DataRow dr;
            ArrayList aColumns;
            try
            {
                foreach (DataRow drr in dt.Rows)
                {
                    dr = (DataRow)drr;
                    aColumns = new ArrayList();
                    foreach (DataColumn dc in dt.Columns)
                    {
                        aColumns.Add(dr[dc]);
                    }
                    aResult.Add(aColumns);
                }
                return aResult;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the data contained in a DataTable Column as an ArrayList.
        /// </summary>
        /// <param name="pviColumnIndex">int</param>
        /// <returns>ArrayList</returns>        
        public ArrayList ColumnToArray(int pviColumnIndex)
        {
            // Gated by HasData; an index outside the column range throws and is rewrapped with
            // this method's name.
            ArrayList aResult = new ArrayList();
            try
            {
                if (HasData)
                {
                    foreach (DataRow dr in dt.Rows)
                    {
                        aResult.Add(dr.ItemArray[pviColumnIndex]);
                    }
                }
                return aResult;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Returns an XML document.
        /// </summary>
        /// <returns>XmlDocument</returns>
        public System.Xml.XmlDocument ToXml()
        {
            System.Xml.XmlDocument odoc = new System.Xml.XmlDocument();
            try
            {
                return odoc;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Returns an Xml Schema Document.
        /// </summary>
        /// <returns>XmlDocument</returns>
        public XmlDocument SchemaToXml()
        {
            XmlDocument odoc = new XmlDocument();
            try
            {
                return odoc;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }
        #endregion        
    }
}
