Option Explicit On
Imports System.Windows.Forms
Imports gIntLib8 'gINT8 Custom Library Functions

Namespace DBM.Any
 ''' <summary>
 ''' A Relation class and its classmodule needed to complete the set of DAO-mapped
 ''' classes. For use in AnyDatabase.Relations collection.
 ''' </summary>
 ''' <remarks></remarks> 
 <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
 Friend Class Relation

  ' Required by the IDAO standard.
  Implements IDAO.IRelation

#Region "  property Attributes As Long"

  '   property Attributes As Long
  Private _Attributes As Integer = 0

  ''' <summary>
  ''' Any Integer is stored without checks, and it starts at 0.
  ''' </summary>
  Public Property Attributes As Integer _
        Implements IDAO.IRelation.Attributes
   Get    'Property Attributes As Long
    Return Me._Attributes
   End Get    'Property Attributes As Long
   Set                 'Property Attributes As Long
    Me._Attributes = value
   End Set             'Property Attributes As Long
  End Property 'Property Attributes As Long

#End Region

#Region "  function CreateField(pvsName as string, pveType as IDAO_Constants.DataTypeEnum, pvlSize*) As Field"

  '   function CreateField(pvsName as string, pveType as IDAO_Constants.DataTypeEnum, pvlSize*) As Field
  Public Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1 _
        ) As IDAO.IField _
        Implements IDAO.IRelation.CreateField

   Try  'Function CreateField(pvsName as string, pveType as IDAO_Constants.DataTypeEnum, pvlSize*) As Field
    ' The defaults are Nothing for the name, dbTypeNotSet for the type and -1 for the size.
    ' Nothing here adds the new field to Fields, so the caller has to append it.
    Dim loField As New Field(pvsName, pveType, pvlSize)

    Return loField
   Catch loError As Exception
    ' Any failure building the field comes back as a plain Exception prefixed with "Error in
    ' CreateField".
    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)

   End Try  'Function CreateField(pvsName as string, pveType as IDAO_Constants.DataTypeEnum, pvlSize*) As Field
  End Function 'Function CreateField(pvsName as string, pveType as IDAO_Constants.DataTypeEnum, pvlSize*) As Field

#End Region

#Region "  event Relation_Field_Append(ByVal pvsRelationName As String, ByVal pvoField As IField)"

  '   event Relation_Field_Append(ByVal pvsRelationName As String, ByVal pvoField As IField)
  Friend Event Relation_Field_Append(ByVal pvsRelationName As String, ByVal pvoField As IDAO.IField)
#End Region

#Region "  event Relation_Field_Delete(ByVal pvsRelationName As String, ByVal pvsFieldName As String)"

  '   event Relation_Field_Delete(ByVal pvsRelationName As String, ByVal pvsFieldName As String)
  Friend Event Relation_Field_Delete(ByVal pvsRelationName As String, ByVal pvsFieldName As String)

#End Region

#Region "  event Relation_Field_Rename(ByVal pvsRelationName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)"

  '   event Relation_Field_Rename(ByVal pvsRelationName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
  Friend Event Relation_Field_Rename(ByVal pvsRelationName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)

#End Region

#Region "  property Fields As Fields"

  '   property Fields As Fields
  Private _Fields As Fields = Nothing

  ''' <summary>
  ''' Fields stays Nothing until a caller assigns it.
  ''' </summary>
  Public Property Fields As IDAO.IFields _
        Implements IDAO.IRelation.Fields
   Get    'Property Fields As Fields
    Return Me._Fields
   End Get    'Property Fields As Fields
   Set                 'Property Fields As Fields
    Me._Fields = value
   End Set             'Property Fields As Fields
  End Property 'Property Fields As Fields

#End Region

#Region "  property ForeignTable As String"

  '   property ForeignTable As String
  Private _ForeignTable As String = ""

  ''' <summary>
  ''' No check is made that this names an existing table. It starts as "".
  ''' </summary>
  Public Property ForeignTable As String _
        Implements IDAO.IRelation.ForeignTable
   Get    'Property ForeignTable As String
    Return Me._ForeignTable
   End Get    'Property ForeignTable As String
   Set                 'Property ForeignTable As String
    Me._ForeignTable = value
   End Set             'Property ForeignTable As String
  End Property 'Property ForeignTable As String

