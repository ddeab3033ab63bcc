/*
 * Holds the settings of one database connection and builds a provider object for SQL Server or
 * OleDb from them, to which opening, closing and connect-string building are handed. Setting the
 * provider type or connection string through its property replaces the provider whenever the type
 * is not NONE, and a private flag records whether the last build succeeded. Every delegating
 * method checks that flag first. Close discards the provider and resets the type to NONE, so the
 * type must be set again before a new connection string yields a provider.
 */
using System;
using System.Xml;
using dalnoNex.IDAL;
using dalnoNex.Xml;
using ProviderTypes = dalnoNex.DAL.Constants.ProviderTypes;
using DALConnectionState = dalnoNex.DAL.Constants.DALConnectionState;

namespace dalnoNex.RAL
{
    /// <summary>
    /// COM sees a dual class interface generated from the public members, so adding or reordering
    /// public members changes that interface.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class CRALConnection : IRALConnection
    {
        /// <summary>
        /// True only after a NewProvider call succeeds; cleared when one fails and by Close. The
        /// delegating methods test this flag rather than checking _Provider for null.
        /// </summary>
        private bool bProviderCreated;
        private IRALProvider _Provider;
        private string _ConnectionString;
        private string _DatabaseName;
        private ProviderTypes _ProviderType;
        private string _ServerName;
        private DALConnectionState _State;

        public IRALProvider Provider
        {
            get { return _Provider; }
            set { _Provider = value; }
        }

        public string ConnectionString
        {
            get { return _ConnectionString; }
            set
            {
                _ConnectionString = value;

                // While the type is NONE the string is only stored; a later ProviderType
                // assignment will build the provider with it.
                if (_ProviderType != ProviderTypes.NONE)
                    _Provider = this.NewProvider(_ConnectionString);
            }
        }

        public string DatabaseName
        {
            get { return _DatabaseName; }
            set { _DatabaseName = value; }
        }

        public ProviderTypes ProviderType
        {
            get { return _ProviderType; }
            set
            {
                _ProviderType = value;
                // Setting NONE leaves any existing provider and the created flag as they were.
                if (_ProviderType != ProviderTypes.NONE)
                    _Provider = string.IsNullOrEmpty(_ConnectionString) ? this.NewProvider() : this.NewProvider(_ConnectionString);
            }
        }

        public string ServerName
        {
            get { return _ServerName; }
            set { _ServerName = value; }
        }

        public DALConnectionState State
        {
            get { return _State; }
        }

        public CRALConnection()
        {
            bProviderCreated = false;
            _ConnectionString = null;
            _DatabaseName = null;
            _ProviderType = ProviderTypes.NONE;
            _ServerName = null;
            _State = DALConnectionState.Closed;
        }

        public CRALConnection(ProviderTypes pveProviderType, string pvsConnectionString)
            : this()
        {
            // constructor
            _ProviderType = pveProviderType;
            // The type field was set directly so that only this property setter builds a provider,
            // once, and only when the type is not NONE.
            this.ConnectionString = pvsConnectionString;
        }

        private IRALProvider NewProvider()
        {
            try
            {
                IRALProvider ocProvider;

                // Both NONE and any unlisted type throw, and the catch below rewraps the error as
                // a plain Exception with the method name prefixed.
                switch (this.ProviderType)
                {
                    case ProviderTypes.SqlServer:
                        ocProvider = new CRALSqlServer();
                        break;

                    case ProviderTypes.OleDb:
                        ocProvider = new CRALOleDB();
                        break;

                    case ProviderTypes.NONE:
                        throw new System.Exception("CRALConnection.NewProvider() - ProviderType not set.");

                    default:
                        throw new System.NotSupportedException();
                }

                bProviderCreated = true;

                return ocProvider;
            }
            catch (System.Exception ex)
            {
                // The caller's assignment to _Provider never happens on failure, so the old
                // provider object remains while the flag reports none.
                bProviderCreated = false;
                throw new System.Exception("Error in CRALConnection.NewProvider(): " + ex.Message);
            }
        }

        private IRALProvider NewProvider(string pvsConnectionString)
        {
            try
            {
                IRALProvider ocProvider;

                switch (this.ProviderType)
                {
                    case ProviderTypes.SqlServer:
                        ocProvider = new CRALSqlServer(this);
                        // Only the SQL Server branch copies the provider's state into this
                        // connection; OleDb leaves _State unchanged.
                        _State = ((CRALSqlServer)ocProvider).State;
                        break;

                    case ProviderTypes.OleDb:
                        ocProvider = new CRALOleDB(this);
                        break;

                    case ProviderTypes.NONE:
                        throw new System.Exception("CRALConnection.Newprovider() - ProviderType not set.");

                    default:
                        throw new System.NotSupportedException();
                }

                bProviderCreated = true;

                return ocProvider;
            }
            catch (System.Exception ex)
            {
                bProviderCreated = false;
                // Only the message survives; the original exception type and stack trace are lost.
                throw new System.Exception(ex.Message);
            }
        }

        public string ConnectStringNet()
        {
            string vsConnectString = "";

            // With no provider the result is an empty string rather than an error.
            if (bProviderCreated)
                vsConnectString = _Provider.ConnectStringUP(ServerName, DatabaseName, "", "");

            return vsConnectString;
        }

        public string ConnectStringNet1(string pvsServer)
        {
            string vsConnectString = "";

            // The database is fixed to "master", e.g. for work done before a specific database is
            // chosen.
            if (bProviderCreated)
                vsConnectString = _Provider.ConnectString2(pvsServer, "master");

            return vsConnectString;
        }

        public string ConnectStringNet2(string pvsServer, string pvsDatabase)
        {
            string vsConnectString = "";

            if (bProviderCreated)
                vsConnectString = _Provider.ConnectString2(pvsServer, pvsDatabase);

            return vsConnectString;
        }

        public string ConnectStringNetUP(string pvsServer, string pvsDatabase, string pvsUserID, string pvsPassword)
        {
            string vsConnectString = "";

            if (bProviderCreated )
                vsConnectString = _Provider.ConnectStringUP(pvsServer, pvsDatabase, pvsUserID, pvsPassword);

            return vsConnectString;
        }

        public void Close()
        {
            try
            {
                // If the provider's Close throws, the catch rethrows and none of the fields below
                // are reset.
                if (bProviderCreated)
                    _Provider.Close();

                _State = DALConnectionState.Closed;

                bProviderCreated = false;
                _ConnectionString = "";
                // After this, assigning only a connection string builds no provider, and Open will
                // throw until ProviderType is set again.
                _ProviderType = ProviderTypes.NONE;
                _Provider = null;
            }
            catch (System.Exception ex)
            {
                throw new System.Exception("Error in CRALConnection.Close(): " + ex.Message);
            }
        }

        public void Open()
        {
            try
            {
                // Without a provider the thrown message is wrapped again by the catch, giving
                // "Error in CRALConnection.Open : CRALConnection.Open() - No Provider.".
                if (bProviderCreated)
                {
                    // A false result from the provider leaves the state as it was and raises no
                    // error.
                    if (_Provider.Open())
                        _State = DALConnectionState.Open;
                }
                else
                    throw new System.Exception("CRALConnection.Open() - No Provider.");
            }
            catch (System.Exception ex)
            {
                throw new System.Exception("Error in CRALConnection.Open : " + ex.Message);
            }
        }

        public void Open(string pvsConnectionString)
        {
            try
            {
                // Only assigns the string, which rebuilds the provider; it never calls the
                // provider's Open, so the state becomes Open only through the parameterless Open.
                this.ConnectionString = pvsConnectionString;
            }
            catch (System.Exception ex)
            {
                throw new System.Exception("Error in CRALConnection.Open(connectString) : " + ex.Message);
            }
        }

        public System.Collections.ArrayList ListProviderTypes()
        {
            System.Collections.ArrayList vcList = new System.Collections.ArrayList();

            try
            {
                // The list created above is replaced by the one this call returns.
                vcList = dalnoNex.DAL.Constants.ListProviderTypes();
                return vcList;
            }
            catch (System.Exception ex)
            {
                throw new System.Exception("Error in CRALConnection.ListProviderTypes(): " + ex.Message);
            }
        }

        public XmlDocument ToXml()
        {
            try
            {
                // Builds a Connection root with four child elements in a fixed order, reading each
                // value through its property; the connection string is written unaltered.
                XmlDocument ovXmlDoc = new XmlDocument();
                XmlElement pelemRoot = ovXmlDoc.CreateElement("Connection");
                ovXmlDoc.AppendChild(pelemRoot);

                pelemRoot.AppendChild(Library.CreateElementAndString(ref ovXmlDoc, "ConnectionString", ConnectionString));
                pelemRoot.AppendChild(Library.CreateElementAndString(ref ovXmlDoc, "DatabaseName", DatabaseName));
                pelemRoot.AppendChild(Library.CreateElementAndString(ref ovXmlDoc, "ProviderType", ProviderType.ToString()));
                pelemRoot.AppendChild(Library.CreateElementAndString(ref ovXmlDoc, "ServerName", ServerName));

                return ovXmlDoc;
            }
            catch (System.Exception ex)
            {
                throw new System.Exception("Error in CRALConnection.ToXml(): " + ex.Message);
            }
        }
    }
}
