Imports System.Xml.Serialization
Imports dalnoNex.DAL
Imports dalnoNex.RAL


Namespace IDAO
''' <summary>
''' Interface for the database object
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsDual), XmlRoot("database")> Public Interface IDatabase
    ''' <summary>
    ''' Delegate for closing the database and generic database exception reporting with the upper layer.
    ''' </summary>
    Delegate Sub Database_CloseEventHandler(ByVal pvsDatabasename As String)

    ''' <summary>
    ''' Convert an enumerated value into a string
    ''' </summary>
    Function LanguageEnumToString(ByVal pveEnum As LanguageConstants.ABX_DB_LANGUAGE_ENUM) As String

    ''' <summary>
    ''' The Database_CloseEventHandler delegate declared above receives only the database name. A
    ''' handler reacting to a close therefore identifies the database by name, not by object. This
    ''' interface has no OpenDatabase member, unlike IDDatabase, and CreateProperty takes its value
    ''' as an Object rather than a String.
    ''' </summary>
    Sub Close()

    ''' <summary>
    ''' Connection is the concrete CRALConnection class rather than an interface, and it carries no
    ''' XmlIgnore, so it is included when a database is written to XML. Among the collections here,
    ''' only QueryDefs is excluded from XML. IDDatabase excludes RecordSets as well, and it exposes
    ''' no Connection member at all, so COM clients of that interface cannot reach the connection.
    ''' </summary>
    Property Connection As CRALConnection

    ''' <summary>
    ''' Creates a new TableDef object <i>in</i> the indexed Database or <i>at</i> the indexed DBEngine object.
    ''' </summary>
    Function CreateTableDef(Optional ByVal pvsTableName As String = Nothing) As ITabledef

    ''' <summary>
    ''' Creates a Property object.
    ''' </summary>
    Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvoValue As Object = Nothing, Optional ByVal pvbDDL As Boolean = False) As IProperty

    ''' <summary>
    ''' Creates a new QueryDef object based on the supplied SQL statement, delete the previous instance of the query if it exists
    ''' </summary>
    Function CreateQueryDef(ByVal pvsName As String, ByVal pvsSQL As String) As IQuerydef

    ''' <summary>
    ''' Create a new Relation object and append it to the Relations collection
    ''' </summary>
    ''' <param name="pvsName">Name of the Relation object.
    ''' </param>
    Function CreateRelation(ByVal pvsName As String) As IRelation

    ''' <summary>
    ''' Executes an action query. 
    ''' If the Connection object is ODBC-enabled, pvsSource can be a name of a Connection object. 
    ''' </summary>
    Sub Execute(ByVal pvsSource As String, Optional ByVal pveOptions As IDAO_Constants.RecordsetOptionEnum = IDAO_Constants.RecordsetOptionEnum.dbNotSet)

    ''' <summary>
    ''' Returns the name of a <i>DBEngine</i> object on the <i>Databases</i> collection, a Database object on a Databases or Workspace collection, a Recordset object on the Recordsets collection, 
    ''' or a TableDef, Field, or Parameter object on the appropriate collection.
    ''' </summary>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Changes the password of an opened <i>Database</i>
    ''' </summary>
    Sub NewPassword(ByVal pvsOldPassword As String, ByVal pvsNewPassword As String)

    ''' <summary>
    ''' Creates a new Recordset object but <b>does not</b> append the new Recordset object to the Recordsets collection.
    ''' </summary>
    Function OpenRecordset(ByVal pvsSource As String, Optional ByVal pveType As IDAO_Constants.RecordsetTypeEnum = IDAO_Constants.RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As IDAO_Constants.RecordsetOptionEnum = IDAO_Constants.RecordsetOptionEnum.dbNotSet) As IRecordset

    ''' <summary>
    ''' Return the collection of properties
    ''' </summary>
    ReadOnly Property Properties() As IProperties

    ''' <summary>
    ''' Return the collection of QueryDefs
    ''' </summary>
    <XmlIgnore()> ReadOnly Property QueryDefs() As IQuerydefs

    ''' <summary>
    ''' Return the collection of Recordsets
    ''' </summary>
    ReadOnly Property RecordSets() As IRecordsets

    ''' <summary>
    ''' Return the collection of Relations
    ''' </summary>
    ReadOnly Property Relations() As IRelations

    ''' <summary>
    ''' Returns the TableDefs collection
    ''' </summary>
    ReadOnly Property TableDefs() As ITabledefs

    ''' <summary>
    ''' Returns a value that indicates whether transactions are enabled on a Database object.
    ''' </summary>
    ReadOnly Property Transactions() As Boolean

    ''' <summary>
    ''' Returns a value that indicates whether a Database, Field, Parameter, QueryDef, Index, or Recordset object is updatable. 
    ''' </summary>
    ReadOnly Property Updatable() As Boolean

    ''' <summary>
    ''' Returns a value that indicates the version of the Microsoft Jet database engine used to open the database.
    ''' </summary>
    ReadOnly Property Version() As String

End Interface
End Namespace