#End Region

#Region "  event Relation_Rename(ByVal pvsOldRelationName As String, ByVal pvsNewRelationName As String)"

  '   event Relation_Rename(ByVal pvsOldRelationName As String, ByVal pvsNewRelationName As String)
  Friend Event Relation_Rename(ByVal pvsOldRelationName As String, ByVal pvsNewRelationName As String)

#End Region

#Region "  property Name As String"

  '   property Name As String
  Private _Name As String = ""

  Public Property Name As String _
        Implements IDAO.IRelation.Name
   Get    'Property Name As String
    Return Me._Name
   End Get    'Property Name As String
   Set                 'Property Name As String
    ' The event fires before the assignment, so handlers see the old name in both the argument and
    ' Name. It fires on every set, even when the value is unchanged, and the first set reports an
    ' old name of "".
    RaiseEvent Relation_Rename(Me._Name, value)

    Me._Name = value
   End Set             'Property Name As String
  End Property 'Property Name As String

#End Region

#Region "  property Properties As Properties"

  '   property Properties As Properties
  Private _Properties As Properties = Nothing

  ''' <summary>
  ''' Properties stays Nothing until a caller assigns it.
  ''' </summary>
  Public Property Properties As dalnoNex.IDAO.IProperties _
        Implements IDAO.IRelation.Properties
   Get    'Property Properties As Properties
    Return Me._Properties
   End Get    'Property Properties As Properties
   Set                 'Property Properties As Properties
    Me._Properties = value
   End Set             'Property Properties As Properties
  End Property 'Property Properties As Properties

#End Region

#Region "  property Table As String"

  '   property Table As String
  Private _Table As String = ""

  ''' <summary>
  ''' No check is made that this names an existing table. It starts as "".
  ''' </summary>
  Public Property Table As String _
        Implements IDAO.IRelation.Table
   Get    'Property Table As String
    Return Me._Table
   End Get    'Property Table As String
   Set                 'Property Table As String
    Me._Table = value
   End Set             'Property Table As String
  End Property 'Property Table As String

