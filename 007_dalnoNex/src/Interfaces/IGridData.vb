' Declares a dual COM interface over a grid of string cells addressed by column then row. Field
' names map to Integer columns through FieldCol, and Short field positions map back to a name and
' a label. Per-field and per-row state is reported through the nested enums. Members for hiding,
' refreshing and parent records work on names rather than cell positions.
Namespace Interfaces

<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
Public Interface IGridData

   ''' <summary>
   ''' Modified is -1, new is 0 and unchanged is 1.
   ''' </summary>
   Enum RowSaveFlag
      gr_RowSave_Modified = -1
      gr_RowSave_New = 0
      gr_RowSave_Unchanged = 1
   End Enum

   ''' <summary>
   ''' Values 3 to 5 report lookup failures rather than a state of the data. FieldValueStatus
   ''' returns one of these.
   ''' </summary>
   Enum grFieldValueStatus
      gr_FieldValue_NewRecord = 0           'New Record (new record)
      gr_FieldValue_Unchanged = 1           'Same as data (unboundField=boundField)
      gr_FieldValue_Changed = 2             'Unsaved change to data
      gr_FieldValue_UnknownField = 3
      gr_FieldValue_RowDoesNotExist = 4
      gr_FieldValue_UnknownError = 5
   End Enum

   Enum grSpecialColor
      ''' <summary>
      ''' &amp;HC1C1C1 has the same byte in each channel, so it is the same grey whether read as RGB
      ''' or BGR.
      ''' </summary>
      gr_Color_Locked = &HC1C1C1
   End Enum

   ''' <summary>
   ''' As the default member, it lets a client write grid(col, row) = colour without naming
   ''' CellColor. Column comes before row, as in DataValue.
   ''' </summary>
   Default WriteOnly Property [CellColor](ByVal plCol As Integer, ByVal plRow As Integer) As Integer
   ReadOnly Property CurrentCol() As Integer
   ReadOnly Property CurrentRow() As Integer

   Property [DataArray]() As [String]()
   Property [DataValue](ByVal plCol As Integer, ByVal plRow As Integer) As [String]
   ReadOnly Property [DeletedRecordData](ByVal psFieldName As String) As String
   Property [ErrorCol]() As Integer
   Property [ErrorRow]() As Integer
   ReadOnly Property [FieldCol](ByVal psFieldName As [String]) As Integer
   ''' <summary>
   ''' FieldLabel and FieldName are indexed by Short position, while FieldCol maps a name to an
   ''' Integer column.
   ''' </summary>
   ReadOnly Property [FieldLabel](ByVal piPsField As Short) As String
   ReadOnly Property [FieldName](ByVal piPsField As Short) As String
   ReadOnly Property [FieldValueStatus](ByVal psFieldName As [String], ByVal plRow As Integer, Optional ByVal psSavedValue As String = "") As grFieldValueStatus
   ReadOnly Property [FirstVisibleFieldPs]() As Short
   Property [ForceSave]() As Boolean
   ReadOnly Property [ForeignKeyValues](Optional ByVal pvFind As Object = Nothing) As [String]
   ReadOnly Property [IsManualEntryMode]() As Boolean
   ReadOnly Property [ParentGridData](ByVal psFieldName As String) As String
   ReadOnly Property [ParentRecord]() As dao.Recordset
   WriteOnly Property [ParentTableErrorField]() As String
   Property [RefreshParent]() As Boolean
   ''' <summary>
   ''' The nested enum already holds the name RowSaveFlag in this interface, so the property needs
   ''' another name. It is Boolean, not of that enum type.
   ''' </summary>
   Property [RowSaveFlag_Renamed](ByVal plRow As Integer) As Boolean
   ReadOnly Property [TableName]() As String

   Sub ForceRefresh()
   ''' <summary>
   ''' Unlike HideGroup and HideTable, whose flag defaults to True, a two-argument HideField call
   ''' passes False.
   ''' </summary>
   Sub HideField(ByVal pvsTable As String, ByVal pvsField As String, Optional ByVal pvbHide As Boolean = False)
   Sub HideGroup(ByVal pvsGroupName As String, Optional ByVal pvbHide As Boolean = True)
   Sub HideTable(ByVal pvsName As String, Optional ByVal pvbHide As Boolean = True)
   Sub [ParentRecordAssignResult](ByVal psFieldName As String, ByVal psResult As String)
   ''' <summary>
   ''' Both optional parameters have defaults: psNameField is empty and pbCompactOnSave is True.
   ''' </summary>
   Function [ReadingsListLoadFnB](ByVal psName As String, ByVal psReadingsField As String, Optional ByVal psNameField As String = "", Optional ByVal pbCompactOnSave As Boolean = True) As Boolean
End Interface
End Namespace
