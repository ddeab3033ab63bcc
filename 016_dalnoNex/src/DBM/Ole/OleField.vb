' Holds the schema and the value of one column as an IField: type, sizes, flags, validation text,
' a property collection and the current value. Constructors fill it by copying another IField,
' from a name with type and size, from a name with a foreign name, from a DataColumn with or
' without a value, or from schema values. The Value setter and the _IsInitialized and _IsModified
' flags track whether the value changed after its first assignment, and IsModified reports that.
' Most other members are plain stored properties, while AppendChunk and SetValueObject always
' throw.
Option Strict On

Imports System.Runtime.InteropServices
Imports dalnoNex.IDAO
Imports System.Data


Namespace DBM.Ole
<ClassInterface(ClassInterfaceType.AutoDual)> _
Friend Class OleField
    Implements IField


#Region " Fields "
    Private _AllowZeroLength As Boolean = False
    Private _Attributes As Integer = 0
    Private _Caption As String = ""
    Private _CaptionIsVertical As Boolean = False
    Private _DataUpdatable As Boolean = False
    ''' <summary>
    ''' An Object so a DataColumn default can be stored as it is; DefaultValue always hands it back
    ''' as text.
    ''' </summary>
    Private _DefaultValue As Object = ""
    Private _Description As String = ""
    Private _FieldSize As Integer = 0
    Private Event Field_Prop_Append As IField.Field_Property_AppendEventHandler
    Private Event Field_Prop_Delete As IField.Field_Property_DeleteEventHandler
    Friend Event Field_Rename As IField.Field_RenameEventHandler
    Private _ForeignName As String = ""
    Private _Chunk As Object
    ''' <summary>
    ''' Becomes True on the first Value assignment, or when the copy or column-with-value
    ''' constructor sets it; only after that does a further assignment set _IsModified.
    ''' </summary>
    Private _IsInitialized As Boolean
    Private _IsModified As Boolean
    Private _Name As String = ""
    ''' <summary>
    ''' Stays -1 unless a constructor or the setter supplies a position.
    ''' </summary>
    Private _OrdinalPosition As Integer = -1
    ''' <summary>
    ''' Each instance starts with its own empty OleProperties; the copy and DataColumn constructors
    ''' replace it.
    ''' </summary>
    Private _Properties As IProperties = New OleProperties
    Private _Required As Boolean = False
    Private _Size As Integer = 0
    Private _SourceField As String = ""
    Private _SourceTable As String = ""
    Private _Type As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet
    Private _ValidateOnSet As Boolean = False
    Private _ValidationRule As String = ""
    Private _ValidationText As String = ""
    ''' <summary>
    ''' Friend, so other code in the assembly can write it directly, which skips the modified
    ''' tracking done by the Value setter.
    ''' </summary>
    Friend _Value As Object = ""

#End Region

#Region " Constructors "
#Region " Default constructor "
    ''' <summary>
    ''' Every other constructor chains here first, so both tracking flags start False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _IsInitialized = False
        _IsModified = False
    End Sub
#End Region
#Region " IField.Copy constructor "
    Public Sub New(ByVal pvoField As IField)
        'Intercepts default New(), so don't call MyBase.New()
        Me.New()

        Try
            ' Caption, CaptionIsVertical and Description are not read from the source, so they
            ' keep their defaults.
            _AllowZeroLength = pvoField.AllowZeroLength
            _Attributes = pvoField.Attributes
            _DataUpdatable = pvoField.DataUpdatable
            _DefaultValue = pvoField.DefaultValue
            _FieldSize = pvoField.FieldSize
            _ForeignName = pvoField.ForeignName
            _Name = pvoField.Name
            _OrdinalPosition = pvoField.OrdinalPosition
            _Properties = pvoField.Properties
            _Required = pvoField.Required
            _Size = pvoField.Size
            _SourceField = pvoField.SourceField
            _SourceTable = pvoField.SourceTable
            _Type = pvoField.Type
            _ValidateOnSet = pvoField.ValidateOnSet
            _ValidationRule = pvoField.ValidationRule
            _ValidationText = pvoField.ValidationText
            _Value = pvoField.Value
            ' Marking the copy initialized means its very first Value assignment already counts as
            ' a modification.
            _IsInitialized = True

        Catch ex As Exception
            Throw New Exception("Error in OleField.New: " & ex.Message)

        End Try

    End Sub
#End Region

#Region " Standard constructor "
    ''' <summary>
    ''' _IsInitialized stays False here, so the first Value assignment only initializes the field.
    ''' </summary>
    Public Sub New(ByVal pvsName As String, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1)
        Me.New()
        'Intercepts default New(), so don't call MyBase.New()

        Try
            Name = pvsName
            Type = pveType
            ' Omitting pvlSize stores -1, not the 0 the field starts with.
            Size = pvlSize

        Catch ex As Exception
            Throw New Exception("Error in OleField.New: " & ex.Message)

        End Try

    End Sub
