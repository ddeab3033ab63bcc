' Holds the definition-level metadata of one table field: name, type, size, caption, description,
' default value, required flag, validation rule and text, and a reference to a properties
' collection. Each value lives in a private field behind a plain getter and setter that satisfy
' IField. No setter validates its input, and the properties do not depend on one another, so they
' can be set in any order. Members that deal with record data or chunks, and CreateProperty, throw
' InvalidOperationException, so an instance can describe a field but never hold or move its data.
Option Explicit On
Imports System.Runtime.InteropServices

Namespace DBM.Any
''' <summary>
''' AutoDual builds a dual COM class interface from the public members, so adding, removing or
''' reordering members changes the interface layout that COM clients bind to.
''' </summary>
<ClassInterfaceAttribute(ClassInterfaceType.AutoDual)> Friend Class AnyTabledefField
  Implements dalnoNex.IDAO.IField

#Region "Class Variables"
  Private _AllowZeroLength As Boolean = False
  Private _Attributes As Integer = 0
  Private _Caption As String = ""
  Private _CaptionIsVertical As Boolean = False
  ''' <summary>
  ''' Only the initializer assigns this, and DataUpdatable has no setter, so it stays False for the
  ''' life of the object.
  ''' </summary>
  Private _DataUpdatable As Boolean = False
  ''' <summary>
  ''' Untyped Object starting as "", converted to String by the DefaultValue getter. If the setter is
  ''' given Nothing, the next get returns Nothing.
  ''' </summary>
  Private _DefaultValue = ""
  Private _Description As String = ""
  Private _Name As String = ""
  Private _OrdinalPosition As Integer = 0
  ''' <summary>
  ''' Declared as the concrete Properties class, while the Properties property exchanges
  ''' IProperties. It starts as Nothing, so a collection must be assigned before anything is read
  ''' through it.
  ''' </summary>
  Private _Properties As Properties
  Private _Required As Boolean = False
  Private _Size As Integer = 0
  ''' <summary>
  ''' SourceField and SourceTable keep their empty-string initializers, because their properties are
  ''' read-only and nothing in this class assigns these fields.
  ''' </summary>
  Private _SourceField As String = ""
  Private _SourceTable As String = ""
  ''' <summary>
  ''' Stays dbTypeNotSet until the Type setter runs. Nothing here checks Type against Size or
  ''' DefaultValue.
  ''' </summary>
  Private _Type As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum = dalnoNex.IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet
  Private _ValidationRule As String = ""
  Private _ValidationText As String = ""

#End Region

#Region " Property Signatures Re-Implemented "


  Property AllowZeroLength() As Boolean Implements dalnoNex.IDAO.IField.AllowZeroLength
    Get
      Return Me._AllowZeroLength
    End Get
    Set(ByVal Value As Boolean)
      Me._AllowZeroLength = Value
    End Set
  End Property

  Sub AppendChunk(psSource As Object) Implements dalnoNex.IDAO.IField.AppendChunk
    ' Chunk writes are refused on a definition field. The message carries the class and member
    ' name so the caller can tell which member threw.
    Throw New InvalidOperationException("AnyTabledefField.AppendChunk()")
  End Sub

  Property Attributes() As Integer Implements dalnoNex.IDAO.IField.Attributes
    Get
      Return Me._Attributes
    End Get
    Set(ByVal Value As Integer)
      _Attributes = Value
    End Set
  End Property

  Property Caption() As String Implements dalnoNex.IDAO.IField.Caption
    Get
      Return Me._Caption
    End Get
    Set(ByVal Value As String)
      Me._Caption = Value
    End Set
  End Property

  Property CaptionIsVertical() As Boolean Implements dalnoNex.IDAO.IField.CaptionIsVertical
    Get
      Return Me._CaptionIsVertical
    End Get
    Set(ByVal Value As Boolean)
      Me._CaptionIsVertical = Value
    End Set
  End Property

  Public Function CreateProperty(Optional pvsName As String = Nothing, Optional pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional pvsValue As String = Nothing, Optional pvbDDL As Boolean = False) As dalnoNex.IDAO.IProperty Implements dalnoNex.IDAO.IField.CreateProperty
    Throw New InvalidOperationException("AnyTabledefField.CreateProperty()")
  End Function

  ReadOnly Property DataUpdatable() As Boolean Implements dalnoNex.IDAO.IField.DataUpdatable
    Get
      Return Me._DataUpdatable
    End Get
  End Property

  Property DefaultValue() As String Implements dalnoNex.IDAO.IField.DefaultValue
    Get
      ' CStr applies Visual Basic conversion rules to the stored Object. Since only strings arrive
      ' through the setter, they come back unchanged: setting "0" reads back "0".
      Return CStr(Me._DefaultValue)
    End Get
    Set(ByVal Value As String)
      Me._DefaultValue = Value
    End Set
  End Property

  Property Description() As String Implements dalnoNex.IDAO.IField.Description
    Get
      Return Me._Description
    End Get
    Set(ByVal Value As String)
      Me._Description = Value
    End Set
  End Property

  ReadOnly Property FieldSize() As Integer Implements dalnoNex.IDAO.IField.FieldSize
    Get
      ' Throws instead of returning _Size, so callers that need the declared size must read Size.
      Throw New InvalidOperationException("AnyTabledefField.FieldSize()")
    End Get
  End Property

  Private Event Field_Prop_Append As dalnoNex.IDAO.IField.Field_Property_AppendEventHandler

  Private Event Field_Prop_Delete As dalnoNex.IDAO.IField.Field_Property_DeleteEventHandler

  Friend Event Field_Rename As dalnoNex.IDAO.IField.Field_RenameEventHandler

  Property ForeignName() As String Implements dalnoNex.IDAO.IField.ForeignName
    Get
      Throw New InvalidOperationException("AnyTabledefField.ForeignName()")
    End Get
    Set(ByVal Value As String)
      Throw New InvalidOperationException("AnyTabledefField.ForeignName()")
    End Set
  End Property

  ''' <summary>
  ''' There is no Implements clause, so GetChunk is reachable only through the class type and not
  ''' through IField. It throws for every offset and length.
  ''' </summary>
  ReadOnly Property GetChunk(pvlOffset As Integer, pvlNumBytes As Integer) As Object
    Get
      Throw New InvalidOperationException("AnyTabledefField.GetChunk()")
    End Get
  End Property

  ReadOnly Property IsModified() As Boolean Implements dalnoNex.IDAO.IField.IsModified
    Get
      Throw New InvalidOperationException("AnyTabledefField.IsModified()")
    End Get
  End Property

  Property Name() As String Implements dalnoNex.IDAO.IField.Name
    Get
      Return Me._Name
    End Get
    Set(ByVal Value As String)
      Me._Name = Value
    End Set
  End Property

  Property OrdinalPosition() As Integer Implements dalnoNex.IDAO.IField.OrdinalPosition
    Get
      Return Me._OrdinalPosition
    End Get
    Set(ByVal Value As Integer)
      Me._OrdinalPosition = Value
    End Set
  End Property

  ''' <summary>
  ''' The setter narrows IProperties to the concrete Properties type implicitly. An IProperties
  ''' implemented by another class fails with InvalidCastException at this assignment.
  ''' </summary>
  Property Properties() As dalnoNex.IDAO.IProperties Implements dalnoNex.IDAO.IField.Properties
    Get
      Return Me._Properties
    End Get
    Set(ByVal Value As dalnoNex.IDAO.IProperties)
      Me._Properties = Value
    End Set
  End Property

  Property Required() As Boolean Implements dalnoNex.IDAO.IField.Required
    Get
      Return Me._Required
    End Get
    Set(ByVal Value As Boolean)
      Me._Required = Value
    End Set
  End Property

  Property Size() As Integer Implements dalnoNex.IDAO.IField.Size
    Get
      Return Me._Size
    End Get
    Set(ByVal Value As Integer)
      Me._Size = Value
    End Set
  End Property

  ReadOnly Property SourceField() As String Implements dalnoNex.IDAO.IField.SourceField
    Get
      Return Me._SourceField
    End Get
  End Property

  ReadOnly Property SourceTable() As String Implements dalnoNex.IDAO.IField.SourceTable
    Get
      Return Me._SourceTable
    End Get
  End Property

  Property Type() As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum Implements dalnoNex.IDAO.IField.Type
    Get
      Return Me._Type
    End Get
    Set(ByVal Value As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum)
      Me._Type = Value
    End Set
  End Property

  Property ValidateOnSet() As Boolean Implements dalnoNex.IDAO.IField.ValidateOnSet
    Get
      Throw New InvalidOperationException("AnyTabledefField.ValidateOnSet()")
    End Get
    Set(value As Boolean)
      Throw New InvalidOperationException("AnyTabledefField.ValidateOnSet()")
    End Set
  End Property

  Property ValidationRule() As String Implements dalnoNex.IDAO.IField.ValidationRule
    Get
      Return Me._ValidationRule
    End Get
    Set(ByVal Value As String)
      Me._ValidationRule = Value
    End Set
  End Property

  Property ValidationText() As String Implements dalnoNex.IDAO.IField.ValidationText
    Get
      Return Me._ValidationText
    End Get
    Set(ByVal Value As String)
      Me._ValidationText = Value
    End Set
  End Property

  ''' <summary>
  ''' Both accessors throw, so a definition field never carries a record value. Code that walks
  ''' IField members generically must not touch Value on this type.
  ''' </summary>
  Property Value() As Object Implements dalnoNex.IDAO.IField.Value
    Get
      Throw New InvalidOperationException("AnyTabledefField.Value()")
    End Get
    Set(value As Object)
      Throw New InvalidOperationException("AnyTabledefField.Value()")
    End Set
  End Property

  Sub SetValueObject(pvoValue As Object) Implements dalnoNex.IDAO.IField.SetValueObject
    ' GetCurrentMethod.Name yields only "SetValueObject", without the class prefix that the other
    ' throwing members put in their messages.
    Throw New InvalidOperationException(System.Reflection.MethodInfo.GetCurrentMethod.Name)
  End Sub


#End Region

End Class
End Namespace