#End Region

 End Class 'Class Relation

 ''' <summary>
 ''' A Field class and its classmodule needed to complete the set of DAO-mapped
 ''' classes.  This is for a specific type of field within a Relations collection.
 ''' </summary>
 ''' <remarks></remarks>
 <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
 Friend Class RelationField

  Implements IDAO.IField

#Region "  property AllowZeroLength As Boolean"

  '   property AllowZeroLength As Boolean
  Public Property AllowZeroLength As Boolean _
        Implements IDAO.IField.AllowZeroLength
   Get    'Property AllowZeroLength As Boolean
    ' Every unsupported member of RelationField throws InvalidOperationException on both get and
    ' set. The message names the member with the AnyRelationField prefix, so callers that read it
    ' can tell which one failed.
    Throw New InvalidOperationException("AnyRelationField.AllowZeroLength()")

   End Get    'Property AllowZeroLength As Boolean
   Set                 'Property AllowZeroLength As Boolean
    Throw New InvalidOperationException("AnyRelationField.AllowZeroLength()")

   End Set             'Property AllowZeroLength As Boolean
  End Property 'Property AllowZeroLength As Boolean

#End Region

#Region "  procedure AppendChunk(psSource As Object, [pvlOffset As Long = -1])"

  '   procedure AppendChunk(psSource As Object, [pvlOffset As Long = -1])
  Public Sub AppendChunk(ByVal psSource As Object) _
        Implements IDAO.IField.AppendChunk
   ' The appended data is never stored.
   Throw New InvalidOperationException("AnyRelationField.AppendChunk()")

  End Sub 'Sub AppendChunk(psSource As Object, [pvlOffset As Long = -1])

#End Region

#Region "  property Attributes As Long"

  '   property Attributes As Long
  Public Property Attributes As Integer _
        Implements IDAO.IField.Attributes
   Get    'Property Attributes As Long
    Throw New InvalidOperationException("AnyRelationField.Attributes()")

   End Get    'Property Attributes As Long
   Set                 'Property Attributes As Long
    Throw New InvalidOperationException("AnyRelationField.Attributes()")

   End Set             'Property Attributes As Long
  End Property 'Property Attributes As Long

#End Region

#Region "  property Caption As String"

  '   property Caption As String
  Private _Caption As String = ""

  ''' <summary>
  ''' Caption is one of the few settable RelationField members that neither get nor set throws. It
  ''' starts as "".
  ''' </summary>
  Public Property Caption As String _
        Implements IDAO.IField.Caption
   Get    'Property Caption As String
    Return Me._Caption
   End Get    'Property Caption As String
   Set                 'Property Caption As String
    Me._Caption = value
   End Set             'Property Caption As String
  End Property 'Property Caption As String

#End Region

#Region "  property CaptionIsVertical As Boolean"

  '   property CaptionIsVertical As Boolean
  Private _CaptionIsVertical As Boolean = False

  Public Property CaptionIsVertical As Boolean _
        Implements IDAO.IField.CaptionIsVertical
   Get    'Property CaptionIsVertical As Boolean
    Return Me._CaptionIsVertical
   End Get    'Property CaptionIsVertical As Boolean
   Set                 'Property CaptionIsVertical As Boolean
    Me._CaptionIsVertical = value
   End Set             'Property CaptionIsVertical As Boolean
  End Property 'Property CaptionIsVertical As Boolean

#End Region

#Region "  function CreateProperty(pvsName as string, pveType as IDAO_Constants.DataTypeEnum, pvsValue as string, pvbDDL as Boolean) As IProperty"

  '   function CreateProperty(pvsName as string, pveType as IDAO_Constants.DataTypeEnum, pvsValue as string, pvbDDL as Boolean) As IProperty
  Public Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvsValue As String = Nothing, Optional ByVal pvbDDL As Boolean = False) As IDAO.IProperty _
        Implements IDAO.IField.CreateProperty
   Throw New InvalidOperationException("AnyRelationField.CreateProperty()")

  End Function 'Function CreateProperty(pvsName as string, pveType as IDAO_Constants.DataTypeEnum, pvsValue as string, pvbDDL as Boolean) As IProperty

#End Region

#Region "  property DataUpdatable As Boolean"

  '   property DataUpdatable As Boolean
  Private _DataUpdatable As Boolean = False

  ''' <summary>
  ''' Nothing in this class ever assigns _DataUpdatable, so this always reports False.
  ''' </summary>
  Public ReadOnly Property DataUpdatable As Boolean _
        Implements IDAO.IField.DataUpdatable
   Get    'Property DataUpdatable As Boolean
    Return Me._DataUpdatable
   End Get    'Property DataUpdatable As Boolean

  End Property 'Property DataUpdatable As Boolean

#End Region

#Region "  property DefaultValue As Object"

  '   property DefaultValue As Object
  Public Property DefaultValue As String _
        Implements IDAO.IField.DefaultValue
   Get    'Property DefaultValue As Object
    Throw New InvalidOperationException("AnyRelationField.DefaultValue()")

   End Get    'Property DefaultValue As Object
   Set                 'Property DefaultValue As Object
    Throw New InvalidOperationException("AnyRelationField.DefaultValue()")

   End Set             'Property DefaultValue As Object
  End Property 'Property DefaultValue As Object

#End Region

#Region "  property Description As String"

  '   property Description As String
  Private _Description As String = ""

  Public Property Description As String _
        Implements IDAO.IField.Description
   Get    'Property Description As String
    Return Me._Description
   End Get    'Property Description As String
   Set                 'Property Description As String
    Me._Description = value
   End Set             'Property Description As String
  End Property 'Property Description As String

#End Region

#Region "  property FieldSize As Integer"

  '   property FieldSize As Integer
  Public ReadOnly Property FieldSize As Integer _
        Implements IDAO.IField.FieldSize
   Get    'Property FieldSize As Integer
    Throw New InvalidOperationException("AnyRelationField.FieldSize()")

   End Get    'Property FieldSize As Integer

  End Property 'Property FieldSize As Integer

#End Region

#Region "  property ForeignName As String"

  '   property ForeignName As String
  Private _ForeignName As String = ""

  ''' <summary>
  ''' ForeignName is kept as plain text with no check against the relation's ForeignTable. It starts
  ''' as "".
  ''' </summary>
  Public Property ForeignName As String _
        Implements IDAO.IField.ForeignName
   Get    'Property ForeignName As String
    Return Me._ForeignName
   End Get    'Property ForeignName As String
   Set                 'Property ForeignName As String
    Me._ForeignName = value
   End Set             'Property ForeignName As String
  End Property 'Property ForeignName As String


