/*
 * Holds the result of one SQL query as a DataTable. The table is loaded by passing the
 * connection's provider type, its connection string and SqlQuery to Constants.DataTableFill, and
 * EOF, BOF and the current row are tracked after each load. The cn connection and SqlQuery must be
 * set, directly or through a Fill overload or constructor, before Fill runs. AddRow, UpdateRow and
 * DeleteRow change the in-memory table, then build INSERT, UPDATE or DELETE text from the table's
 * TableName, columns and PrimaryKey and run it through Constants.Execute on the same connection.
 * GetRows, ToArrayList and ColumnToArray copy the loaded rows out in other shapes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Data;
using System.Collections;
using dalnoNex;
using dalnoNex.IDAL;

using dalnoNex.DAL;

namespace dalnoNex.RAL
{
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class CRALDataTable
    {
        /// <summary>
        /// Both positions are set to 0 by the constructor and by each Fill that returns rows.
        /// </summary>
        private int _AbsolutePosition;
        private int _CurrentRecord;

        private CRALConnection _cn;
        private string _sqlQuery;
        /// <summary>
        /// Points at the first row after a Fill that returns rows; otherwise it keeps its previous
        /// value.
        /// </summary>
        private DataRow _dr;
        private DataTable _dt;

        /// <summary>
        /// Both flags start true, and Fill clears them only when the query returns at least one
        /// row.
        /// </summary>
        private bool _BOF;
        private bool _EOF;

        public int AbsolutePosition
        {
            get { return _AbsolutePosition; }
            set { _AbsolutePosition = value; }
        }
        
        public int CurrentRecord
        {
            get { return _CurrentRecord; }
        }

        /// <summary>
        /// RecordCount, Columns and Rows read _dt directly, so they reflect whatever table the dt
        /// setter or the last Fill left there.
        /// </summary>
        public int RecordCount
        {
            get { return _dt.Rows.Count; }
        }


        public CRALConnection cn
        {
            get { return _cn; }
            set { _cn = value; }
        }
        public string SqlQuery
        {
            get { return _sqlQuery; }
            set { _sqlQuery = value; }
        }
        public DataRow dr
        {
            get { return _dr; }
            set { _dr = value; }
        }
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
        /// Follows EOF only, so assigning dt directly does not change it; it reflects the last
        /// Fill.
        /// </summary>
        public bool HasData
        {
            get { return (!_EOF); }
        }

        public bool BOF
        {
            get { return _BOF; }
        }


        public bool EOF
        {
            get { return _EOF; }
        }

        /// <summary>
        /// Each keyword fragment carries its own spaces so fragments can be joined directly; for
        /// example, SQL_DELETE + "Orders" gives "DELETE FROM Orders". These are public mutable
        /// fields, so changing one changes every statement this instance builds.
        /// </summary>
        public string SQL_AND = " AND ";
        public string SQL_CREATE = "CREATE ";
        public string SQL_DATABASE = "DATABASE ";
        public string SQL_DELETE = "DELETE FROM ";
        public string SQL_DROP = "DROP ";
        public string SQL_FROM = " FROM ";
        public string SQL_INSERT = "INSERT INTO ";
        public string SQL_LIKE = " LIKE ";
        public string SQL_LIKE_ALL = "%";
        public string SQL_OR = " OR ";
        public string SQL_SELECT = "SELECT ";
        public string SQL_SET = " SET ";
        public string SQL_TABLE = "TABLE ";
        public string SQL_UPDATE = "UPDATE ";
        public string SQL_VALUES = " VALUES ";
        public string SQL_WHERE = " WHERE ";

        #region " Constructors"
        /// <summary>
        /// Starts with an empty table, EOF and BOF both true, and a new CRALConnection, so the
        /// other constructors only replace the connection.
        /// </summary>
        public CRALDataTable() : base()
        {
            _EOF = true;
            _BOF = true;
            _CurrentRecord = 0;
            _AbsolutePosition = 0;
            _cn = new CRALConnection();
            _dt = new DataTable();
        }

        public CRALDataTable(CRALConnection pvoSqlConnection)
            : this()
        {
            //init
            _cn = pvoSqlConnection;
        }

        /// <summary>
        /// Runs the query at once, so a failing query surfaces as an exception from the
        /// constructor.
        /// </summary>
        public CRALDataTable(CRALConnection pvoSqlConnection, string pvsSqlQuery) : this()
        {
            _cn = pvoSqlConnection;
            Fill(pvsSqlQuery);
        }
        #endregion
        #region " Net Methods"
        public DataTable Fill()
        {

            // The table and EOF are reset before the query runs, so a failed query leaves an empty
            // table, and an empty result leaves EOF true and HasData false.
            _dt = new DataTable();
            _EOF = true;
            try
            {

                _dt = Constants.DataTableFill(_cn.ProviderType, _cn.ConnectionString, SqlQuery);

                if (_dt.Rows.Count > 0)
                {
                    _EOF = false;
                    _BOF = false;
                    _CurrentRecord = 0;
                    _AbsolutePosition = 0;
                    _dr = _dt.Rows[_CurrentRecord];

                }

                // Returns the same table object that is now held in _dt.
                return dt;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
        }

        public DataTable Fill(string psSqlQuery)
        {
            try
            {
                SqlQuery = psSqlQuery;
                // Errors are wrapped again on top of Fill's own wrapping, and both methods are
                // named Fill, so a failure reads "Error in Fill : Error in Fill : ..." followed by
                // the original message.
                return (Fill());
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
        }

        public DataTable Fill(CRALConnection poSqlConnection, string psSqlQuery)
        {
            try
            {
                cn = poSqlConnection;
                SqlQuery = psSqlQuery;
                return (Fill());
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
        }

        /// <summary>
        /// Returns values as [column, row], the reverse of DataTable order, capped at piMaxRows:
        /// with 3 columns and 10 rows, piMaxRows 4 gives a 3 by 4 array and piMaxRows 20 gives a 3
        /// by 10 array.
        /// </summary>
        public object[,] GetRows(int piMaxRows)
        {           
            // Without data the result is a Columns.Count by 1 array of nulls; with data, a
            // negative piMaxRows makes the array allocation throw, and that error is wrapped
            // below.
            object[,] arSyncResult = new object[dt.Columns.Count, 1];
            int ub = 0;

            try
            {
                // HasData depends on the last Fill, not on the current row count.
                if (HasData)
                {

                    if (piMaxRows > dt.Rows.Count)
                    {
                        ub = dt.Rows.Count;
                    }
                    else
                    {
                        ub = piMaxRows;
                    }

                    //transpose the resultset into the return array
                    arSyncResult = new object[dt.Columns.Count, ub];
                    for (int Row = 0; Row < ub; Row++)
                    {
                        for (int Col = 0; Col < dt.Columns.Count; Col++)
                        {
                            arSyncResult[Col, Row] = dt.Rows[Row].ItemArray[Col];
                        }
                    }

                }

                return arSyncResult;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
        }
        #endregion

        #region "New, Add, Update, Delete"
        //creates a datarow that matches this table's schema
        public DataRow NewRow()
        {
            // The row has this table's columns but is not added to it; pass it to AddRow to store
            // it.
            DataRow newDataRow = dt.NewRow();
            return newDataRow;
        }

        public bool AddRow(DataRow dr)
        {
            System.Collections.ArrayList arColumns;
            System.Collections.ArrayList arParams;
            string sSQL;
            bool bReturn;

            try
            {
                // The row joins dt before the INSERT runs, so if the statement fails the row stays
                // in dt; a row that already belongs to a table makes Rows.Add throw.
                dt.Rows.Add(dr);

                //get the columns from the dt
                arColumns = new System.Collections.ArrayList();
                arParams = new System.Collections.ArrayList();
                sSQL = SQL_INSERT + dt.TableName;
                // Column names and values are collected in the same loop, in column order, so the
                // two parenthesised lists line up position by position; every column is included.
                foreach (DataColumn dc in dt.Columns)
                {
                    arColumns.Add(dc.ColumnName);
                    // Each value goes through DALLib.ToSqlParam and is written into the SQL text
                    // itself rather than bound as a command parameter.
                    arParams.Add(DALLib.ToSqlParam(dr.ItemArray[dc.Ordinal]));
                }
                sSQL += DALLib.ToParenList(arColumns, ",");
                sSQL += SQL_VALUES;
                sSQL += DALLib.ToParenList(arParams, ",");

                Constants.Execute(cn.ProviderType, cn.ConnectionString, sSQL);

                // Reached only when Execute returns without throwing; a failure throws rather than
                // returning false.
                bReturn = true;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
            return bReturn;
        }

        public bool DeleteRow(DataRow dr)
        {
            try
            {
                string sSQL = SQL_DELETE + dt.TableName;
                // The WHERE clause is built while the row is still in the table, before Remove, so
                // its key values are read first.
                sSQL += SqlWhereClause(dt.PrimaryKey, dr);
                dt.Rows.Remove(dr);

                // The database DELETE runs after the local removal, so a failing statement still
                // leaves the row gone from dt.
                Constants.Execute(cn.ProviderType, cn.ConnectionString, sSQL);

                return true;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
        }

        public bool UpdateRow(DataRow dr)
        {
            string sSQL;
            System.Collections.ArrayList arSet;
            bool bReturn;
            try
            {
                sSQL = SQL_UPDATE + dt.TableName;
                sSQL += SQL_SET;

                arSet = new System.Collections.ArrayList();
                // The SET list covers every column, key columns included.
                foreach (DataColumn dc in dt.Columns)
                {
                    arSet.Add(dc.ColumnName + " = " + DALLib.ToSqlParam(dr.ItemArray[dc.Ordinal]));
                }
                sSQL += DALLib.ToCommaList(arSet);

                // Uses the row's current key values, so changing a key column from 5 to 6 makes
                // the statement look for the row whose key is 6.
                sSQL += SqlWhereClause(dt.PrimaryKey, dr);

                Constants.Execute(cn.ProviderType, cn.ConnectionString, sSQL);
                bReturn = true;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
            return bReturn;
        }

        /// <summary>
        /// Builds " WHERE " followed by DALLib.ToParenList of one "column = value" term per key
        /// column, joined with " AND "; dt.PrimaryKey must be set for the UPDATE and DELETE built
        /// on this clause to target specific rows.
        /// </summary>
        public string SqlWhereClause(DataColumn[] pcPrimaryKeyColumns, DataRow dr)
        {
            string sReturn="";
            System.Collections.ArrayList arParams;
            try
            {
                arParams = new System.Collections.ArrayList();
                foreach (DataColumn dc in pcPrimaryKeyColumns)
                {
                    arParams.Add(dc.ColumnName + " = " + DALLib.ToSqlParam(dr.ItemArray[dc.Ordinal]));
                }
                
                sReturn += SQL_WHERE + DALLib.ToParenList(arParams, SQL_AND);

                return sReturn;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
        }
        #endregion


        #region " Conversion Methods"
        /// <summary>
        /// Returns one ArrayList per row, with values in column order and DBNull values kept;
        /// unlike ColumnToArray, it does not check HasData.
        /// </summary>
        public ArrayList ToArrayList()
        {
            ArrayList arReturn = new ArrayList();
            ArrayList arRow;
            try
            {
                foreach (DataRow dr in dt.Rows)
                {
                    arRow = new ArrayList();
                    foreach (DataColumn dc in dt.Columns)
                    {
                        arRow.Add(dr[dc]);
                    }
                    arReturn.Add(arRow);
                }
                return arReturn;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
        }

        /// <summary>
        /// Collects one column, chosen by zero-based position, across all rows; an index outside
        /// the columns throws and is wrapped below, and when there is no data the list comes back
        /// empty.
        /// </summary>
        public ArrayList ColumnToArray(int pviColumnIndex)
        {
            ArrayList arReturn = new ArrayList();
            try
            {
                if (HasData)
                {
                    foreach (DataRow dr in dt.Rows)
                    {
                        arReturn.Add(dr.ItemArray[pviColumnIndex]);
                    }
                }
                return arReturn;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
        }

        #endregion

        #region " XML Methods"
        public XmlDocument SchemaToXml()
        {
            XmlDocument xmlDoc = new XmlDocument();

            try
            {
                return xmlDoc;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
        }
        #endregion
    }
}
