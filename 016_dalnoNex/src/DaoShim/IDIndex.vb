Imports System.Xml.Serialization
Imports dalnoNex.IDAO


Namespace DaoShim
''' <summary>
''' Defines a key of a table or query
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("index")> _
       Public Interface IDIndex
    ''' <summary>
    ''' Returns or sets a value that determines whether rows are physically arranged in ascending (default) or descending order based on the indexed field or fields.
    ''' </summary>
    Property Clustered() As Boolean

    ''' <summary>
    ''' Create a field in the indexed collection
    ''' </summary>
    Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As Constants.DataTypeEnum = Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1) As IDField

    ''' <summary>
    ''' Returns number of unique index values
    ''' </summary>
    ReadOnly Property DistinctCount() As Integer

    ''' <summary>
    ''' Return the collection of fields
    ''' </summary>
    Property Fields() As IDFields

    ''' <summary>
    ''' Indicates whether an Index is a foreign key.
    ''' </summary>
    ReadOnly Property Foreign() As Boolean

    ''' <summary>
    ''' Returns or sets a value that determines whether null values in a field are included in the index.
    ''' </summary>
    Property IgnoreNulls() As Boolean

    ''' <summary>
    ''' Returns or sets the name of the Index object.
    ''' </summary>
    Property Name() As String

    ''' <summary>
    ''' Returns or sets a value that determines whether the index is the primary key.
    ''' </summary>
    Property Primary() As Boolean

    ''' <summary>
    ''' Return the collection of properties
    ''' </summary>
    Property Properties() As IDProperties

    ''' <summary>
    ''' Returns or sets a value indicating whether Null values are allowed in the Field object(s).
    ''' </summary>
    Property Required() As Boolean

    ''' <summary>
    ''' Returns or sets a value that indicates whether the index is a unique index.
    ''' </summary>
    Property Unique() As Boolean

End Interface
End Namespace
