/*
 * Describes a database connection for the data access layer and keeps a provider object in step
 * with it. The connection stores the server, database, connection string and provider type. The
 * ConnectString overloads hand their work to the provider, and the ConnectionString and
 * ProviderType setters push their values into it. ToXml writes the four stored values under one
 * Connection element, and a small name/value holder for one column is also defined.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Xml;
using DALC=dalnoNex.DAL;
using System.Reflection;

namespace dalnoNex.DAL
{
	/// <summary>
	/// A connection to a database, used by the Data Access layer
	/// </summary>
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class CDALConnection : dalnoNex.IDAL.IDALConnection
	{
		private string _ConnectionString;
		private string _DatabaseName;
		/// <summary>
		/// Every ConnectString overload and the ConnectionString setter go through this object, so
		/// it must not be null when they are called; each constructor assigns one.
		/// </summary>
		private dalnoNex.IDAL.IDALProvider _Provider;
		private Constants.ProviderTypes _ProviderType;
		private string _ServerName;

		#region Constructors and Finalizers
		public CDALConnection()
			:base()
		{
			_ConnectionString = null;
			_DatabaseName = null;
			_ProviderType = Constants.ProviderTypes.NONE;
			_ServerName = null;
			// Sets _Provider even when no provider type is given, so the chained constructors
			// below start from a non-null provider.
			_Provider =  new DALC.CDALProvider();
		}

		public CDALConnection(Constants.ProviderTypes ProviderType)
			: this()
		{
			_ProviderType = ProviderType;
			// Replaces the provider made by the chained constructor with one built for the
			// requested type.
			_Provider = new CDALProvider(ProviderType);
		}

		public CDALConnection(Constants.ProviderTypes ProviderType, string ConnectionString)
			: this()
		{
			_ProviderType = ProviderType;
			_ConnectionString = ConnectionString;
			// The type and connection string are assigned before this line, so both are already
			// set when the provider receives this connection.
			_Provider = new CDALProvider(this);
		}

		#endregion

		#region Public Properties
		
		public string ConnectionString
		{
			get
			{
				return _ConnectionString;
			}
			set
			{
				_ConnectionString = value;
				// Keeps the provider's copy equal to the stored value; replacing the provider
				// later through Provider or ProviderType does not repeat this step.
				_Provider.ConnectionString = value;
			}
		}

		public string ConnectString()
		{
			// Uses the stored server and database, with an empty user ID and password.
			return _Provider.ConnectString(this.ServerName, this.DatabaseName, "", "");
		}

		public string ConnectString(string pvsServer)
		{
			// With only a server given, the database name passed on is "master".
			return _Provider.ConnectString(pvsServer, "master");
		}

		public string ConnectString(string pvsServer, string pvsDatabase)
		{
			return _Provider.ConnectString(pvsServer, pvsDatabase);
		}

		public string ConnectString(string pvsServer, string pvsDatabase, string pvsUserID, string pvsPassword)
		{
			string sConnectString = "";
			sConnectString = _Provider.ConnectString(pvsServer, pvsDatabase, pvsUserID, pvsPassword);
			return sConnectString;
		}

		public string DatabaseName
		{
			get
			{
				return _DatabaseName;
			}
			set
			{
				_DatabaseName = value;
			}
		}

		public dalnoNex.IDAL.IDALProvider Provider
		{
			get
			{
				return _Provider;
			}
			set
			{
				_Provider = value;
			}
		}

		public Constants.ProviderTypes ProviderType
		{
			get
			{
				return _ProviderType;
			}
			set
			{
				_ProviderType = value;
				// Builds a new provider for the type, so any provider set earlier is dropped, and
				// this setter does not hand the current connection string to the new provider.
				_Provider = new DALC.CDALProvider(_ProviderType);
				_Provider.ProviderType = value;
			}
		}

		public string ServerName
		{
			get
			{
				return _ServerName;
			}
			set
			{
				_ServerName = value;
			}
		}

		#endregion

		#region Public Methods
		public ArrayList ListProviderTypes()
		{
			ArrayList alTypes = new ArrayList();
			try
			{
				alTypes = Constants.ListProviderTypes();
				return alTypes;
			}
			catch (Exception exError)
			{
				// Any failure is rethrown as a plain Exception with the method name in front, e.g.
				// "Error in ListProviderTypes : " followed by the original message.
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exError.Message);
			}
		}

		public XmlDocument ToXml()
		{
			try
			{
				XmlDocument xdDoc = new XmlDocument();
				XmlElement xeConnection = xdDoc.CreateElement("Connection");
				xdDoc.AppendChild(xeConnection);

				// Children are written in a fixed order: ConnectionString, DatabaseName,
				// ProviderType as its enum name (NONE for a fresh connection), then ServerName.
				xeConnection.AppendChild(Xml.Library.CreateElementAndString(ref xdDoc, "ConnectionString", this.ConnectionString));
				xeConnection.AppendChild(Xml.Library.CreateElementAndString(ref xdDoc, "DatabaseName", this.DatabaseName));
				xeConnection.AppendChild(Xml.Library.CreateElementAndString(ref xdDoc, "ProviderType", this.ProviderType.ToString()));
				xeConnection.AppendChild(Xml.Library.CreateElementAndString(ref xdDoc, "ServerName", this.ServerName));

				return xdDoc;
			}
			catch (Exception exError)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exError.Message);
			}
		}

		#endregion
	}

	/// <summary>
	/// The value of a column in a database table
	/// </summary>
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class CDALColumnValue
	{
		private string _Name;
		private Object _Value;

		#region Public Properties
		public string Name
		{
			get
			{
				return _Name;
			}
			set
			{
				_Name = value;
			}
		}

		public Object Value
		{
			get
			{
				return _Value;
			}
			set
			{
				_Value = value;
			}
		}

		#endregion
		#region Constructors and Finalizers
		public CDALColumnValue()
		{
			// A new column value starts with an empty name and a null value.
			_Name = "";
			_Value = null;
		}

		#endregion
	}
}
