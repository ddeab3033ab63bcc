/*
 * Wraps a DataSet filled from a connection and a SQL query, and turns the loaded data into lists
 * or XML. Constructors, properties or the Fill overloads set the connection and query. Every Fill
 * overload ends in the parameterless Fill, which replaces ds with the result of
 * Constants.GetDataSet and sets the flag that HasTables and EOF report. ToArrayList, ToXml and
 * SchemaToXml read whatever ds currently holds. The ReadFromXML family builds and returns separate
 * DataSets without touching ds. Failures are rethrown as a plain Exception whose message starts
 * with the failing method's name.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Xml;


namespace dalnoNex.DAL
{
    /// <summary>
	/// Summary description for CDALDataSet.
	/// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class CDALDataSet
    {
        private CDALConnection _cn;
        private System.Data.DataSet _ds;
        private string _SqlQuery;
        /// <summary>
        /// Only Fill changes this flag. It is false at construction and at the start of each Fill,
        /// and becomes true once a fill returns at least one table.
        /// </summary>
        private bool _hasTables;
        public CDALConnection cn
        {
            get { return _cn; }
            set { _cn = value; }
        }
        public System.Data.DataSet ds
         {
            get { return _ds; }
            set { _ds = value; }
        }
        public string SqlQuery
        {
            get { return _SqlQuery; }
            set { _SqlQuery = value; }
        }
        public bool HasTables
        {
            get { return _hasTables; }
        }
        /// <summary>
        /// EOF is the inverse of HasTables, so it is true before any fill and after a fill that
        /// returned no tables.
        /// </summary>
        public bool EOF
        {
            get { return HasTables != true; }
        }

        /// <summary>
        /// Builds its own CDALConnection with its parameterless constructor. ds starts empty, so
        /// ToArrayList before a Fill has no table to read.
        /// </summary>
        public CDALDataSet()
        {
            _hasTables = false;
            cn = new CDALConnection();
            ds = new DataSet();
        }
        
        public CDALDataSet(dalnoNex.DAL.CDALConnection sc)
        {
            _hasTables = false;
            cn = sc;
            ds = new DataSet();
        }

        /// <summary>
        /// The query runs during construction, so any Fill failure escapes from the constructor
        /// itself.
        /// </summary>
        public CDALDataSet(dalnoNex.DAL.CDALConnection cn, string pvsSql)
        {
            _hasTables = false;
            this.cn = cn;
            ds = new DataSet();
            Fill(pvsSql);
        }

        public CDALDataSet(Constants.ProviderTypes pveProviderType, string pvsConnectString)
        {
            _hasTables = false;
            cn = new CDALConnection(pveProviderType, pvsConnectString);
            ds = new DataSet();
        }


        public DataSet Fill()
        {
            // ds and the flag are reset before the query runs. After a failed fill, ds is an empty
            // DataSet and HasTables is false, instead of still holding the previous result.
            ds = new DataSet();
            _hasTables = false;

            try
            {
                // Only the provider type, connection string and query are handed on, not the
                // CDALConnection object itself.
                ds = Constants.GetDataSet(cn.ProviderType, cn.ConnectionString, SqlQuery);

                if (ds.Tables.Count > 0)
                    _hasTables = true;

            }
            catch (Exception e)
            {
                // The original exception is not attached as InnerException; only its message
                // survives, after the prefix "Error in Fill : ".
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
            return ds;
        }

        /// <summary>
        /// The query is stored in SqlQuery before filling, so it stays set for later parameterless
        /// Fill calls.
        /// </summary>
        public DataSet Fill(string pvsSqlQuery)    
        {
            try
            {
                SqlQuery = pvsSqlQuery;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }

            return Fill();
        }

        /// <summary>
        /// Replaces both the connection and the query, then fills. Both changes remain after the
        /// call, even when the fill fails.
        /// </summary>
        public DataSet Fill(CDALConnection pvoSqlConnection, string pvsSqlQuery)
        {
            try
            {
                cn = pvoSqlConnection;
                SqlQuery = pvsSqlQuery;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }

            return Fill();
        }

        public ArrayList ToArrayList()
        {
            ArrayList olBag = new ArrayList();
            try
            {
                // The result's shape depends on the table count. With two or more tables, each
                // element of olBag is the list for one table, in table order, so two tables give a
                // list of 2 lists. With exactly one table, olBag is that table's list itself. With
                // no tables, Tables[0] throws and the caller gets the wrapped exception.
                if (ds.Tables.Count > 1)
                {
                    ArrayList lTemp = new ArrayList();
                    foreach (DataTable dt in ds.Tables)
                    {
                        lTemp = Constants.ConvertDataTableToArrayList(dt);
                        olBag.Add(lTemp);
                    }
                } 
                else
                {
                    olBag = Constants.ConvertDataTableToArrayList(ds.Tables[0]);
                }
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
            return olBag;
        }

        public XmlDocument ToXml()
        {
            XmlDocument doc = new XmlDocument();
            try
            {
                // GetXml serialises the current data of ds, and loading it gives the caller an
                // XmlDocument instead of a string.
                doc.LoadXml(ds.GetXml());
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
            return doc;
        }

        public XmlDocument SchemaToXml()
        {
            XmlDocument doc = new XmlDocument();
            try
            {
                // Same as ToXml, but only the schema of ds is serialised, not its rows.
                doc.LoadXml(ds.GetXmlSchema());
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
            return doc;
        }

        public DataSet ReadFromXML(string pvsXMLfilename)
        {
            // This local DataSet hides the ds field, so the file's contents come back only through
            // the return value. The ds field and HasTables stay unchanged.
            DataSet ds = new DataSet();
            try
            {
                ds.ReadXml(pvsXMLfilename);
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
            return ds;
        }

        public DataSet ReadSchemaFromXML(string pvsXMLfilename)
        {
            // As in ReadFromXML, the schema-only DataSet is returned and the ds field is left
            // alone.
            DataSet ds = new DataSet();
            try
            {
                ds.ReadXmlSchema(pvsXMLfilename);
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
            return ds;
        }


        public DataSet InferSchemaFromXML(string pvsXMLfilename, ref string[] prsIgnoreNamespaces)
        {
            DataSet ds = new DataSet();
            try
            {
                // Namespaces listed in prsIgnoreNamespaces are left out of the inferred schema.
                // The array is passed by ref but is not reassigned here.
                ds.InferXmlSchema(pvsXMLfilename, prsIgnoreNamespaces);
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
            return ds;
        }

        private static void AdapterUpdate(CDALConnection cn)
        {
            string strSql = "SELECT CategoryID, CategoryName FROM Categories";
            DAFactory.DataAdapterFactory(cn, strSql);
        }

        public void UpdateTable(IDataAdapter da, DataTable dt)
        {
        }
    }
}
