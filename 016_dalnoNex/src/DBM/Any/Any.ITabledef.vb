' Describes one table definition: its name, connect string, source table name, attributes, and
' validation rule and text, plus references to its fields, indexes and properties collections.
' Those collections start as Nothing, so a caller has to assign them through the setters before
' iterating or appending. CreateField, CreateIndex and CreateProperty only construct standalone
' Field, Index and Property objects; nothing is added to the table's collections until the caller
' appends it. Constructor failures in those factories are rethrown as plain System.Exception with
' the method name prefixed. OpenRecordset throws, so the table holds structure but gives no access
' to its rows.
Option Explicit On
Imports System.Runtime.InteropServices

Namespace DBM.Any
<ClassInterfaceAttribute(ClassInterfaceType.AutoDual)> Friend Class AnyTable
  Implements dalnoNex.IDAO.ITabledef

#Region "Class Variables"
  Private _Attributes As Integer = 0
  Private _Connect As String = ""
  ''' <summary>
  ''' Having no As clause, this field and _LastUpdated are Object. Both start as Nothing and nothing
  ''' here assigns them, so DateCreated and LastUpdated return Nothing.
  ''' </summary>
  Private _DateCreated = Nothing
  ''' <summary>
  ''' The Fields setter converts any IFields it receives to Fields, so only that type or
  ''' Nothing can be stored. The same holds for Indexes and Properties.
  ''' </summary>
  Private _Fields As Fields = Nothing
  Private _Indexes As Indexes = Nothing
  Private _LastUpdated = Nothing
  Private _Name As String = ""
  Private _Properties As Properties = Nothing
  ''' <summary>
  ''' No member here writes _RecordCount or _Updatable, so RecordCount reports 0 and Updatable
  ''' reports False for the life of the object.
  ''' </summary>
  Private _RecordCount As Integer = 0
  Private _SourceTableName As String = ""
  Private _Updatable As Boolean = False
  Private _ValidationRule As String = ""
  Private _ValidationText As String = ""
  
#End Region