#End Region

#Region "  property GetChunk(pvlOffset As Long, pvlNumBytes As Long) As Object"

  '   property GetChunk(pvlOffset As Long, pvlNumBytes As Long) As Object
  Public ReadOnly Property GetChunk(ByVal pvlOffset As Integer, ByVal pvlNumBytes As Integer) As Object
   Get    'Property GetChunk(pvlOffset As Long, pvlNumBytes As Long) As Object
    ' GetChunk has no Implements clause, so it is reached only through RelationField itself and
    ' not through IField.
    Throw New InvalidOperationException("AnyRelationField.GetChunk()")

   End Get    'Property GetChunk(pvlOffset As Long, pvlNumBytes As Long) As Object

  End Property 'Property GetChunk(pvlOffset As Long, pvlNumBytes As Long) As Object

#End Region

  '   property IsModified As Boolean
#Region "  property IsModified As Boolean"

  Public ReadOnly Property IsModified As Boolean _
        Implements IDAO.IField.IsModified
   Get    'Property IsModified As Boolean
    Throw New InvalidOperationException("AnyRelationField.IsModified()")

   End Get    'Property IsModified As Boolean
  End Property 'Property IsModified As Boolean

#End Region


#Region "  property Name As String"

  '   property Name As String
  Private _Name As String = ""

  ''' <summary>
  ''' Setting Name here raises no Field_Rename, unlike Relation.Name, which always raises its rename
  ''' event.
  ''' </summary>
  Public Property Name As String _
        Implements IDAO.IField.Name
   Get    'Property Name As String
    Return Me._Name
   End Get    'Property Name As String
   Set                 'Property Name As String
    Me._Name = value
   End Set             'Property Name As String
  End Property 'Property Name As String

#End Region

#Region "  property OrdinalPosition As Integer"

  '   property OrdinalPosition As Integer
  Public Property OrdinalPosition As Integer _
        Implements IDAO.IField.OrdinalPosition
   Get    'Property OrdinalPosition As Integer
    Throw New InvalidOperationException("AnyRelationField.OrdinalPosition()")

   End Get    'Property OrdinalPosition As Integer
   Set                 'Property OrdinalPosition As Integer
    Throw New InvalidOperationException("AnyRelationField.OrdinalPosition()")

   End Set             'Property OrdinalPosition As Integer
  End Property 'Property OrdinalPosition As Integer

#End Region

#Region "  event Field_Prop_Append(ByVal pvsFieldName As String, ByVal pvoProperty As IProperty)"

  '   event Field_Prop_Append(ByVal pvsFieldName As String, ByVal pvoProperty As IProperty)
  Private Event Field_Prop_Append(ByVal pvsFieldName As String, ByVal pvoProperty As IDAO.IProperty)
#End Region

#Region "  event Field_Prop_Delete(ByVal pvsFieldName As String, ByVal pvsPropertyName As String)"

  '   event Field_Prop_Delete(ByVal pvsFieldName As String, ByVal pvsPropertyName As String)
  Private Event Field_Prop_Delete(ByVal pvsFieldName As String, ByVal pvsPropertyName As String)

#End Region

#Region "  event Field_Rename(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)"

  '   event Field_Rename(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
  Friend Event Field_Rename(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)

#End Region

#Region "  property Properties As IProperties"

  '   property Properties As IProperties
  Public Property Properties As IDAO.IProperties _
        Implements IDAO.IField.Properties
   Get    'Property Properties As IProperties
    Throw New InvalidOperationException("AnyRelationField.Properties()")

   End Get    'Property Properties As IProperties
   Set                 'Property Properties As IProperties
    Throw New InvalidOperationException("AnyRelationField.Properties()")

   End Set             'Property Properties As IProperties
  End Property 'Property Properties As IProperties

#End Region

