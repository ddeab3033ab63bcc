' OleTableDef keeps table metadata in memory as an ITabledef, using private backing fields that
' start with fixed defaults and are exposed through properties. The Create methods build
' standalone OleField, OleIndex and OleProperty objects. Each instance starts with its own empty
' Fields, Indexes and Properties collections, and setters can replace them. The read-only
' DateCreated, LastUpdated, RecordCount and Updatable report whatever their backing fields were
' initialized with, because nothing in this class assigns them.
Imports IDAO_Constants = dalnoNex.IDAO.IDAO_Constants
Imports ITabledef = dalnoNex.IDAO.ITabledef

Namespace DBM.Ole
    '''<exclude/>
    '''<remarks>
    ''' Internal DBM class corresponding to IDAO.tabledef. It extends ITabledef
    ''' primarily in its methods, rather than new properties or sub-objects.
    ''' </remarks>
    <Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
    Friend Class OleTableDef
        Implements ITabledef


        '<summary>
        '	Retrieve the Attributes of the Tabledef
        '	This property returns the attributes of the tabledef.
        ' Read/write Long.
        '</summary>
        '<remarks>
        ' Bit Masks
        '
        '	Constant				Value			Applicable To
        '	---------------	-----			-------------
        '	dbAttachedODBC	1000000		Linked tables
        '	dbAttachExclusive	10000		Linked Paradox tables
        '	dbAttachSavePWD	20000		Linked ODBC and Paradox tables
        '	dbHiddenObject	1					All database objects
        '	dbSystemObject	2					Tables and recordsets
        '
        '	
        '	so for example if (attributes (Bitwise and) dbSystemObject) <> 0 then the tabledef is a 
        '	system object.
        '	attributes = attributes Bitwise or dbHiddenObject   will make the table a hidden object.
        '</remarks>
        Public Property Attributes() As Integer Implements ITabledef.Attributes
            Get
                ' Callers test flags with bitwise And. For example, with _Attributes = 3, And
                ' dbSystemObject (2) gives 2, which is nonzero, so the table is a system object;
                ' And dbHiddenObject (1) gives 1, so it is hidden too.
                Attributes = _Attributes
            End Get

            Set(ByVal Value As Integer)
                ' The whole mask is replaced and no bits are validated or masked. To add one flag
                ' without losing the others, a caller must Or it with the current value first.
                _Attributes = Value
            End Set
        End Property : Private _Attributes As Integer = 0

        ''' <summary>
        ''' Returns or sets a value that is either zero-length or that contains
        ''' a source database, when working with linked or attached tables.
        ''' </summary>
        Public Property Connect() As String Implements ITabledef.Connect
            Get
                ' The value defaults to an empty string rather than Nothing, so an unlinked
                ' tabledef reports zero length. A caller can still set Nothing through the setter.
                Return _Connect
            End Get

            Set(ByVal Value As String)
                _Connect = Value
            End Set
        End Property : Private _Connect As String = ""


        ''' <summary>
        ''' With no arguments, OleField receives Nothing, dbTypeNotSet and a size of -1. The new
        ''' field is not added to Fields; the caller has to append it.
        ''' </summary>
        Public Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1) As dalnoNex.IDAO.IField Implements ITabledef.CreateField
            Try
                Return New OleField(pvsName, pveType, pvlSize)
            Catch E As Exception
                ' Only the original message survives, behind a prefix. The new System.Exception
                ' has no InnerException, so the original exception type and stack trace are not
                ' passed on.
                Throw New System.Exception("Error in CreateField: " & E.Message)
            End Try
        End Function


        Public Function CreateIndex(Optional ByVal pvsName As String = Nothing) As dalnoNex.IDAO.IIndex Implements ITabledef.CreateIndex
            Try
                ' The index is created detached from Indexes, and a name of Nothing is passed
                ' through unchanged.
                Return New OleIndex(pvsName)
            Catch E As Exception
                Throw New System.Exception("Error in CreateIndex: " & E.Message)
            End Try
        End Function


        Public Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvoValue As Object = Nothing, Optional ByVal pvbDDL As Boolean = False) As dalnoNex.IDAO.IProperty Implements ITabledef.CreateProperty
            Try
                ' All four arguments, including the pvbDDL flag, go straight to OleProperty. The
                ' result is not appended to Properties.
                Return New OleProperty(pvsName, pveType, pvoValue, pvbDDL)
            Catch E As Exception
                Throw New System.Exception("Error in CreateProperty: " & E.Message)
            End Try
        End Function


        ''' <summary>
        ''' This stays Nothing unless the backing field is set elsewhere, since the property has no
        ''' setter.
        ''' </summary>
        Public ReadOnly Property DateCreated() As Object Implements ITabledef.DateCreated
            Get
                Return _DateCreated
            End Get
        End Property : Private _DateCreated As Object = Nothing


        ''' <summary>
        ''' These events are declared Friend, but because each implements an ITabledef event,
        ''' handlers can still attach to them through the interface.
        ''' </summary>
        Friend Event Table_Field_Append As ITabledef.Table_Field_AppendEventHandler Implements ITabledef.Table_Field_Append
        Friend Event Table_Field_Delete As ITabledef.Table_Field_DeleteEventHandler Implements ITabledef.Table_Field_Delete
        Friend Event Table_Field_Rename As ITabledef.Table_Field_RenameEventHandler Implements ITabledef.Table_Field_Rename
        Friend Event Table_Field_Property_Append As ITabledef.Table_Field_Property_AppendEventHandler Implements ITabledef.Table_Field_Property_Append
        Friend Event Table_Field_Property_Delete As ITabledef.Table_Field_Property_DeleteEventHandler Implements ITabledef.Table_Field_Property_Delete


        ''' <summary>
        ''' Each instance gets its own new OleFields from the field initializer. If the setter is
        ''' given Nothing, the getter returns Nothing afterwards.
        ''' </summary>
        Public Property Fields() As IDAO.IFields Implements ITabledef.Fields
            Get
                Return _Fields
            End Get

            Set(ByVal Value As dalnoNex.IDAO.IFields)
                _Fields = Value
            End Set
        End Property : Private _Fields As New OleFields


        Friend Event Table_Index_Append As ITabledef.Table_Index_AppendEventHandler Implements ITabledef.Table_Index_Append
        Friend Event Table_Index_Delete As ITabledef.Table_Index_DeleteEventHandler Implements ITabledef.Table_Index_Delete
        Friend Event Table_Index_Rename As ITabledef.Table_Index_RenameEventHandler Implements ITabledef.Table_Index_Rename

        Friend Event Table_Index_Field_Append As ITabledef.Table_Index_Field_AppendEventHandler Implements ITabledef.Table_Index_Field_Append
        Friend Event Table_Index_Field_Delete As ITabledef.Table_Index_Field_DeleteEventHandler Implements ITabledef.Table_Index_Field_Delete
        Friend Event Table_Index_Field_Rename As ITabledef.Table_Index_Field_RenameEventHandler Implements ITabledef.Table_Index_Field_Rename


        ''' <summary>
        ''' Like Fields, this starts as a fresh OleIndexes per instance and can be swapped out or
        ''' set to Nothing through the setter.
        ''' </summary>
        Public Property Indexes() As IDAO.IIndexes Implements ITabledef.Indexes
            Get
                Return _Indexes
            End Get

            Set(ByVal Value As dalnoNex.IDAO.IIndexes)
                _Indexes = Value
            End Set
        End Property : Private _Indexes As New OleIndexes


        ''' <summary>
        ''' The date on which the DAO object schema was last modified (read-only)
        ''' </summary>
        Public ReadOnly Property LastUpdated() As Object Implements ITabledef.LastUpdated
            Get
                ' This returns Nothing by default, as DateCreated does.
                Return _LastUpdated
            End Get
        End Property : private _LastUpdated As Object = Nothing


        Friend Event Table_Rename As ITabledef.Table_RenameEventHandler Implements ITabledef.Table_Rename


        ''' <summary>
        ''' Name starts as an empty string. The named constructor writes _Name directly, so it does
        ''' not go through this setter.
        ''' </summary>
        Public Property Name() As String Implements ITabledef.Name
            Get
                Return _Name
            End Get

            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property : private _Name As String = ""

        Public Function OpenRecordset(Optional ByVal pveType As IDAO_Constants.RecordsetTypeEnum = IDAO_Constants.RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As IDAO_Constants.RecordsetOptionEnum = IDAO_Constants.RecordsetOptionEnum.dbNotSet) As dalnoNex.IDAO.IRecordset Implements ITabledef.OpenRecordset
            Throw New NotImplementedException("CNetTableDef.OpenRecordset()")
        End Function


        Friend Event Table_Property_Append As ITabledef.Table_Property_AppendEventHandler Implements ITabledef.Table_Property_Append
        Friend Event Table_Property_Delete As ITabledef.Table_Property_DeleteEventHandler Implements ITabledef.Table_Property_Delete

        ''' <summary>
        ''' This starts as a fresh OleProperties collection for each instance and, like the other
        ''' collections, can be replaced wholesale.
        ''' </summary>
        Public Property Properties() As IDAO.IProperties Implements ITabledef.Properties
            Get
                Return _Properties
            End Get

            Set(ByVal Value As dalnoNex.IDAO.IProperties)
                _Properties = Value
            End Set
        End Property : Private _Properties As New OleProperties


        ''' <summary>
        ''' The number of records in the table.
        ''' </summary>
        Public ReadOnly Property RecordCount() As Integer Implements ITabledef.RecordCount
            Get
                ' The value is 0 unless the backing field is assigned; it does not count any rows.
                Return _RecordCount
            End Get
        End Property : Private _RecordCount As Integer = 0


        Public Property SourceTableName() As String Implements ITabledef.SourceTableName
            Get
                ' SourceTableName defaults to an empty string and is stored exactly as given.
                Return _SourceTableName
            End Get

            Set(ByVal Value As String)
                _SourceTableName = Value
            End Set
        End Property : Private _SourceTableName As String = ""

        ''' <summary>
        ''' Whether a tabledef is updatable.
        ''' </summary>
        Public ReadOnly Property Updatable() As Boolean Implements ITabledef.Updatable
            Get
                ' This is False by default.
                Return _Updatable
            End Get
        End Property : Private _Updatable As Boolean = False


        ''' <summary>
        ''' The rule text is stored as given and is not parsed or checked here.
        ''' </summary>
        Public Property ValidationRule() As String Implements ITabledef.ValidationRule
            Get
                Return _ValidationRule
            End Get

            Set(ByVal Value As String)
                _ValidationRule = Value
            End Set
        End Property : Private _ValidationRule As String = ""


        Public Property ValidationText() As String Implements ITabledef.ValidationText
            Get
                ' This defaults to an empty string and is stored exactly as given, just like
                ' ValidationRule.
                Return _ValidationText
            End Get

            Set(ByVal Value As String)
                _ValidationText = Value
            End Set
        End Property : Private _ValidationText As String = ""

        ''' <summary>
        ''' The field initializers for the defaults and the three new collections run as part of
        ''' this constructor.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Constructor: Create a new tabledef.
        ''' </summary>
        Public Sub New(ByVal pvsName As String)
            ' Chaining to the parameterless constructor makes the initializers run once before
            ' _Name is overwritten. A pvsName of Nothing is stored as Nothing instead of the
            ' empty-string default.
            Me.New()
            _Name = pvsName
        End Sub
    End Class
End Namespace
