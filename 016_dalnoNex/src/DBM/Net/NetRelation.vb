' Holds one relation definition: its name, the table and foreign table it joins, an attribute
' value, and its field and property collections. Field changes reported by the NetFields
' collection are raised again as relation events that carry this relation's name, so listeners
' learn which relation the field belongs to. Renaming raises Relation_Rename with the old and new
' names before the value changes. CreateField only builds a field and does not add it to Fields.
Imports System.Windows.Forms
Imports dalnoNex.IDAO

Namespace DBM.Net
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Friend Class NetRelation
  Implements IRelation

  ''' <summary>
  ''' Stored and returned exactly as given, with no range check.
  ''' </summary>
  Private _Attributes As Integer = 0
  Private WithEvents _Fields As New NetFields
  Private _ForeignTable As String = ""
  Private _Name As String = ""
  Private WithEvents _Properties As New NetProperties
  Private _Table As String = ""

#Region "Constructors"

  Public Sub New()
  End Sub

  Public Sub New(ByVal pvsName As String)
    Me.New()
    ' Setting through the Name property raises Relation_Rename with old name "", but no handler
    ' can be attached yet during construction.
    Name = pvsName
  End Sub

  Public Sub New(ByVal pvsName As String, ByVal pvsTable As String, ByVal pvsForeignTable As String, ByRef proFields As NetFields)
    Me.New()
    Name = pvsName
    Table = pvsTable
    ForeignTable = pvsForeignTable
    Fields = proFields
  End Sub

#End Region ' Constructors

#Region "Properties"

  Public Property Attributes() As Integer Implements IRelation.Attributes
    Get
      Return _Attributes
    End Get
    Set(ByVal Value As Integer)
      _Attributes = Value
    End Set
  End Property

#Region "Events"

  Friend Event Relation_Field_Append As IRelation.Relation_Field_AppendEventHandler

  Private Sub ehFieldAppend(ByVal pvoField As IField) Handles _Fields.Field_Append
    Try
      RaiseEvent Relation_Field_Append(Me.Name, pvoField)

      ' DoEvents runs pending window messages after the listeners return, so UI code may re-enter
      ' this object before the handler finishes.
      Application.DoEvents()
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
    End Try
  End Sub

  Friend Event Relation_Field_Delete As IRelation.Relation_Field_DeleteEventHandler

  Private Sub ehFieldDelete(ByVal pvsName As String) Handles _Fields.Field_Delete
    Try
      RaiseEvent Relation_Field_Delete(Me.Name, pvsName)

      Application.DoEvents()
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
    End Try
  End Sub

  Friend Event Relation_Field_Rename As IRelation.Relation_Field_RenameEventHandler

  Private Sub ehFieldRename(ByVal psOldName As String, ByVal psNewName As String) Handles _Fields.Field_Rename
    Try
      RaiseEvent Relation_Field_Rename(Me.Name, psOldName, psNewName)

      Application.DoEvents()
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
    End Try
  End Sub

  Friend Event Relation_Rename As IRelation.Relation_RenameEventHandler

#End Region ' Events

  ''' <summary>
  ''' The defaults give an unnamed field with type dbTypeNotSet and size -1; the field stays
  ''' detached from this relation until it is appended to Fields.
  ''' </summary>
  Public Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1) As IField Implements IRelation.CreateField
    Dim loValue As IField
    Dim loField As New NetField
    Try : loField = New NetField(pvsName, pveType, pvlSize) : loValue = loField : Catch ex As Exception : Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message) : End Try
    Return loValue
  End Function

  Public Property Fields() As IFields Implements IRelation.Fields
    Get
      Return _Fields
    End Get
    Set(ByVal Value As IFields)
      ' CType rejects any IFields that is not a NetFields with InvalidCastException; because
      ' _Fields is WithEvents, the assignment moves the Handles subscriptions from the old
      ' collection to the new one.
      _Fields = CType(Value, NetFields)
    End Set
  End Property

  Public Property ForeignTable() As String Implements IRelation.ForeignTable
    Get
      Return _ForeignTable
    End Get
    Set(ByVal Value As String)
      _ForeignTable = Value
    End Set
  End Property

  Public Property Name() As String Implements IRelation.Name
    Get
      Return _Name
    End Get
    Set(ByVal Value As String)
      ' Raised before the assignment, so _Name still holds the old value while handlers run; it
      ' fires even when the new name equals the old one.
      RaiseEvent Relation_Rename(_Name, Value)

      _Name = Value
    End Set
  End Property

  Public Property Properties() As IProperties Implements IRelation.Properties
    Get
      Return _Properties
    End Get
    Set(ByVal Value As IProperties)
      ' Same cast rule as Fields: a value that is not a NetProperties throws.
      _Properties = CType(Value, NetProperties)
    End Set
  End Property

  Public Property Table() As String Implements IRelation.Table
    Get
      Return _Table
    End Get
    Set(ByVal Value As String)
      _Table = Value
    End Set
  End Property

#End Region 'Properties

End Class
End Namespace