#Region "  property Required As Boolean"

  '   property Required As Boolean
  Public Property Required As Boolean _
        Implements IDAO.IField.Required
   Get    'Property Required As Boolean
    Throw New InvalidOperationException("AnyRelationField.Required()")

   End Get    'Property Required As Boolean
   Set                 'Property Required As Boolean
    Throw New InvalidOperationException("AnyRelationField.Required()")

   End Set             'Property Required As Boolean
  End Property 'Property Required As Boolean

#End Region

#Region "  property Size As Integer"

  '   property Size As Integer
  Public Property Size As Integer _
        Implements IDAO.IField.Size
   Get    'Property Size As Integer
    Throw New InvalidOperationException("AnyRelationField.Size()")

   End Get    'Property Size As Integer
   Set                 'Property Size As Integer
    Throw New InvalidOperationException("AnyRelationField.Size()")

   End Set             'Property Size As Integer
  End Property 'Property Size As Integer

#End Region

#Region "  property SourceField As String"

  '   property SourceField As String
  Public ReadOnly Property SourceField As String _
        Implements IDAO.IField.SourceField
   Get    'Property SourceField As String
    Throw New InvalidOperationException("AnyRelationField.SourceField()")

   End Get    'Property SourceField As String

  End Property 'Property SourceField As String

#End Region

#Region "  property SourceTable As String"

  Public ReadOnly Property SourceTable As String _
        Implements IDAO.IField.SourceTable
   Get    'Property SourceTable As String
    Throw New InvalidOperationException("AnyRelationField.SourceTable()")

   End Get    'Property SourceTable As String

  End Property 'Property SourceTable As String
#End Region

#Region "  property Type As IDAO_Constants.DataTypeEnum"

  '   property Type As IDAO_Constants.DataTypeEnum
  Public Property Type As IDAO.IDAO_Constants.DataTypeEnum _
        Implements IDAO.IField.Type
   Get    'Property Type As IDAO_Constants.DataTypeEnum
    Throw New InvalidOperationException("AnyRelationField.Type()")

   End Get    'Property Type As IDAO_Constants.DataTypeEnum
   Set                 'Property Type As IDAO_Constants.DataTypeEnum
    Throw New InvalidOperationException("AnyRelationField.Type()")

   End Set             'Property Type As IDAO_Constants.DataTypeEnum
  End Property 'Property Type As IDAO_Constants.DataTypeEnum

#End Region

#Region "  property ValidateOnSet As Boolean"

  '   property ValidateOnSet As Boolean
  Public Property ValidateOnSet As Boolean _
        Implements IDAO.IField.ValidateOnSet
   Get    'Property ValidateOnSet As Boolean
    Throw New InvalidOperationException("AnyRelationField.ValidateOnSet()")

   End Get    'Property ValidateOnSet As Boolean
   Set                 'Property ValidateOnSet As Boolean
    Throw New InvalidOperationException("AnyRelationField.ValidateOnSet()")

   End Set             'Property ValidateOnSet As Boolean
  End Property 'Property ValidateOnSet As Boolean

#End Region

#Region "  property ValidationRule As String"

  '   property ValidationRule As String
  Public Property ValidationRule As String _
        Implements IDAO.IField.ValidationRule
   Get    'Property ValidationRule As String
    Throw New InvalidOperationException("AnyRelationField.ValidationRule()")

   End Get    'Property ValidationRule As String
   Set                 'Property ValidationRule As String
    Throw New InvalidOperationException("AnyRelationField.ValidationRule()")

   End Set             'Property ValidationRule As String
  End Property 'Property ValidationRule As String

#End Region

#Region "  property ValidationText As String"

  '   property ValidationText As String
  Public Property ValidationText As String _
        Implements IDAO.IField.ValidationText
   Get    'Property ValidationText As String
    Throw New InvalidOperationException("AnyRelationField.ValidationText()")

   End Get    'Property ValidationText As String
   Set                 'Property ValidationText As String
    Throw New InvalidOperationException("AnyRelationField.ValidationText()")

   End Set             'Property ValidationText As String
  End Property 'Property ValidationText As String

#End Region

#Region "  property Value As Object"

  '   property Value As Object
  Public Property Value As Object _
        Implements IDAO.IField.Value
   Get    'Property Value As Object
    Throw New InvalidOperationException("AnyRelationField.Value()")

   End Get    'Property Value As Object
   Set                 'Property Value As Object
    Throw New InvalidOperationException("AnyRelationField.Value()")

   End Set             'Property Value As Object
  End Property 'Property Value As Object

