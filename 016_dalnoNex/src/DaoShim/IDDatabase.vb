Imports System.Xml.Serialization
Imports dalnoNex.IDAO


Namespace DaoShim
''' <summary>
''' Interface for the database object
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("database")> Public Interface IDDatabase

    Function LanguageEnumToString(ByVal pveEnum As LanguageConstants.ABX_DB_LANGUAGE_ENUM) As String

    Sub Close()

    ''' <summary>
    ''' Connect is a plain read/write string here, whereas IDAO.IDatabase exposes a CRALConnection
    ''' object instead.
    ''' </summary>
    Property Connect() As String

    Function CreateTableDef(Optional ByVal pvsTableName As String = Nothing) As IDTabledef

    ''' <summary>
    ''' The value is passed as a String, unlike the Object value taken by
    ''' IDAO.IDatabase.CreateProperty.
    ''' </summary>
    Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As Constants.DataTypeEnum = Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvsValue As String = Nothing, Optional ByVal pvbDDL As Boolean = False) As IDProperty

    Function CreateQueryDef(ByVal pvsName As String, ByVal pvsSQL As String) As IDQuerydef

    Function CreateRelation(ByVal pvsName As String) As IDRelation

    Sub Execute(ByVal pvsSource As String, Optional ByVal pveOptions As Constants.RecordsetOptionEnum = Constants.RecordsetOptionEnum.dbNotSet)

    ReadOnly Property Name() As String

    Sub NewPassword(ByVal pvsOldPassword As String, ByVal pvsNewPassword As String)

    ''' <summary>
    ''' OpenDatabase is a parameterized read-only property, so callers read it with a name and an
    ''' optional read-only flag instead of calling a method.
    ''' </summary>
    ReadOnly Property OpenDatabase(ByVal pvsName As String, Optional ByVal pvbReadOnly As Boolean = False) As IDDatabase

    Function OpenRecordset(ByVal pvsSource As String, Optional ByVal pveType As Constants.RecordsetTypeEnum = Constants.RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As Constants.RecordsetOptionEnum = Constants.RecordsetOptionEnum.dbNotSet) As IDRecordset

    ReadOnly Property Properties() As IDProperties

    ''' <summary>
    ''' QueryDefs and RecordSets are skipped when the database is XML-serialized; the other
    ''' collections are not.
    ''' </summary>
    <XmlIgnore()> ReadOnly Property QueryDefs() As IDQuerydefs

    <XmlIgnore()> ReadOnly Property RecordSets() As IDRecordsets

    ReadOnly Property Relations() As IDRelations

    ReadOnly Property TableDefs() As IDTabledefs

    ReadOnly Property Transactions() As Boolean

    ReadOnly Property Updatable() As Boolean

    ReadOnly Property Version() As String

End Interface
End Namespace