#Region " Property Signatures Re-Implemented "


  Property Attributes() As Integer Implements dalnoNex.IDAO.ITabledef.Attributes
    Get
      Return Me._Attributes
    End Get
    Set(ByVal Value As Integer)
      _Attributes = Value
    End Set
  End Property

  Property Connect() As String Implements dalnoNex.IDAO.ITabledef.Connect
    Get
      Return Me._Connect
    End Get
    Set(ByVal Value As String)
      Me._Connect = Value
    End Set
  End Property


  ''' <summary>
  ''' Builds a standalone Field from the arguments without adding it to Fields; the caller must
  ''' append it. Any constructor exception is replaced by a plain System.Exception. For example, an
  ''' inner message "bad name" surfaces as "Error in CreateField:bad name". The original exception
  ''' type and stack trace are not kept.
  ''' </summary>
  Public Function CreateField(Optional pvsName As String = Nothing, Optional pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional pvlSize As Integer = -1) As dalnoNex.IDAO.IField Implements dalnoNex.IDAO.ITabledef.CreateField
    Try 
      Dim mNewField As New Field(pvsName, pveType, pvlSize)
      Return mNewField
    Catch mcException As System.Exception
      Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & mcException.Message)
    End Try
  End Function


  ''' <summary>
  ''' Follows the same pattern as CreateField. A new Index named pvsName is returned without being
  ''' added to Indexes, and errors come back as "Error in CreateIndex:" followed by the inner
  ''' message.
  ''' </summary>
  Public Function CreateIndex(Optional pvsName As String = Nothing) As dalnoNex.IDAO.IIndex Implements dalnoNex.IDAO.ITabledef.CreateIndex
    Try 
      Dim mNewIndex As New Index(pvsName)
      Return mNewIndex
    Catch mcException As System.Exception
      Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & mcException.Message)
    End Try
  End Function


  Public Function CreateProperty(Optional pvsName As String = Nothing, Optional pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional pvoValue As Object = Nothing, Optional pvbDDL As Boolean = False) As dalnoNex.IDAO.IProperty Implements dalnoNex.IDAO.ITabledef.CreateProperty
    Try 
      ' The value is turned into text before storage. If pvoValue is left at its default of
      ' Nothing, the property is created with a value of Nothing.
      Dim mNewProperty As New [Property](pvsName, pveType, pvbDDL, If(pvoValue Is Nothing, Nothing, pvoValue.ToString))
      Return mNewProperty
    Catch mcException As System.Exception
      Throw New System.Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & ":" & mcException.Message)
    End Try
  End Function

  ReadOnly Property DateCreated Implements dalnoNex.IDAO.ITabledef.DateCreated
    Get
      Return Me._DateCreated
    End Get
  End Property

  ''' <summary>
  ''' These events exist to satisfy ITabledef. Being Friend, they can be handled from outside this
  ''' assembly only through an ITabledef reference.
  ''' </summary>
  Friend Event Table_Field_Append As dalnoNex.IDAO.ITabledef.Table_Field_AppendEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Field_Append

  Friend Event Table_Field_Delete As dalnoNex.IDAO.ITabledef.Table_Field_DeleteEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Field_Delete

  Friend Event Table_Field_Rename As dalnoNex.IDAO.ITabledef.Table_Field_RenameEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Field_Rename

  Friend Event Table_Field_Property_Append As dalnoNex.IDAO.ITabledef.Table_Field_Property_AppendEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Field_Property_Append

  Friend Event Table_Field_Property_Delete As dalnoNex.IDAO.ITabledef.Table_Field_Property_DeleteEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Field_Property_Delete

  ''' <summary>
  ''' Returns Nothing until a collection has been assigned, so code that iterates Fields straight
  ''' after construction must set it first.
  ''' </summary>
  Property Fields() As dalnoNex.IDAO.IFields Implements dalnoNex.IDAO.ITabledef.Fields
    Get
      Return Me._Fields
    End Get
    Set(ByVal Value As dalnoNex.IDAO.IFields)
      ' Assigning an IFields implemented by a class other than Fields fails with
      ' InvalidCastException here. Assigning Nothing clears the collection.
      Me._Fields = Value
    End Set
  End Property

  Friend Event Table_Index_Append As dalnoNex.IDAO.ITabledef.Table_Index_AppendEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Append

  Friend Event Table_Index_Delete As dalnoNex.IDAO.ITabledef.Table_Index_DeleteEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Delete

  Friend Event Table_Index_Rename As dalnoNex.IDAO.ITabledef.Table_Index_RenameEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Rename

  Friend Event Table_Index_Field_Append As dalnoNex.IDAO.ITabledef.Table_Index_Field_AppendEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Field_Append

  Friend Event Table_Index_Field_Delete As dalnoNex.IDAO.ITabledef.Table_Index_Field_DeleteEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Field_Delete

  Friend Event Table_Index_Field_Rename As dalnoNex.IDAO.ITabledef.Table_Index_Field_RenameEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Index_Field_Rename

  Property Indexes() As dalnoNex.IDAO.IIndexes Implements dalnoNex.IDAO.ITabledef.Indexes
    Get
      Return Me._Indexes
    End Get
    Set(ByVal Value As dalnoNex.IDAO.IIndexes)
      ' The same implicit narrowing applies to Indexes. An IIndexes of another class throws
      ' InvalidCastException, and Nothing clears the reference.
      Me._Indexes = Value
    End Set
  End Property

  ReadOnly Property LastUpdated Implements dalnoNex.IDAO.ITabledef.LastUpdated
    Get
      Return Me._LastUpdated
    End Get
  End Property

  Friend Event Table_Rename As dalnoNex.IDAO.ITabledef.Table_RenameEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Rename

  Property Name() As String Implements dalnoNex.IDAO.ITabledef.Name
    Get
      Return Me._Name
    End Get
    Set(ByVal Value As String)
      Me._Name = Value
    End Set
  End Property

  ''' <summary>
  ''' Throws NotImplementedException rather than the InvalidOperationException used by the field
  ''' members, so callers that filter on exception type see a different one here.
  ''' </summary>
  Function OpenRecordset(Optional pveType As IDAO.IDAO_Constants.RecordsetTypeEnum = IDAO.IDAO_Constants.RecordsetTypeEnum.dbNotSet, Optional pveOptions As IDAO.IDAO_Constants.RecordsetOptionEnum = IDAO.IDAO_Constants.RecordsetOptionEnum.dbNotSet) As dalnoNex.IDAO.IRecordset Implements dalnoNex.IDAO.ITabledef.OpenRecordset
    Throw New NotImplementedException(System.Reflection.MethodInfo.GetCurrentMethod.Name)
  End Function

  Friend Event Table_Property_Append As dalnoNex.IDAO.ITabledef.Table_Property_AppendEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Property_Append

  Friend Event Table_Property_Delete As dalnoNex.IDAO.ITabledef.Table_Property_DeleteEventHandler Implements dalnoNex.IDAO.ITabledef.Table_Property_Delete

  Property Properties() As dalnoNex.IDAO.IProperties Implements dalnoNex.IDAO.ITabledef.Properties
    Get
      Return Me._Properties
    End Get
    Set(ByVal Value As dalnoNex.IDAO.IProperties)
      ' The same implicit narrowing applies to Properties. Passing Nothing leaves the table
      ' without a properties collection.
      Me._Properties = Value
    End Set
  End Property

  ReadOnly Property RecordCount() As Integer Implements dalnoNex.IDAO.ITabledef.RecordCount
    Get
      Return Me._RecordCount
    End Get
  End Property

  Property SourceTableName() As String Implements dalnoNex.IDAO.ITabledef.SourceTableName
    Get
      Return Me._SourceTableName
    End Get
    Set(ByVal Value As String)
      Me._SourceTableName = Value
    End Set
  End Property

  ReadOnly Property Updatable() As Boolean Implements dalnoNex.IDAO.ITabledef.Updatable
    Get
      Return Me._Updatable
    End Get
  End Property

  Property ValidationRule() As String Implements dalnoNex.IDAO.ITabledef.ValidationRule
    Get
      Return Me._ValidationRule
    End Get
    Set(ByVal Value As String)
      Me._ValidationRule = Value
    End Set
  End Property

  Property ValidationText() As String Implements dalnoNex.IDAO.ITabledef.ValidationText
    Get
      Return Me._ValidationText
    End Get
    Set(ByVal Value As String)
      Me._ValidationText = Value
    End Set
  End Property


#End Region

#Region " Property Signatures Implemented Here "


#End Region

End Class
End Namespace
