#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region
#Region " Imports statements "

Imports dalnoNex.AADAL8

#End Region

Namespace IDAO

  ''' <summary>
  ''' Sets the XML root element name to the lowercase "tabledef". Renaming it changes the element
  ''' that serialized documents are written with and expected to carry.
  ''' </summary>
  <System.Xml.Serialization.XmlRoot("tabledef")> _
  Public Interface ITabledef

    ''' <summary>
    ''' Sets or returns the attributes of a TableDef object.
    ''' </summary>
    ''' <value>read/write Integer.</value>
    Property Attributes As Integer

    ''' <summary>
    ''' Sets or returns the source of a table; only needs to be set when the underlying database can be connected with and without a user ID and password. 
    ''' </summary>
    ''' <value>read/write String.</value>
    Property Connect As String

    ''' <summary>
    ''' Every argument is optional. An omitted name arrives as Nothing, an omitted type as
    ''' dbTypeNotSet, and an omitted size as -1, so an implementation can tell these apart from
    ''' values the caller supplied.
    ''' </summary>
    Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Int32 = -1) As IField

    Function CreateIndex(Optional ByVal pvsName As String = Nothing) As IIndex

    ''' <summary>
    ''' An omitted pvoValue is a null reference, not an empty value. pvbDDL is False unless the
    ''' caller passes True.
    ''' </summary>
    Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvoValue As Object = Nothing, Optional ByVal pvbDDL As Boolean = False) As IProperty

    ''' <summary>
    ''' Returns the date the table was created. 
    ''' </summary>
    ''' <value>read-only Date.</value>
    ReadOnly Property DateCreated As Object

    ''' <summary>
    ''' Returns a reference to a Fields collection. 
    ''' </summary>
    ''' <value>read/write IField.</value>
    ''' <remarks>Designation as read/write are errors as this is read-only; allowed any way for now because serialization needs the ability to write.</remarks>
    Property Fields As IFields

    ''' <summary>
    ''' Returns a reference to the Index object during a Recordset operation.
    ''' </summary>
    ''' <value>read/write IIndex.</value>
    ''' <remarks>Designation as read/write are errors as this is read-only; allowed any way for now because serialization needs the ability to write.</remarks>
    Property Indexes As IIndexes

    ''' <summary>
    ''' Returns the date the table was last updated. 
    ''' </summary>
    ''' <value>read-only Date.</value>
    ReadOnly Property LastUpdated As Object

    ''' <summary>
    ''' Sets or returns the name of a TableDef object.
    ''' </summary>
    ''' <value>read/write String.</value>
    Property Name As String

    ''' <summary>
    ''' Both arguments default to dbNotSet, so a call with no arguments leaves the recordset type
    ''' and options to the implementation.
    ''' </summary>
    Function OpenRecordset(Optional ByVal pveType As IDAO_Constants.RecordsetTypeEnum = IDAO_Constants.RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As IDAO_Constants.RecordsetOptionEnum = IDAO_Constants.RecordsetOptionEnum.dbNotSet) As IRecordset

    ''' <summary>
    ''' Creates and refreshes properties of Database objects. 
    ''' </summary>
    ''' <value>read/write IProperty.</value>
    ''' <remarks>Designation as read/write are errors as this is read-only; allowed any way for now because serialization needs the ability to write.</remarks>
    Property Properties As IProperties

    ''' <summary>
    ''' Returns the number of records in the recordset.
    ''' </summary>
    ''' <value>read-only Integer.</value>
    ReadOnly Property RecordCount As Int32

    ''' <summary>
    ''' Sets or returns the name in another database of a linked table.
    ''' </summary>
    ''' <value>read/write String.</value>
    ''' <remarks>In Access, if the underlying database changes the table name, you must use the Refresh Links command to update the link.</remarks>
    Property SourceTableName As String

    ''' <summary>
    ''' Returns a Boolean value that indicates whether the Recordset object can be updated. 
    ''' </summary>
    ''' <value>read-only Boolean.</value>
    ReadOnly Property Updatable As Boolean

    ''' <summary>
    ''' Sets or returns the validation rule of a TableDef object.
    ''' </summary>
    ''' <value>read/write String.</value>
    ''' <remarks>If ValidationRule is set to an empty string ("" or vbNullString) or you never set ValidationRule, the ValidationRule property of the table isn't used.</remarks>
    Property ValidationRule As String

    ''' <summary>
    ''' Sets or returns the message text displayed if data in a TableDef object fails a validation rule. 
    ''' </summary>
    ''' <value>read/write String.</value>
    Property ValidationText As String

    '*********************************************************************************
    '* Defines events mirroring those fired by DAO.
    '*********************************************************************************
#Region " Events "

    '* TableDef Events - ref: DAO
    Event Table_Field_Append(ByVal pvsTableName As String, ByVal pvoField As IField)
    ''' <summary>
    ''' Delete events carry only the removed item's name, unlike append events, which pass the
    ''' object. A handler therefore cannot inspect what was removed.
    ''' </summary>
    Event Table_Field_Delete(ByVal pvsTableName As String, ByVal pvsName As String)
    Event Table_Field_Property_Append(ByVal pvsTableName As String, ByVal pvsFieldName As String, ByVal pvoProperty As IProperty)
    Event Table_Field_Property_Delete(ByVal pvsTableName As String, ByVal pvsFieldName As String, ByVal pvsPropertyName As String)
    ''' <summary>
    ''' Rename events pass the old name first and the new name second. A handler that keys anything
    ''' by name must move its entry from the first to the second.
    ''' </summary>
    Event Table_Field_Rename(ByVal pvsTableName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
    Event Table_Index_Append(ByVal pvsTableName As String, ByVal pvoIndex As IIndex)
    Event Table_Index_Delete(ByVal pvsTableName As String, ByVal pvsName As String)
    ''' <summary>
    ''' Index field events name both the table and the index, so a field is identified by all three
    ''' levels.
    ''' </summary>
    Event Table_Index_Field_Append(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvoField As IField)
    Event Table_Index_Field_Delete(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvsFieldName As String)
    Event Table_Index_Field_Rename(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
    Event Table_Index_Rename(ByVal pvsTableName As String, ByVal pvsOldIndexName As String, ByVal pvsNewIndexName As String)
    Event Table_Property_Append(ByVal pvsTableName As String, ByVal pvoProperty As IProperty)
    Event Table_Property_Delete(ByVal pvsTableName As String, ByVal pvsPropertyName As String)
    ''' <summary>
    ''' Only the old and new names are given, not the table object, so a handler must look the table
    ''' up by its new name.
    ''' </summary>
    Event Table_Rename(ByVal pvsOldTableName As String, ByVal pvsNewTableName As String)
#End Region

  End Interface

End Namespace
