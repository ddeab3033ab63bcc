/*
 * Wraps a DataSet filled from a CRALConnection and a SQL query, and converts it to ArrayLists or
 * XML for COM clients. Fill does the querying: the overloads first store a new query and/or
 * connection, then call the parameterless Fill, which hands the connection's provider type,
 * connection string and query to Constants.GetDataSet. Fill is the only place HasTables is
 * recalculated. Separate methods load a DataSet, its schema, or an inferred schema from an XML
 * file without touching the stored DataSet. Every method rethrows failures as a plain Exception
 * whose message names the method.
 */
using System;
using System.Data;
using System.Xml;
using System.Reflection;

using System.Windows.Forms;

using dalnoNex.DAL;
using System.Runtime.InteropServices;

namespace dalnoNex.RAL
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class CRALDataSet
    {
        #region Class Member Declarations

        private CRALConnection _cn;
        private DataSet _ds;
        private string _SqlQuery;

        /// <summary>
        /// Set only by Fill. Assigning ds directly through its property leaves this flag unchanged.
        /// </summary>
        private bool _hasTables;

        #endregion Class Member Declarations
        #region Public Class Properties

        public CRALConnection cn
        {
            get { return _cn; }
            set { _cn = value; }
        }

        public DataSet ds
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
            get { return _hasTables; }		// Has Tables
        }
        /// <summary>
        /// The inverse of HasTables: true before any successful Fill, and true after a Fill that
        /// returned no tables.
        /// </summary>
        public bool EOF
        {
            get { return !HasTables; }  // Has Tables
        }

        #endregion Public Class Properties
        #region Constructors

        /// <summary>
        /// Every other constructor chains here first, so ds is never null after construction and cn
        /// is either a fresh CRALConnection or the one the caller passed.
        /// </summary>
        public CRALDataSet()
        {
            _hasTables = false;
            this.cn = new CRALConnection();
            this.ds = new DataSet();
        }
        public CRALDataSet(CRALConnection pvoConnection) : this()
        {
            this.cn = pvoConnection;
        }
        /// <summary>
        /// Runs the query during construction, so a failing query makes the constructor itself
        /// throw.
        /// </summary>
        public CRALDataSet(CRALConnection pvoConnection, string pvsSql) : this()
        {
            this.cn = pvoConnection;
            Fill(pvsSql);
        }
        public CRALDataSet(Constants.ProviderTypes pveProviderType, string pvsConnectString) : this()
        {
            this.cn = new CRALConnection(pveProviderType, pvsConnectString);
        }
        #endregion Constructors

        #region Public Methods

        public DataSet Fill()
        {
            // The DataSet and flag are reset before querying, so if GetDataSet throws, ds is left
            // as an empty DataSet and HasTables is false.
            this.ds = new DataSet();
            this._hasTables = false;
            try
            {
                // Uses whatever cn and SqlQuery currently hold. The overloads below set them
                // before calling here.
                this.ds = dalnoNex.DAL.Constants.GetDataSet(this.cn.ProviderType, this.cn.ConnectionString, this.SqlQuery);
                // Example: a query that returns two result sets gives Tables.Count 2, so HasTables
                // becomes true and EOF false.
                if (this.ds.Tables.Count > 0)
                {
                    _hasTables = true;
                }
                return this.ds;
            }
            catch (Exception oException)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }
        }

        public DataSet Fill(string pvsSqlQuery)
        {
            try
            {
                this.SqlQuery = pvsSqlQuery;
                // Because both this method and the inner Fill wrap failures, a query error reaches
                // the caller as "Error in Fill : Error in Fill : ...".
                return Fill();
            }
            catch (Exception oException)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }
        }

        public DataSet Fill(CRALConnection pvoSqlConnection, string pvsSqlQuery)
        {
            try
            {
                this.cn = pvoSqlConnection;
                this.SqlQuery = pvsSqlQuery;
                return Fill();
            }
            catch (Exception oException)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }
        }

        public System.Collections.ArrayList ToArrayList()
        {
            System.Collections.ArrayList x_oArrayList = new System.Collections.ArrayList();
            System.Collections.ArrayList x_Array;
            try
            {
                // With several tables, each table becomes its own ArrayList inside the outer list,
                // so three tables give an outer list of three entries. With exactly one table, the
                // result is that table's list directly, not nested. With zero tables, Tables[0]
                // throws and the catch reports it.
                if (ds.Tables.Count > 1)
                {
                    x_Array = new System.Collections.ArrayList();
                    foreach (DataTable dtb in ds.Tables)
                    {
                        x_Array = dalnoNex.DAL.Constants.ConvertDataTableToArrayList(dtb);
                        x_oArrayList.Add(x_Array);
                    }
                }
                else
                {
                    // This also replaces the empty list created at the top of the method with the
                    // converted table.
                    x_oArrayList = dalnoNex.DAL.Constants.ConvertDataTableToArrayList(ds.Tables[0]);
                }

                return x_oArrayList;
            }
            catch (Exception oException)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }
        }

        public XmlDocument ToXml()
        {
            XmlDocument x_Xml = new XmlDocument();
            try
            {
                // GetXml produces the DataSet's data as an XML string, which is reparsed into an
                // XmlDocument; GetXmlSchema below does the same for the schema only.
                x_Xml.LoadXml(ds.GetXml());
                return x_Xml;
            }
            catch (Exception oException)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }
        }
        public XmlDocument SchemaToXml()
        {
            XmlDocument x_Xml = new XmlDocument();
            try
            {
                x_Xml.LoadXml(ds.GetXmlSchema());
                return x_Xml;
            }
            catch (Exception oException)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }
        }

        public DataSet ReadFromXML(string pvsXMLfilename)
        {
            DataSet x_ds = new DataSet();
            try
            {
                XmlReaderSettings x_Settings = new XmlReaderSettings();
                // DTDs inside the file are parsed rather than rejected. Because the resolver is
                // null on the next line, external DTDs and entities are not fetched.
                x_Settings.DtdProcessing = DtdProcessing.Parse;
                x_Settings.XmlResolver = null;
                using (XmlReader x_Reader = XmlReader.Create(pvsXMLfilename, x_Settings))
                {
                    x_ds.ReadXml(x_Reader);
                }
                return x_ds;
            }
            catch (Exception oException)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }
        }
        public DataSet ReadSchemaFromXML(string pvsXMLfilename)
        {
            DataSet x_ds = new DataSet();
            try
            {
                XmlReaderSettings x_Settings = new XmlReaderSettings();
                x_Settings.DtdProcessing = DtdProcessing.Parse;
                x_Settings.XmlResolver = null;
                using (XmlReader x_Reader = XmlReader.Create(pvsXMLfilename, x_Settings))
                {
                    x_ds.ReadXmlSchema(x_Reader);
                }
                return x_ds;
            }
            catch (Exception oException)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }

        }
        public DataSet InferSchemaFromXML(string pvsXMLfilename, ref string[] prsIgnoreNamespaces)
        {
            DataSet x_ds = new DataSet();
            try
            {
                XmlReaderSettings x_Settings = new XmlReaderSettings();
                x_Settings.DtdProcessing = DtdProcessing.Parse;
                x_Settings.XmlResolver = null;
                using (XmlReader x_Reader = XmlReader.Create(pvsXMLfilename, x_Settings))
                {
                    // Namespaces named in prsIgnoreNamespaces are left out of the inferred schema.
                    // The returned DataSet has structure but no rows.
                    x_ds.InferXmlSchema(x_Reader, prsIgnoreNamespaces);
                }
                return x_ds;

            }
            catch (Exception oException)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + oException.Message);
            }

        }

        #endregion Public Methods

    }
}
