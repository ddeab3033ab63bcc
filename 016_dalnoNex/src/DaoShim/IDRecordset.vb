' Declares the COM-facing recordset contract as a dual interface, so it supports both early-bound
' and late-bound calls, and mirrors IDAO.IRecordset. Following DAO usage, the Move, Find and Seek
' members change the position, which is read back through BOF, EOF, NoMatch and AbsolutePosition.
Imports System.Xml.Serialization
Imports dalnoNex.IDAO


Namespace DaoShim
''' <summary>
''' Set of records of a table, query or SQL statement
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsDual), XmlRoot("recordset")> Public Interface IDRecordset

    Property AbsolutePosition() As Integer

    Sub AddNew()

    ReadOnly Property BOF() As Boolean

    ''' <summary>
    ''' Bookmarks are strings, the same type that LastModified returns and MoveB accepts.
    ''' </summary>
    Property Bookmark() As String

    Sub Cancel()

    Sub CancelUpdate()

    ''' <summary>
    ''' Clone is a read-only property rather than a method, and so is OpenRecordset below.
    ''' </summary>
    ReadOnly Property Clone() As IDRecordset

    Sub Close()

    ReadOnly Property DateCreated() As Date

    Sub Delete()

    Sub Edit()

    ReadOnly Property EditMode() As Constants.EditModeEnum

    ReadOnly Property EOF() As Boolean

    Property Fields() As IDFields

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
    ''' Carries the two-argument Move overload of IDAO.IRecordset under its own name, because a COM
    ''' interface cannot expose two members that are both named Move.
    ''' </summary>
    Sub MoveB(ByVal pviRows As Integer, ByVal pvoBookmark As String)

    Sub MoveFirst()

    Sub MoveLast()

    Sub MoveNext()

    Sub MovePrevious()

    ReadOnly Property Name() As String

    ReadOnly Property NoMatch() As Boolean

    ReadOnly Property OpenRecordset(Optional ByVal pveType As Constants.RecordsetTypeEnum = Constants.RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As Constants.RecordsetOptionEnum = Constants.RecordsetOptionEnum.dbNotSet) As IDRecordset

    ReadOnly Property Properties() As IDProperties

    ReadOnly Property RecordCount() As Integer

    Sub ReQuery()

    ''' <summary>
    ''' Takes the comparison as a string plus up to ten key values; only the first key is required,
    ''' and the rest default to Nothing.
    ''' </summary>
    Sub Seek(ByVal pvsComparison As String, ByVal pvsKey1 As String, Optional ByVal pvsKey2 As String = Nothing, Optional ByVal pvsKey3 As String = Nothing, Optional ByVal pvsKey4 As String = Nothing, Optional ByVal pvsKey5 As String = Nothing, Optional ByVal pvsKey6 As String = Nothing, Optional ByVal pvsKey7 As String = Nothing, Optional ByVal pvsKey8 As String = Nothing, Optional ByVal pvsKey9 As String = Nothing, Optional ByVal pvsKey10 As String = Nothing)

    Property Sort() As String

    ReadOnly Property Transactions() As Boolean

    ''' <summary>
    ''' Type is untyped Object rather than a RecordsetTypeEnum.
    ''' </summary>
    ReadOnly Property Type() As Object

    ReadOnly Property Updatable() As Boolean

    Sub Update()

    ReadOnly Property ValidationRule() As String

    ReadOnly Property ValidationText() As String

End Interface
End Namespace
