' Declares the internal field contract as a dual COM interface. Its Value is an Object, set either
' through the property or through SetValueObject, whereas the COM-facing IDField exposes a String
' Value. The three delegates give the signatures for reporting a property appended to or deleted
' from a field, and a field rename; each signature carries the field name first.
Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' A field of a table, query, index, relation or recordset.
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsDual), XmlRoot("field")> Public Interface IField

    Delegate Sub Field_Property_AppendEventHandler(ByVal pvsFieldName As String, ByVal pvoProperty As IProperty)
    Delegate Sub Field_Property_DeleteEventHandler(ByVal pvsFieldName As String, ByVal pvsPropertyName As String)
    Delegate Sub Field_RenameEventHandler(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)

    Property AllowZeroLength() As Boolean

    ''' <summary>
    ''' AppendChunk accepts its data as Object and has no counterpart on IDField.
    ''' </summary>
    Sub AppendChunk(ByVal psSource As Object)

    Property Attributes() As Integer

    Property Caption() As String

    Property CaptionIsVertical() As Boolean

    Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvsValue As String = Nothing, Optional ByVal pvbDDL As Boolean = False) As IProperty

    ReadOnly Property DataUpdatable() As Boolean

    Property DefaultValue() As String

    Property Description() As String

    ReadOnly Property FieldSize() As Integer

    Property ForeignName() As String

    ReadOnly Property IsModified() As Boolean

    Property Name() As String

    Property OrdinalPosition() As Integer

    ''' <summary>
    ''' Properties is settable here but read-only on IDField.
    ''' </summary>
    Property Properties() As IProperties

    Property Required() As Boolean

    Property Size() As Integer

    ReadOnly Property SourceField() As String

    ReadOnly Property SourceTable() As String

    Property Type() As IDAO_Constants.DataTypeEnum

    Property ValidateOnSet() As Boolean

    Property ValidationRule() As String

    Property ValidationText() As String

    Property Value() As Object

    Sub SetValueObject(ByVal pvoValue As Object)

End Interface
End Namespace
