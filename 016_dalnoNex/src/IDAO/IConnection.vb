Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' Defines an interface to connection objects
''' </summary>
<XmlRoot("connection")> Public Interface IConnection

    ''' <summary>
    ''' Returns a value that indicates how the connection to a database was opened. Read-only.
    ''' </summary>
    ReadOnly Property ConnectString() As String

    ''' <summary>
    ''' Returns the database within a database server to which the connection is made.
    ''' </summary>
    ReadOnly Property DatabaseName() As String

    ''' <summary>
    ''' Returns the name of a Connection object over which a DAO Database or Recordset is opened, or returns the name of a Recordset object on the Recordsets collection.
    ''' </summary>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Returns or sets the provider used by the connection.
    ''' </summary>
    <XmlIgnore()> Property Provider() As dalnoNex.IDAL.IDALProvider

    ''' <summary>
    ''' Returns or sets a value that indicates the provider type for opening a database.
    ''' </summary>
    Property ProviderType() As dalnoNex.DAL.Constants.ProviderTypes

    ''' <summary>
    ''' Returns or sets a value that identifies the server.
    ''' </summary>
    Property ServerName() As String

End Interface
End Namespace