#End Region

#Region "  procedure SetValueObject(pvoValue as object)"

  '   procedure SetValueObject(pvoValue as object)
  Public Sub SetValueObject(ByVal pvoValue As Object) _
        Implements IDAO.IField.SetValueObject
   ' Unlike the other unsupported members, this message is only the bare method name,
   ' "SetValueObject", without the AnyRelationField prefix.
   Throw New InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod.Name)

  End Sub 'Sub SetValueObject(pvoValue as object)

#End Region

  '   constructor()
  Sub New()

   MyBase.New()

  End Sub 'constructor()


  '   constructor(pvsName as string)
  Sub New(ByVal pvsName As String)

   Me.New()

   ' The name is written to the field directly, so construction raises no Field_Rename.
   Me._Name = pvsName

  End Sub 'constructor(pvsName as string)

 End Class 'Class RelationField

 ''' <summary>
 ''' The Fields class and its classmodule needed to complete the set of DAO-mapped
 ''' classes.  To be used only within AnyQueryDef.Fields collection.
 ''' </summary>
 ''' <remarks></remarks>
 <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
 Friend Class AnyQuerydefFields

  Implements IDAO.IFields, System.Collections.IEnumerable

#Region "  event Field_Property_Append(ByVal pvsFieldName As String, ByVal pvoProperty As IProperty)"

  '   event Field_Property_Append(ByVal pvsFieldName As String, ByVal pvoProperty As IProperty)
  Friend Event Field_Property_Append(ByVal pvsFieldName As String, ByVal pvoProperty As IDAO.IProperty)
#End Region

#Region "  event Field_Property_Delete(ByVal pvsFieldName As String, ByVal pvsPropertyName As String)"

  '   event Field_Property_Delete(ByVal pvsFieldName As String, ByVal pvsPropertyName As String)
  Friend Event Field_Property_Delete(ByVal pvsFieldName As String, ByVal pvsPropertyName As String)

#End Region

#Region "  property _Items As Collection"

  '   property _Items As Collection
  Private WithEvents _Items As VBA.Collection

  ''' <summary>
  ''' This exposes the underlying collection itself. Assigning Nothing makes Count, Append, Delete
  ''' and enumeration throw.
  ''' </summary>
  Public Property Items As VBA.Collection _
        Implements IDAO.IFields.Items
    Get
      Return Me._Items
    End Get
    Set(ByVal value As VBA.Collection)
      Me._Items = value
    End Set
  End Property

#End Region

#Region "  event Field_Append(ByVal pvoField As IField)"

  '   event Field_Append(ByVal pvoField As IField)
  Friend Event Field_Append(ByVal pvoField As IDAO.IField)
#End Region

#Region "  procedure Append(pvoField As IField)"

  '   procedure Append(pvoField As IField)
  Public Sub Append(ByVal pvoField As IDAO.IField) Implements IDAO.IFields.Append
   Try  'Sub Append(pvoField As IField)
    ' The field is added at the end with no key. Any IField that is not an AnyQuerydefField fails
    ' the cast, and that failure comes back out as a plain Exception.
    Me._Items.Add(CType(pvoField, AnyQuerydefField))

   Catch loException As Exception
    ' Every rethrow in these classes builds a new Exception from the method name and the message
    ' only. The original exception type and its stack trace are not kept as InnerException.
    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loException.Message)

   End Try  'Sub Append(pvoField As IField)
  End Sub 'Sub Append(pvoField As IField)

#End Region

#Region "  function Count() As Integer"

  '   function Count() As Integer
  Public ReadOnly Property Count() As Integer Implements IDAO.IFields.Count
   Get    'Function Count() As Integer

    ' An empty collection returns 0 here.
    Return Me._Items.Count

   End Get    'Function Count() As Integer
  End Property 'Function Count() As Integer

#End Region

#Region "  event Field_Delete(ByVal pvsName As String)"

  '   event Field_Delete(ByVal pvsName As String)
  Friend Event Field_Delete(ByVal pvsName As String)
#End Region

#Region "  procedure Delete(pvsName As String)"

  '   procedure Delete(pvsName As String)
  Public Sub Delete(ByVal pvsName As String) Implements IDAO.IFields.Delete
   Try  'Sub Delete(pvsName As String)
    ' Removal first looks for the first item whose Name matches, just like a String index in Item,
    ' then falls back to the collection key. A name with no match raises, and that error is
    ' rewrapped.
    For liIndex As Integer = 1 To Me._Items.Count
     If CType(Me._Items(liIndex), IDAO.IField).Name = pvsName Then
      Me._Items.Remove(liIndex)
      Exit Sub
     End If
    Next
    Me._Items.Remove(pvsName)

   Catch loException As Exception
    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loException.Message)

   End Try  'Sub Delete(pvsName As String)
  End Sub 'Sub Delete(pvsName As String)

#End Region

#Region "  event Field_Rename(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)"

  '   event Field_Rename(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
  Friend Event Field_Rename(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
#End Region

#Region "  property Exists(ByVal pvsFieldName As String) As Boolean"

  '   property Exists(ByVal pvsFieldName As String) As Boolean
  Public ReadOnly Property Exists(ByVal pvsFieldName As String) As Boolean
    Get    'Property Exists(ByVal pvsFieldName As String) As Boolean
      Try
        ' The typed loop variable casts every item, so a single item of another class makes Exists
        ' throw rather than return False.
        For Each loField As AnyQuerydefField In Me._Items

          ' The first match wins, so duplicate names still report True.
          If loField.Name = pvsFieldName Then

            Return True

          End If

        Next

        ' An empty collection, or one with no item of that Name, ends up here.
        Return False

      Catch loException As Exception
        Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loException.Message)

      End Try
    End Get    'Property Exists(ByVal pvsFieldName As String) As Boolean
  End Property 'Property Exists(ByVal pvsFieldName As String) As Boolean

#End Region

#Region "  property Item(pvoIndex as object) As IField"

  '   property Item(pvoIndex as object) As IField
  Public ReadOnly Property Item(ByVal pvoIndex As Object) As IDAO.IField Implements IDAO.IFields.Item
   Get    'Property Item(pvoIndex as object) As IField
    Try  'Property Item(pvoIndex as object) As IField
     If TypeOf (pvoIndex) Is String Then

      ' A String index is compared against each field's Name the way Exists does, and only when no
      ' Name matches is it used as a collection key.
      For liIndex As Integer = 1 To Me._Items.Count
       If CType(Me._Items(liIndex), IDAO.IField).Name = CStr(pvoIndex) Then
        Return CType(Me._Items(liIndex), AnyQuerydefField)
       End If
      Next
      Return CType(Me._Items(CStr(pvoIndex)), AnyQuerydefField)

     ElseIf TypeOf (pvoIndex) Is Int16 Or TypeOf (pvoIndex) Is Int32 Then

      ' A zero-based position is turned into the one-based index that VBA.Collection expects, so
      ' Item(0) returns the first field and Item(Count - 1) the last. Only Int16 and Int32 take
      ' this path; an Int64 or Byte index falls through to Nothing.
      Return CType(Me._Items(CInt(pvoIndex) + 1), AnyQuerydefField)

     Else

      ' Any other index type, Nothing included, gives Nothing instead of an error, so callers must
      ' check the result.
      Return Nothing

     End If

    Catch loException As Exception
     Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loException.Message)

    End Try  'Property Item(pvoIndex as object) As IField

   End Get    'Property Item(pvoIndex as object) As IField
  End Property 'Property Item(pvoIndex as object) As IField

#End Region

#Region "  procedure Refresh()"

  '   procedure Refresh()
  Public Sub Refresh() Implements IDAO.IFields.Refresh
   ' Refresh always throws, whatever the state of the collection.
   Throw New NotImplementedException(System.Reflection.MethodBase.GetCurrentMethod.Name)

  End Sub 'Sub Refresh()

#End Region

#Region "  function GetEnumerator() As IEnumerator"

  '   function GetEnumerator() As IEnumerator
  Public Function GetEnumerator() As System.Collections.IEnumerator
   'Note that gINT 8 requires the [GetEnumerator()] function since the Collections interface is not ordinally tagged.
   Return New AnyQuerydefFieldsEnumerator(Me.Items)

  End Function 'Function GetEnumerator() As IEnumerator

  ''' <summary>
  ''' Both the IEnumerable and the IFields enumerator entry points route to the public
  ''' GetEnumerator. That way every caller gets the same enumerator over the live collection.
  ''' </summary>
  Private Function GetEnumeratorI() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
   Return Me.GetEnumerator
  End Function

  Private Function GetEnumeratorI1() As System.Collections.IEnumerator Implements IDAO.IFields.GetEnumerator
   Return Me.GetEnumerator
  End Function

#End Region

  '   constructor()
  Sub New()

   MyBase.New()

   ' Every instance starts with an empty collection from the factory. This keeps Count, Append and
   ' enumeration from hitting Nothing before anything is added.
   Me._Items = New VBACollectionFactory.CollectionFactoryClass().NewVBACollection()

  End Sub 'constructor()


  '   constructor(pvoFields As Fields)
  Sub New(ByVal pvoFields As IDAO.IFields)

   ' The parameterless constructor runs first so that _Items exists before the copy loop adds to
   ' it.
   Me.New()

   Try  'Sub New(pvoFields As Fields)
    ' The source is read by zero-based Integer position from 0 to Count - 1. A source with zero
    ' fields adds nothing. Items are added without keys, so key lookups on the copy will not find
    ' them.
    For liIndex As Integer = 0 To pvoFields.Count - 1

     ' Each item is added as returned by the source's Item, with no cast here. A
     ' non-AnyQuerydefField only fails later, in Item, Exists or Current.
     Me._Items.Add(pvoFields.Item(liIndex))

    Next

   Catch loError As System.Exception
    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)

   End Try  'Sub New(pvoFields As Fields)
  End Sub 'constructor(pvoFields As Fields)

 End Class 'Class AnyQuerydefFields

 ''' <summary>
 ''' The enumerator class for the AnyQuerydefFields collection.
 ''' </summary>
 ''' <remarks></remarks> 
 <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
 Friend Class AnyQuerydefFieldsEnumerator

  Implements System.Collections.IEnumerator, IDisposable

  ''' <summary>
  ''' -1 means "before the first item". MoveNext has to run once before Current is read.
  ''' </summary>
  private _Position As Integer= -1
  ' Instance of collection to enumerate
  Private _Items As VBA.Collection

  '   constructor(pvoFieldsCollection As Collection)
  Public Sub New(ByVal pvoFieldsCollection As VBA.Collection)

   MyBase.New()
   Try  'Sub New(pvoFieldsCollection As Collection)
    ' Only the reference is stored. Adds or removals on the same collection while enumerating
    ' change what Current returns.
    Me._Items = pvoFieldsCollection

   Catch loError as Exception
    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)

   End Try  'Sub New(pvoFieldsCollection As Collection)

  End Sub 'constructor(pvoFieldsCollection As Collection)