#End Region
#Region " Foreign Field constructor "
    Public Sub New(ByVal pvsName As String, ByVal pvsForeignName As String)
        Me.New()
        'Intercepts default New(), so don't call MyBase.New()

        Try
            ' Only the name and foreign name are set; the type stays dbTypeNotSet and both sizes
            ' stay 0.
            Name = pvsName
            ForeignName = pvsForeignName

        Catch ex As Exception
            Throw New Exception("Error in OleField.New: " & ex.Message)

        End Try

    End Sub
#End Region
#Region " Data Column constructor "
    'PURPOSE:  Constructs a DAO Field object from a DataSet object's Column
    'REQUIRES:  pvoColumn must have it's Table property set in order for this constructor to work
    'NOTE:  This will override the default constructor so we need to call it first with Me.New()
    Public Sub New(ByVal pvoColumn As System.Data.DataColumn)
        ' AllowDBNull becomes AllowZeroLength, and AutoIncrement replaces Attributes with
        ' dbAutoIncrField. MaxLength goes into both FieldSize and Size, so a column with no length
        ' limit, whose MaxLength is -1, gets -1 for both. The .NET DataType is mapped through
        ' OleSql.DAODataTypeT, and a failure at any step is rethrown as "Error in OleField.New:".
        Me.New()
        'Intercepts default New(), so don't call MyBase.New()

        Try
            'Allow Nulls
            If pvoColumn.AllowDBNull Then _AllowZeroLength = True

            'Attributes
            If pvoColumn.AutoIncrement Then _Attributes = IDAO_Constants.FieldAttributeEnum.dbAutoIncrField

            'DefaultValue
            _DefaultValue = pvoColumn.DefaultValue

            'Field Size
            _FieldSize = pvoColumn.MaxLength

            'Name
            _Name = pvoColumn.ColumnName

            'Ordinal Position
            _OrdinalPosition = pvoColumn.Ordinal

            'Properties
            _Properties = New OleProperties(pvoColumn.ExtendedProperties)

            'Size
            _Size = pvoColumn.MaxLength

            'Source Table
            _SourceTable = pvoColumn.Table.TableName

            'Type
            _Type = CType(OleSql.DAODataTypeT(pvoColumn.DataType), IDAO_Constants.DataTypeEnum)

        Catch ex As Exception
            Throw New Exception("Error in OleField.New: " & ex.Message)

        End Try

    End Sub
#End Region
#Region " Data Column/Value constructor "
    'PURPOSE:  Constructs a DAO Field from a DataSet Column and Value
    'REQUIRES:  pvoField and pvoValue must both originate from the same DataSet
    'NOTE:  This will override the default constructor so we need to call it first with Me.New()
    Public Sub New(ByVal pvoField As DataColumn, ByVal pvoValue As Object)
        ' Runs the DataColumn constructor, then stores the value directly rather than through the
        ' Value setter. The field therefore starts initialized but unmodified, and IsModified is
        ' False until the next assignment.
        Me.New(pvoField)
        'Intercepts default New(), so don't call MyBase.New()

        Try
            'Value
            _Value = pvoValue
            _IsInitialized = True

        Catch ex As Exception
            Throw New Exception("Error in oleField.New: " & ex.Message)

        End Try

    End Sub
#End Region
#Region " Database.GetDataField Constructor "
    ''PURPOSE: Construct a DAO.Field object from a SQL Schema datatable row
    Public Sub New(ByVal pvsName As String, ByVal pveType As IDAO_Constants.DataTypeEnum, _
                   ByVal pviSize As Integer, ByVal pviOrdinal As Integer, _
                   ByVal pvsTableName As String, ByVal pvbAllowNull As Boolean, _
                   ByVal pvbIsAutoIncrement As Boolean, ByVal pvbIsReadOnly As Boolean)

        'Base constructor
        Me.New(pvsName, pveType, pviSize)

        'Allow Zero Length
        _AllowZeroLength = pvbAllowNull

        'DataUpdatable
        _DataUpdatable = Not pvbIsReadOnly

        'Attributes
        If pvbIsAutoIncrement Then _Attributes = IDAO_Constants.FieldAttributeEnum.dbAutoIncrField

        'OrdinalPosition
        _OrdinalPosition = pviOrdinal

        ' There is no Try here, so errors come from the chained standard constructor already
        ' wrapped. _IsInitialized stays False after this constructor.
        _SourceTable = pvsTableName


    End Sub
#End Region
#End Region

