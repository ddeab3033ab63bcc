Imports System.Xml.Serialization
Imports dalnoNex.IDAO
Imports dalnoNex.DAL


Namespace DaoShim
''' <summary>
''' A field of a table, query, index, relation or recordset.
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsDual), XmlRoot("field")> _
       Public Interface IDField
    ''' <summary>
    ''' Returns or sets a value that indicates whether a Field object accepts a zero-length string.
    ''' </summary>
    Property AllowZeroLength() As Boolean

    ''' <summary>
    ''' Returns or sets a value that indicates the characteristics of the Field object.
    ''' </summary>
    Property Attributes() As Integer

    ''' <summary>
    ''' Returns or sets a value indicating text to be displayed in the label of forms in Microsoft Access in place of the Name of the field
    ''' </summary>
    ''' <returns>The field caption</returns>
    Property Caption() As String

    ''' <summary>
    ''' Returns or sets a value indicating whether a Field is displayed vertically when used in a form or datasheet.
    ''' </summary>
    Property CaptionIsVertical() As Boolean

    ''' <summary>
    ''' Creates a user-defined Property object.
    ''' </summary>
    Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As Constants.DataTypeEnum = Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvsValue As String = Nothing, Optional ByVal pvbDDL As Boolean = False) As IDProperty

    ''' <summary>
    ''' Returns a value indicating whether a Field object can be changed.
    ''' </summary>
    ReadOnly Property DataUpdatable() As Boolean

    ''' <summary>
    ''' Returns or sets a value that sets the Field object's value when a new Recordset is created.
    ''' </summary>
    Property DefaultValue() As String

    ''' <summary>
    ''' Returns or sets a value you create to describe the Field object.
    ''' </summary>
    Property Description() As String

    ''' <summary>
    ''' Returns the maximum size of a Field object in bytes.
    ''' </summary>
    ReadOnly Property FieldSize() As Integer

    ''' <summary>
    ''' Returns or sets the name of a Field object in a TableDef, QueryDef, Recordset, or Index object or the name of a Field object referred to in a Relation or Group object.
    ''' </summary>
    Property ForeignName() As String

    ''' <summary>
    ''' Indicates whether a Field object has been changed in a Recordset since the last Update.
    ''' </summary>
    ReadOnly Property IsModified() As Boolean

    ''' <summary>
    ''' Returns or sets a value indicating the name of the Field object contained by a Relation, Index, or Field object or the name of a Recordset object
    ''' </summary>
    Property Name() As String

    ''' <summary>
    ''' Returns or sets a value that indicates the position of a Field object within a TableDef, QueryDef, Recordset, or Index object.
    ''' </summary>
    Property OrdinalPosition() As Integer

    ''' <summary>
    ''' Return the collection
    ''' </summary>
    ReadOnly Property Properties() As IDProperties

    ''' <summary>
    ''' Returns or sets a value indicating whether Null values are allowed in the Field object(s).
    ''' </summary>
    Property Required() As Boolean

    ''' <summary>
    ''' Returns or sets a value that indicates the defined size of a Field object.
    ''' </summary>
    Property Size() As Integer

    ''' <summary>
    ''' Returns the name of the Field object corresponding to the name of the Field object in its TableDef, QueryDef, Recordset, or Index object.
    ''' </summary>
    ReadOnly Property SourceField() As String

    ''' <summary>
    ''' Return the name of the origin table. If the field was inherited as the result of a join or name conflict resolution, the
    ''' name of the underlying origin table will be returned. This allows us to support the bound paths
    ''' </summary>
    ReadOnly Property SourceTable() As String

    ''' <summary>
    ''' Returns or sets a value indicating the data type of a Field object.
    ''' </summary>
    Property Type() As Constants.DataTypeEnum

    ''' <summary>
    ''' Returns or sets a value that determines whether to check a field's validation rule when a value is set. This option is ignored in bound forms and tables linked to external databases.
    ''' </summary>
    Property ValidateOnSet() As Boolean

    ''' <summary>
    ''' Returns or sets a value that validates data entry in a field as it changes or before adding a record to a table.
    ''' </summary>
    Property ValidationRule() As String

    ''' <summary>
    ''' Returns or sets a value that is displayed when the setting of the ValidationRule property is violated.
    ''' </summary>
    Property ValidationText() As String

    ''' <summary>
    ''' Returns or sets the value of a Field object, or default value of a Parameter or Property object.
    ''' </summary>
    Property Value() As String

    ''' <summary>
    ''' Returns the value of a Field object as an object.
    ''' </summary>
    <XmlIgnore()> Property ValueAsObject As Object

    ''' <summary>
    ''' Returns the value of a Field object as a int.
    ''' </summary>
    <XmlIgnore()> Property ValueAsInt32 As Int32

End Interface
End Namespace