#Region "  IEnumerator Members"

  Public Sub Dispose() Implements IDisposable.Dispose

   ' After Dispose, Current and MoveNext fail because _Items is Nothing.
   Me._Items = Nothing

   ' For Each calls Dispose on this enumerator when the loop ends, so every completed For Each
   ' over AnyQuerydefFields forces a full garbage collection.
   GC.Collect()

  End Sub

  Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
   Get
    Try
     ' Position 0 maps to collection index 1. Reading Current before the first MoveNext asks for
     ' index 0, which the one-based collection rejects; that error is rewrapped.
     Return CType(Me._Items(Me._Position + 1), AnyQuerydefField)

    Catch loException As Exception
     Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loException.Message)

    End Try

   End Get
  End Property

  Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
   Try
    Me._Position += 1
    ' This goes False once Position reaches Count, so an empty collection stops on the first call.
    ' Position keeps climbing if MoveNext is called again.
    Return Me._Position < Me._Items.Count

   Catch loException As Exception
    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loException.Message)

   End Try

  End Function

  Public Sub Reset() Implements System.Collections.IEnumerator.Reset
   Try
    ' This returns to the before-first state. The collection reference is left as it is, so Reset
    ' after Dispose still leaves the enumerator unusable.
    Me._Position = -1

   Catch loException As Exception
    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loException.Message)

   End Try

  End Sub

#End Region

 End Class 'Class AnyQuerydefFieldsEnumerator

End Namespace
