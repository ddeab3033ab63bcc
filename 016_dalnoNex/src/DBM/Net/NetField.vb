' Holds the metadata and current value of one database field in memory. It can be filled from
' another IField, from a System.Data.DataColumn, or from a name, type and size. Changes are
' tracked with two flags: the first assignment through Value only marks the field initialized, and
' later assignments mark it modified. IsModified is true only when both flags are set. Renames and
' additions or removals in the field's property list are raised again as events that carry the
' field name, so an owner can follow them. Most other members simply store and return their value.
Option Explicit On

Namespace DBM.Net
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class NetField
    Implements IDAO.IField
    Private _AllowZeroLength As Boolean = False
    Private _Attributes As Integer = 0
    Private _Caption As String = ""
    Private _CaptionIsVertical As Boolean = False
    Private _DataUpdatable As Boolean = False
    Private _DefaultValue As Object = ""
    Private _Description As String = ""
    Private _FieldSize As Integer = 0
    Private _ForeignName As String = ""
    ''' <summary>
    ''' Nothing in this class assigns this field, so GetChunk returns whatever it holds regardless
    ''' of its offset and size arguments.
    ''' </summary>
    Private _Chunk As Object
    ''' <summary>
    ''' Set by the Value setter's first assignment and by the constructors that copy a known value.
    ''' It tells a starting value apart from a later edit.
    ''' </summary>
    Private _IsInitialized As Boolean = False
    Private _IsModified As Boolean = False
    Friend Event Field_Rename As IDAO.IField.Field_RenameEventHandler
    Private _Name As String = ""
    ''' <summary>
    ''' A value of -1 means no position has been assigned yet.
    ''' </summary>
    Private _OrdinalPosition As Integer = -1
    ''' <summary>
    ''' Because it is declared WithEvents, each new list assigned here gets its Property_Append and
    ''' Property_Delete events routed to the handlers below.
    ''' </summary>
    Private WithEvents _Properties As New NetProperties
    Friend Event Field_Property_Append As IDAO.IField.Field_Property_AppendEventHandler
    Friend Event Field_Property_Delete As IDAO.IField.Field_Property_DeleteEventHandler
    Private _Required As Boolean = False
    Private _Size As Integer = 0
    Private _SourceField As String = ""
    Private _SourceTable As String = ""
    Private _Type As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet
    Private _ValidateOnSet As Boolean = False
    Private _ValidationRule As String = ""
    Private _ValidationText As String = ""
    ''' <summary>
    ''' Friend access lets other code in the assembly set the value directly, which changes neither
    ''' tracking flag.
    ''' </summary>
    Friend _Value As Object = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal pvoField As IDAO.IField)
        Try
            With Me
                ._AllowZeroLength = pvoField.AllowZeroLength
                ._Attributes = pvoField.Attributes
                ._DataUpdatable = pvoField.DataUpdatable
                ._DefaultValue = pvoField.DefaultValue
                ._FieldSize = pvoField.FieldSize
                ._ForeignName = pvoField.ForeignName
                ._Name = pvoField.Name
                ._OrdinalPosition = pvoField.OrdinalPosition
                ' Assigning to the WithEvents field moves the append and delete handlers onto the
                ' source field's property list.
                ._Properties = pvoField.Properties
                ._Required = pvoField.Required
                ._Size = pvoField.Size
                ._SourceField = pvoField.SourceField
                ._SourceTable = pvoField.SourceTable
                ._Type = pvoField.Type
                ._ValidateOnSet = pvoField.ValidateOnSet
                ._ValidationRule = pvoField.ValidationRule
                ._ValidationText = pvoField.ValidationText
                ._Value = pvoField.Value
                ' Marking the copy initialized means its first Value assignment already counts as
                ' a modification.
                ._IsInitialized = True
            End With
        Catch ex As Exception
            Throw New Exception("Error in NetField.New: " & ex.Message)
        End Try
    End Sub

    Public Sub New(ByVal pvsName As String, Optional ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1)
        Try
            With Me
                ' Goes through the property setters, so Field_Rename is raised with an empty old
                ' name. No handler can be attached yet inside the constructor, so nothing receives
                ' it.
                .Name = pvsName
                .Type = pveType
                ' When no size is passed, the default of -1 is stored.
                .Size = pvlSize
            End With
        Catch ex As Exception
            Throw New Exception("Error in NetField.New: " & ex.Message)
        End Try
    End Sub

    Public Sub New(ByVal pvsName As String, ByVal pvsForeignName As String)
        Try
            With Me
                .Name = pvsName
                .ForeignName = pvsForeignName
            End With
        Catch ex As Exception
            Throw New Exception("Error in NetField.New: " & ex.Message)
        End Try
    End Sub

    Public Sub New(ByVal pvoColumn As System.Data.DataColumn)
        Try
            With Me
                ' A column that allows DBNull is treated as allowing zero-length values; otherwise
                ' the False default stays.
                If pvoColumn.AllowDBNull Then ._AllowZeroLength = True
                ' Attributes gets only the auto-increment flag for such columns, and stays 0 for
                ' all others.
                If pvoColumn.AutoIncrement Then ._Attributes = IDAO.IDAO_Constants.FieldAttributeEnum.dbAutoIncrField
                ._DefaultValue = pvoColumn.DefaultValue
                ' MaxLength fills both FieldSize and Size. ADO.NET reports -1 for columns with no
                ' length limit, such as numeric ones.
                ._FieldSize = pvoColumn.MaxLength
                ._Name = pvoColumn.ColumnName
                ._OrdinalPosition = pvoColumn.Ordinal
                ' Wraps the column's ExtendedProperties, so column-level metadata becomes the
                ' field's property list.
                ._Properties = New NetProperties(pvoColumn.ExtendedProperties)
                ._Size = pvoColumn.MaxLength
                ' Requires the column to belong to a table; a detached column has no Table, and
                ' this line throws.
                ._SourceTable = pvoColumn.Table.TableName
                ._Type = CType(CNetSql.DAODataTypeT(pvoColumn.DataType), IDAO.IDAO_Constants.DataTypeEnum)
            End With
        Catch ex As Exception
            Throw New Exception("Error in NetField.New: " & ex.Message)
        End Try
    End Sub

    Public Sub New(ByVal pvoField As System.Data.DataColumn, ByVal pvoValue As Object)
        ' The column constructor leaves the field uninitialized. Setting the flag after storing
        ' the value makes the next Value assignment count as a modification.
        Me.New(pvoField)
        Try
            _Value = pvoValue
            _IsInitialized = True
        Catch ex As Exception
            Throw New Exception("Error in New NetField(DataColumn,Object) : " & ex.Message)
        End Try

    End Sub

    Public Sub New(ByVal pvsName As String, ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum, ByVal pviSize As Integer, ByVal pviOrdinal As Integer, ByVal pvsTableName As String, ByVal pvbAllowNull As Boolean, ByVal pvbIsAutoIncrement As Boolean, ByVal pvbIsReadOnly As Boolean)
        ' Name, type and size go through the property setters; the remaining arguments are written
        ' straight to the fields.
        Me.New(pvsName, pveType, pviSize)
        _AllowZeroLength = pvbAllowNull
        ' DataUpdatable has no setter, so a read-only field can only be expressed here, as the
        ' inverse of pvbIsReadOnly.
        _DataUpdatable = Not pvbIsReadOnly
        If pvbIsAutoIncrement Then
            _Attributes = IDAO.IDAO_Constants.FieldAttributeEnum.dbAutoIncrField
        End If
        _OrdinalPosition = pviOrdinal
        _SourceTable = pvsTableName
    End Sub

    Public Property AllowZeroLength() As Boolean Implements IDAO.IField.AllowZeroLength
        Get
            Return _AllowZeroLength
        End Get
        Set(ByVal pvbAllowZeroLength As Boolean)
            _AllowZeroLength = pvbAllowZeroLength
        End Set
    End Property

    Public Sub AppendChunk(ByVal psSource As Object) Implements IDAO.IField.AppendChunk
        Throw (New NotImplementedException("AppendChunk"))
    End Sub

    Public Property Attributes() As Integer Implements IDAO.IField.Attributes
        Get
            Return _Attributes
        End Get
        Set(ByVal pviValue As Integer)
            _Attributes = pviValue
        End Set
    End Property

    Public Property Caption() As String Implements IDAO.IField.Caption
        Get
            Return _Caption
        End Get
        Set(ByVal pvsValue As String)
            _Caption = pvsValue
        End Set
    End Property

    Public Property CaptionIsVertical() As Boolean Implements IDAO.IField.CaptionIsVertical
        Get
            Return _CaptionIsVertical
        End Get
        Set(ByVal Value As Boolean)
            _CaptionIsVertical = Value
        End Set
    End Property

    Public Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvsValue As String = Nothing, Optional ByVal pvbDDL As Boolean = False) As IDAO.IProperty Implements IDAO.IField.CreateProperty
        Try
            ' The new property is appended to this field's list, which triggers ehPropertyAppend
            ' and so Field_Property_Append before the property is returned.
            Dim loProperty As IDAO.IProperty = New NetProperty(pvsName, pveType, pvsValue, pvbDDL)
            _Properties.Append(loProperty)
            Return loProperty
        Catch ex As Exception
            Throw New Exception("Error in CreateProperty: " & ex.Message)
        End Try
    End Function

    Public ReadOnly Property DataUpdatable() As Boolean Implements IDAO.IField.DataUpdatable
        Get
            Return (_DataUpdatable)
        End Get
    End Property

    Public Property DefaultValue() As String Implements IDAO.IField.DefaultValue
        Get
            ' A DBNull default from a DataColumn or a stored default of Nothing yields an empty string.
            Return Convert.ToString(_DefaultValue)
        End Get
        Set(ByVal pvsDefaultValue As String)
            _DefaultValue = pvsDefaultValue
        End Set
    End Property

    Public Property Description() As String Implements IDAO.IField.Description
        Get
            Return (_Description)
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public ReadOnly Property FieldSize() As Integer Implements IDAO.IField.FieldSize
        Get
            Return _FieldSize
        End Get
    End Property

    Public Property ForeignName() As String Implements IDAO.IField.ForeignName
        Get
            Return _ForeignName
        End Get
        Set(ByVal Value As String)
            _ForeignName = Value
        End Set
    End Property

    Public ReadOnly Property GetChunk(ByVal pvlOffset As Integer, ByVal pvlNumBytes As Integer) As Object
        Get
            Return _Chunk
        End Get
    End Property

    Public ReadOnly Property IsModified() As Boolean Implements IDAO.IField.IsModified
        Get
            ' Both flags must be set, so a value stored by the first assignment alone never
            ' reports as modified.
            Return _IsInitialized And _IsModified
        End Get
    End Property

    Public Property Name() As String Implements IDAO.IField.Name
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            ' The event fires before the new name is stored, so handlers still read the old name
            ' from the field and get both names as arguments.
            RaiseEvent Field_Rename(_Name, Value)
            _Name = Value
        End Set
    End Property

    Public Property OrdinalPosition() As Integer Implements IDAO.IField.OrdinalPosition
        Get
            Return _OrdinalPosition
        End Get
        Set(ByVal Value As Integer)
            _OrdinalPosition = Value
        End Set
    End Property

    Public Property Properties() As IDAO.IProperties Implements IDAO.IField.Properties
        Get
            Return _Properties
        End Get
        Set(ByVal pvoProperties As IDAO.IProperties)
            _Properties = pvoProperties
        End Set
    End Property

    Private Sub ehPropertyAppend(ByVal pvoProperty As IDAO.IProperty) Handles _Properties.Property_Append
        Try
            ' Passes the field name along with the property, because the list's own event does not
            ' say which field it belongs to.
            RaiseEvent Field_Property_Append(Name, pvoProperty)
            ' DoEvents processes pending window messages, so UI code can run before control
            ' returns to the caller that changed the list.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    Private Sub ehPropertyDelete(ByVal pvsPropertyName As String) Handles _Properties.Property_Delete
        Try
            ' Forwards the deletion together with the field name, as ehPropertyAppend does for
            ' additions.
            RaiseEvent Field_Property_Delete(Name, pvsPropertyName)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    Public Property Required() As Boolean Implements IDAO.IField.Required
        Get
            Return _Required
        End Get
        Set(ByVal Value As Boolean)
            _Required = Value
        End Set
    End Property

    Public Property Size() As Integer Implements IDAO.IField.Size
        Get
            Return _Size
        End Get
        Set(ByVal Value As Integer)
            _Size = Value
        End Set
    End Property

    Public ReadOnly Property SourceField() As String Implements IDAO.IField.SourceField
        Get
            Return _SourceField
        End Get
    End Property

    Public ReadOnly Property SourceTable() As String Implements IDAO.IField.SourceTable
        Get
            Return _SourceTable
        End Get
    End Property

    Public Property Type() As IDAO.IDAO_Constants.DataTypeEnum Implements IDAO.IField.Type
        Get
            Return _Type
        End Get
        Set(ByVal Value As IDAO.IDAO_Constants.DataTypeEnum)
            _Type = Value
        End Set
    End Property

    Public Property ValidateOnSet() As Boolean Implements IDAO.IField.ValidateOnSet
        Get
            Return _ValidateOnSet
        End Get
        Set(ByVal Value As Boolean)
            _ValidateOnSet = Value
        End Set
    End Property

    Public Property ValidationRule() As String Implements IDAO.IField.ValidationRule
        Get
            Return _ValidationRule
        End Get
        Set(ByVal Value As String)
            _ValidationRule = Value
        End Set
    End Property

    Public Property ValidationText() As String Implements IDAO.IField.ValidationText
        Get
            Return _ValidationText
        End Get
        Set(ByVal Value As String)
            _ValidationText = Value
        End Set
    End Property

    Public Property Value() As Object Implements IDAO.IField.Value
        Get
            Return _Value
        End Get
        Set(ByVal Value As Object)
            _Value = Value
            ' Worked example for a field built with New(): setting "A" only marks it initialized,
            ' and IsModified is False. Setting "B" next marks it modified, and IsModified becomes
            ' True.
            If _IsInitialized Then
                _IsModified = True
            Else
                _IsInitialized = True
            End If
        End Set
    End Property

    Public Sub SetValueObject(ByVal pvoValue As Object) Implements IDAO.IField.SetValueObject
        ' Workaround for C++ error CNetrs(3244) 
        _Value = pvoValue
        ' This sets the modified flag directly, without the initialized check. On a field built
        ' with New() it stays uninitialized, so IsModified still reads False.
        _IsModified = True
    End Sub

End Class
End Namespace
