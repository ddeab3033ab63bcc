Imports System.Xml.Serialization
Imports dalnoNex.IDAO
Imports dalnoNex.RAL
Imports dalnoNex.DAL


Namespace DaoShim
''' <summary>
''' Complete definition of a single table in a database
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("tabledef")> _
Public Interface IDTabledef
    ''' <summary>
    ''' Returns or sets a value that indicates the characteristics of the TableDef object.
    ''' </summary>
    Property Attributes() As Integer

    ''' <summary>
    ''' Returns or sets a value that provides information about the source of an external table.
    ''' </summary>
    Property Connect() As String

    ''' <summary>
    ''' Creates a new Field object.
    ''' </summary>
    Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As Constants.DataTypeEnum = Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1) As IDField

    ''' <summary>
    ''' Creates a new Index object.
    ''' </summary>
    Function CreateIndex(Optional ByVal pvsName As String = Nothing) As IDIndex

    ''' <summary>
    ''' Creates a user-defined Property.
    ''' </summary>
    Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As Constants.DataTypeEnum = Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvsValue As String = Nothing, Optional ByVal pvbDDL As Boolean = False) As IDProperty

    ''' <summary>
    ''' Returns the date the TableDef object was created.
    ''' </summary>
    ReadOnly Property DateCreated() As Date

    ''' <summary>
    ''' Return the collection
    ''' </summary>
    Property Fields() As IDFields

    ''' <summary>
    ''' Return the collection
    ''' </summary>
    Property Indexes() As IDIndexes

    ''' <summary>
    ''' Returns the date the TableDef object was last updated.
    ''' </summary>
    ReadOnly Property LastUpdated() As Object

    ''' <summary>
    ''' Returns or sets the name of the TableDef object.
    ''' </summary>
    Property Name() As String

    ''' <summary>
    ''' Opens a Recordset object based on a TableDef, QueryDef, or SQL statement and appends the Recordset object to the Recordsets collection.
    ''' </summary>
    Function OpenRecordset(Optional ByVal pveType As Constants.RecordsetTypeEnum = Constants.RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As Constants.RecordsetOptionEnum = Constants.RecordsetOptionEnum.dbNotSet) As IDRecordset

    ''' <summary>
    ''' Return the collection
    ''' </summary>
    Property Properties() As IDProperties

    ''' <summary>
    ''' Returns the number of records in a Recordset object or TableDef object.
    '''</summary>
    ReadOnly Property RecordCount() As Integer

    ''' <summary>
    ''' Returns or sets a value that specifies the name of the table in an external database associated with a TableDef object.
    ''' </summary>
    Property SourceTableName() As String

    ''' <summary>
    ''' Returns a value that determines whether records in a Recordset object can be updated.
    ''' </summary>
    ReadOnly Property Updatable() As Boolean

    ''' <summary>
    ''' Returns or sets a value that validates data when changes are made or before a record is added to the table.
    ''' </summary>
    Property ValidationRule() As String

    ''' <summary>
    ''' Returns or sets a value that is displayed when the setting of the ValidationRule property is violated.
    ''' </summary>
    Property ValidationText() As String

End Interface
End Namespace
