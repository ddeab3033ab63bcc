' Holds the descriptive settings of one column of an index behind the IField interface. Only Name,
' Caption, CaptionIsVertical, Description, Required, Type and Attributes keep state. Each property
' reads or writes its own private field directly, with no checks and no side effects. Every other
' IField member throws InvalidOperationException carrying the accessor's method name, so callers
' must stay with the stored members. An instance is built either empty or with a name.
Option Explicit On
Imports VBA
Imports dalnoNex.IDAO.IDAO_Constants

Namespace DBM.Any
  ''' <summary>
  ''' AutoDual has the runtime generate a dual COM class interface, so COM clients can reach the
  ''' public members both late-bound and early-bound; being Friend, the class can only be created by
  ''' code in this assembly.
  ''' </summary>
  <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
  Friend Class IndexField
    Implements dalnoNex.IDAO.IField
#Region "Local variables for object Properties and Methods"
    ' local variables for each property internally managed in the class
    Private _Attributes As Integer = 0
    ''' <summary>
    ''' These initial values are what a new field reports until a setter runs: empty strings, False
    ''' flags, zero attributes and dbTypeNotSet as the type.
    ''' </summary>
    Private _Caption As String = ""
    Private _CaptionIsVertical As Boolean = False
    ''' <summary>
    ''' Only the read-only DataUpdatable property reads this, and no code in this class assigns it,
    ''' so it keeps its initial False.
    ''' </summary>
    Private _DataUpdatable As Boolean = False
    Private _Description As String = ""
    Private _Name As String = ""
    Private _Required As Boolean = False
    Private _Type As DataTypeEnum = DataTypeEnum.dbTypeNotSet
#End Region
#Region "Interface methods and variables internally managed"
    ' local variables for each property internally managed in the class
#End Region
#Region "Constructor/Destructor"
    ''' <summary>
    ''' Leaves every property at its initial value, so Name is an empty string until it is set.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' Chains to the parameterless constructor first so the initial values are set in one place,
    ''' then stores the name unchecked; Nothing or an empty string is accepted as given.
    ''' </summary>
    Public Sub New(ByVal pvsName As String)
      Me.New()
      _Name = pvsName
    End Sub
#End Region
#Region "Exposed Properties, Methods and Events diferent from the table fields"
#End Region
#Region "Properties specific to a field: read/write"
    'Ok
    Public Property Caption() As String Implements dalnoNex.IDAO.IField.Caption
      Get
        Return _Caption
      End Get
      Set(ByVal Value As String)
        ' Stored verbatim with no trimming or null check, so after assigning Nothing the getter
        ' returns Nothing rather than an empty string.
        _Caption = Value
      End Set
    End Property
    'Ok
    Public Property CaptionIsVertical() As Boolean Implements dalnoNex.IDAO.IField.CaptionIsVertical
      Get
        Return _CaptionIsVertical
      End Get
      Set(ByVal Value As Boolean)
        _CaptionIsVertical = Value
      End Set
    End Property
    'Ok
    Public Property Description() As String Implements dalnoNex.IDAO.IField.Description
      Get
        Return _Description
      End Get
      Set(ByVal Value As String)
        _Description = Value
      End Set
    End Property
    Public Property ForeignName() As String Implements dalnoNex.IDAO.IField.ForeignName
      Get
        ' Both accessors fail at once with InvalidOperationException whose message is the accessor
        ' name, get_ForeignName here and set_ForeignName in the setter, so no default value ever
        ' reaches the caller.
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
      Set(ByVal Value As String)
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Set
    End Property
    'Ok
    Public Property Name() As String Implements dalnoNex.IDAO.IField.Name
      Get
        Return _Name
      End Get
      Set(ByVal Value As String)
        ' The new name is stored without checks and no event is raised from this setter, so only
        ' this object sees the change.
        _Name = Value
      End Set
    End Property
    Public Property OrdinalPosition() As Integer Implements dalnoNex.IDAO.IField.OrdinalPosition
      Get
        ' No position is stored for an index column, so reading or writing OrdinalPosition throws,
        ' the same way Size, SourceField and SourceTable do below.
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
      Set(ByVal Value As Integer)
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Set
    End Property
    'OK
    Public Property Required() As Boolean Implements dalnoNex.IDAO.IField.Required
      Get
        Return _Required
      End Get
      Set(ByVal Value As Boolean)
        _Required = Value
      End Set
    End Property
    Public Property Size() As Integer Implements dalnoNex.IDAO.IField.Size
      Get
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
      Set(ByVal Value As Integer)
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Set
    End Property
    Public ReadOnly Property SourceField() As String Implements dalnoNex.IDAO.IField.SourceField
      Get
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
    End Property
    Public ReadOnly Property SourceTable() As String Implements dalnoNex.IDAO.IField.SourceTable
      Get
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
    End Property
    'Ok
    Public Property Type() As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum Implements dalnoNex.IDAO.IField.Type
      Get
        ' Reports dbTypeNotSet until a caller assigns a type; any DataTypeEnum value is kept as
        ' given.
        Return _Type
      End Get
      Set(ByVal Value As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum)
        _Type = Value
      End Set
    End Property
    'Internally managed. Used when a field is added to the table
    '(Append method of the Fields Collection) OR the field
    'Collection is cleared after being created.
    Public Property Attributes() As Integer Implements dalnoNex.IDAO.IField.Attributes
      Get
        Return _Attributes
      End Get
      Set(ByVal Value As Integer)
        ' Any Integer is stored as is; no combination of flags is checked or rejected here.
        _Attributes = Value
      End Set
    End Property
    ' This read-only property indicates whether the field is considered 
    ' updatable any time after the corresponding table is saved in the database. 
    ' True if the field is part of a table; False if the field is part of 
    ' either a query result or a table-type Recordset. 
    'Internally managed. Used when a field is added to the table
    '(Append method of the Fields Collection). Actually, could be a private
    'member of this class.
    Public ReadOnly Property DataUpdatable() As Boolean Implements dalnoNex.IDAO.IField.DataUpdatable
      Get
        Return _DataUpdatable
      End Get
    End Property
#End Region
#Region "Properties specific to a field: read-only"
#End Region
#Region "Properties specific to table field. Not apply"
    Public Property AllowZeroLength() As Boolean Implements dalnoNex.IDAO.IField.AllowZeroLength
      Get
        ' Every member from here to the end of the class throws InvalidOperationException, so
        ' generic code that copies all IField properties from one field to another fails on the
        ' first of these.
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
      Set(ByVal value As Boolean)
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Set
    End Property
    Public Property DefaultValue() As String Implements dalnoNex.IDAO.IField.DefaultValue
      Get
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
      Set(value As String)
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Set
    End Property
    Public Property ValidateOnSet() As Boolean Implements dalnoNex.IDAO.IField.ValidateOnSet
      Get
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
      Set(value As Boolean)
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Set
    End Property
    Public Property ValidationRule() As String Implements dalnoNex.IDAO.IField.ValidationRule
      Get
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
      Set(value As String)
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Set
    End Property
    Public Property ValidationText() As String Implements dalnoNex.IDAO.IField.ValidationText
      Get
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
      Set(value As String)
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Set
    End Property
    Public Property Value() As Object Implements dalnoNex.IDAO.IField.Value
      Get
        ' An index column holds no data value, so Value, SetValueObject, FieldSize and the chunk
        ' members all throw.
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
      Set(value As Object)
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Set
    End Property
    Public Sub SetValueObject(pvoValue As Object) Implements dalnoNex.IDAO.IField.SetValueObject
      Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
    End Sub
    Public ReadOnly Property FieldSize() As Integer Implements dalnoNex.IDAO.IField.FieldSize
      Get
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
    End Property
    ''' <summary>
    ''' Unlike its neighbours it carries no Implements clause, so it is reachable only through the
    ''' class type and not through IField; it throws either way.
    ''' </summary>
    Public ReadOnly Property GetChunk(pvlOffset As Integer, pvlNumBytes As Integer) As Object
      Get
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
    End Property
    Public Sub AppendChunk(psSource As Object) Implements dalnoNex.IDAO.IField.AppendChunk
      Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
    End Sub
    'No methods at the time
    Public Function CreateProperty(Optional pvsName As String = Nothing, Optional pveType As DataTypeEnum = DataTypeEnum.dbTypeNotSet, Optional pvsValue As String = Nothing, Optional pvbDDL As Boolean = False) As IDAO.IProperty Implements dalnoNex.IDAO.IField.CreateProperty
      ' All optional arguments are ignored and the call throws before any property object exists;
      ' Properties below throws as well, so an index field carries no custom properties.
      Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
    End Function
    ''' <summary>
    ''' Being Private, these two events cannot have handlers attached by any code outside this
    ''' class.
    ''' </summary>
    Private Event Field_Prop_Append As dalnoNex.IDAO.IField.Field_Property_AppendEventHandler
    Private Event Field_Prop_Delete As dalnoNex.IDAO.IField.Field_Property_DeleteEventHandler
    Public ReadOnly Property IsModified() As Boolean Implements dalnoNex.IDAO.IField.IsModified
      Get
        ' No change tracking exists here, so IsModified throws instead of reporting False.
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
    End Property
    Public Property Properties() As IDAO.IProperties Implements dalnoNex.IDAO.IField.Properties
      Get
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Get
      Set(value As IDAO.IProperties)
        Throw New System.InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
      End Set
    End Property
    ''' <summary>
    ''' Friend, so only code in this assembly can handle it; the old name comes first and the new
    ''' name second.
    ''' </summary>
    Friend Event Field_Rename(ByVal pvsOldName As String, ByVal pvsNewName As String)
#End Region
  End Class
End Namespace
