' Declares the internal recordset contract that DaoShim.IDRecordset mirrors, differing mainly in
' the overloaded Move and a settable Properties collection. Following DAO usage, records are
' reached by Move, Find and Seek and checked with BOF, EOF and NoMatch. Changes start with AddNew
' or Edit and end with Update or CancelUpdate, while EditMode reports the pending state.
Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' Set of records of a table, query or SQL statement
''' </summary>
<XmlRoot("recordset")> Public Interface IRecordset

    ''' <summary>
    ''' Gives the signature for reporting that a recordset has closed, identified by its name.
    ''' </summary>
    Delegate Sub Recordset_CloseEventHandler(ByVal pvsRecordsetName As String)

    Property AbsolutePosition() As Integer

    Sub AddNew()

    ReadOnly Property BOF() As Boolean

    Property Bookmark() As String

    Sub Cancel()

    Sub CancelUpdate()

    ReadOnly Property Clone() As IRecordset

    Sub Close()

    ReadOnly Property DateCreated() As Date

    Sub Delete()

    Sub Edit()

    ReadOnly Property EditMode() As IDAO_Constants.EditModeEnum

    ReadOnly Property EOF() As Boolean

    Property Fields() As IFields

    Property Filter() As String

    Sub FindFirst(ByVal pvsCriteria As String)

    Sub FindLast(ByVal pvsCriteria As String)

    Sub FindNext(ByVal pvsCriteria As String)

    Sub FindPrevious(ByVal pvsCriteria As String)

    Property Index() As String

    ReadOnly Property LastModified() As String

    ReadOnly Property LastUpdated() As Date

    Sub Move(ByVal pviRows As Integer)

    ''' <summary>
    ''' This overload moves relative to a string bookmark; IDRecordset exposes it as MoveB.
    ''' </summary>
    Sub Move(ByVal pviRows As Integer, ByVal pvoBookmark As String)

    Sub MoveFirst()

    Sub MoveLast()

    Sub MoveNext()

    Sub MovePrevious()

    ReadOnly Property Name() As String

    ReadOnly Property NoMatch() As Boolean

    ''' <summary>
    ''' OpenRecordset is a parameterized read-only property, and both type and options default to
    ''' dbNotSet.
    ''' </summary>
    ReadOnly Property OpenRecordset(Optional ByVal pveType As IDAO_Constants.RecordsetTypeEnum = IDAO_Constants.RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As IDAO_Constants.RecordsetOptionEnum = IDAO_Constants.RecordsetOptionEnum.dbNotSet) As IRecordset

    Property Properties() As IProperties

    ReadOnly Property RecordCount() As Integer

    Sub ReQuery()

    ''' <summary>
    ''' Accepts up to ten key values, of which only the first is required.
    ''' </summary>
    Sub Seek(ByVal pvsComparison As String, ByVal pvsKey1 As String, Optional ByVal pvsKey2 As String = Nothing, Optional ByVal pvsKey3 As String = Nothing, Optional ByVal pvsKey4 As String = Nothing, Optional ByVal pvsKey5 As String = Nothing, Optional ByVal pvsKey6 As String = Nothing, Optional ByVal pvsKey7 As String = Nothing, Optional ByVal pvsKey8 As String = Nothing, Optional ByVal pvsKey9 As String = Nothing, Optional ByVal pvsKey10 As String = Nothing)

    Property Sort() As String

    ReadOnly Property Transactions() As Boolean

    ''' <summary>
    ''' Type is untyped Object.
    ''' </summary>
    ReadOnly Property Type() As Object

    ReadOnly Property Updatable() As Boolean

    Sub Update()

    ReadOnly Property ValidationRule() As String

    ReadOnly Property ValidationText() As String

End Interface
End Namespace
