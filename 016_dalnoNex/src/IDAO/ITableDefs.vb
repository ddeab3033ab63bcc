' Declares the contract for a collection of ITabledef objects, covering adding, counting, looking
' up, deleting, testing for, enumerating and refreshing table definitions. Besides Table_Append
' and Table_Delete for whole tables, it declares the same fourteen events, with identical
' signatures, that ITabledef declares, each carrying a table name argument so one handler can tell
' tables apart.
Option Explicit On
Option Strict On

#Region " Imports statements "

Imports dalnoNex.AADAL8

#End Region

Namespace IDAO

  ''' <summary>
  ''' The XmlRoot attribute names the root element tabledefs when the collection is serialized with
  ''' XmlSerializer.
  ''' </summary>
  <System.Xml.Serialization.XmlRoot("tabledefs")> _
  Public Interface ITabledefs
#Region " Events "

    '* TableDefs Events - ref: DAO
    Event Table_Append(ByVal pvoTabledef As ITabledef)
    Event Table_Delete(ByVal pvsTableName As String)
    Event Table_Field_Append(ByVal pvsTableName As String, ByVal pvoField As IField)
    Event Table_Field_Delete(ByVal pvsTableName As String, ByVal pvsName As String)
    Event Table_Field_Property_Append(ByVal pvsTableName As String, ByVal pvsFieldName As String, ByVal pvoProperty As IProperty)
    Event Table_Field_Property_Delete(ByVal pvsTableName As String, ByVal pvsFieldName As String, ByVal pvsPropertyName As String)
    Event Table_Field_Rename(ByVal pvsTableName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
    Event Table_Index_Append(ByVal pvsTableName As String, ByVal pvoIndex As IIndex)
    Event Table_Index_Delete(ByVal pvsTableName As String, ByVal pvsName As String)
    Event Table_Index_Field_Append(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvoField As IField)
    Event Table_Index_Field_Delete(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvsFieldName As String)
    Event Table_Index_Field_Rename(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
    Event Table_Index_Rename(ByVal pvsTableName As String, ByVal pvsOldIndexName As String, ByVal pvsNewIndexName As String)
    Event Table_Property_Append(ByVal pvsTableName As String, ByVal pvoProperty As IProperty)
    Event Table_Property_Delete(ByVal pvsTableName As String, ByVal pvsPropertyName As String)
    Event Table_Rename(ByVal pvsOldTableName As String, ByVal pvsNewTableName As String)

#End Region

    Sub Append(ByVal proTableDef As ITabledef)

    ReadOnly Property Count As Int32

    ''' <summary>
    ''' Delete and Exists take a name as String, but this default property takes an Object key, so
    ''' the accepted key kinds are left to the implementation.
    ''' </summary>
    Default ReadOnly Property Item(ByVal pvoIndex As Object) As ITabledef

    Sub Delete(ByVal pvsName As String)

    Function Exists(ByVal pvsTableDefName As String) As Boolean

    ''' <summary>
    ''' Because of this method, For Each can loop over the collection even though the interface does
    ''' not inherit IEnumerable.
    ''' </summary>
    Function GetEnumerator() As System.Collections.IEnumerator

    Sub Refresh()

  End Interface

End Namespace