#Region " Field Properties "
    Public Property AllowZeroLength() As Boolean Implements IDAO.IField.AllowZeroLength
        Get
            Return _AllowZeroLength
        End Get
        Set(ByVal Value As Boolean)
            _AllowZeroLength = Value
        End Set
    End Property

    Public Sub AppendChunk(ByVal psSource As Object) Implements IDAO.IField.AppendChunk
        ' Always throws NotImplementedException, so chunk data cannot be appended.
        Throw New NotImplementedException("OleField.AppendChunk")
    End Sub

    Public Property Attributes() As Integer Implements IDAO.IField.Attributes
        Get
            Return _Attributes
        End Get
        Set(ByVal Value As Integer)
            _Attributes = Value
        End Set
    End Property

    Public Property Caption() As String Implements IDAO.IField.Caption
        Get
            Return _Caption
        End Get
        Set(ByVal Value As String)
            _Caption = Value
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


    ''' <summary>
    ''' The new OleProperty is appended to this field's Properties before it is returned, so the
    ''' caller gets an object already in the collection. Omitted arguments pass on as Nothing,
    ''' dbTypeNotSet and False.
    ''' </summary>
    Public Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvsValue As String = Nothing, Optional ByVal pvbDDL As Boolean = False) As IProperty Implements IDAO.IField.CreateProperty
        Dim vpNewProperty As OleProperty
        Dim vpOutput As IProperty

        Try
            'Create new Property object
            vpNewProperty = New OleProperty(pvsName, pveType, pvsValue, pvbDDL)

            'Append new PRoperty object to Properties collection
            _Properties.Append(vpNewProperty)
            vpOutput = vpNewProperty

            Return vpOutput

        Catch ex As Exception
            Throw New Exception("Error in CreateProperty: " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Read-only; only the copy and schema-row constructors set it, and it is False otherwise.
    ''' </summary>
    Public ReadOnly Property DataUpdatable() As Boolean Implements IDAO.IField.DataUpdatable
        Get
            Return _DataUpdatable
        End Get
    End Property

    Public Property DefaultValue() As String Implements IDAO.IField.DefaultValue
        Get
            ' Convert.ToString turns Nothing or DBNull into an empty string and other values into
            ' their text form, so a DataColumn default of 5 reads as "5".
            Return Convert.ToString(_DefaultValue)
        End Get
        Set(ByVal Value As String)
            _DefaultValue = Value
        End Set
    End Property

    Public Property Description() As String Implements IDAO.IField.Description
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here, unlike Size; only the copy and DataColumn constructors give it a value.
    ''' </summary>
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

    ''PURPOSE:  Return chunk of data
    Public ReadOnly Property GetChunk(ByVal pvlOffset As Integer, ByVal pvlNumBytes As Integer) As Object
        Get
            Return _Chunk
        End Get
    End Property

    Public ReadOnly Property IsModified() As Boolean Implements IDAO.IField.IsModified
        Get
            ' Example: after New("A"), setting Value to "x" gives False, since that first set only
            ' marks the field initialized; setting it to "y" next gives True.
            Return _IsInitialized And _IsModified
        End Get
    End Property

    Public Property Name() As String Implements IDAO.IField.Name
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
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


    Public Property Properties() As IProperties Implements IDAO.IField.Properties
        Get
            Return _Properties
        End Get
        Set(ByVal Value As IProperties)
            _Properties = Value
        End Set
    End Property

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

    ''' <summary>
    ''' Only the copy constructor sets it; otherwise it stays empty.
    ''' </summary>
    Public ReadOnly Property SourceField() As String Implements IDAO.IField.SourceField
        Get
            Return _SourceField
        End Get
    End Property

    ''' <summary>
    ''' Set by the copy, DataColumn and schema-row constructors; empty otherwise.
    ''' </summary>
    Public ReadOnly Property SourceTable() As String Implements IDAO.IField.SourceTable
        Get
            Return _SourceTable
        End Get
    End Property

    Public Property Type() As IDAO_Constants.DataTypeEnum Implements IDAO.IField.Type
        Get
            Return _Type
        End Get
        Set(ByVal Value As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum)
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
            ' Always returns text. A stored value of Nothing is returned as an empty string.
            Return Convert.ToString(_Value)
        End Get
        Set(ByVal Value As Object)
            _Value = Value
            ' Once the field is initialized, any assignment counts as a change, even when the new
            ' value equals the old one.
            If _IsInitialized Then
                _IsModified = True
            Else
                _IsInitialized = True
            End If
        End Set
    End Property

    Public Sub SetValueObject(ByVal pvoValue As Object) Implements IDAO.IField.SetValueObject
        ' Always throws InvalidOperationException with the method name as its message.
        Throw New InvalidOperationException(System.Reflection.MethodInfo.GetCurrentMethod.Name)

    End Sub

#End Region

End Class

End Namespace
