Imports System.Xml.Serialization
Imports dalnoNex.IDAO
Imports dalnoNex.DAL


Namespace DaoShim
''' <summary>
''' Value is a String here, so COM clients of this interface get and set property values as text.
''' IProperty holds the same value as an Object.
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("property")> Public Interface IDProperty
    ''' <summary>
    ''' Returns or sets the name of a Field object, Property object, or Relation object.
    ''' </summary>
    Property Name() As String

    ''' <summary>
    ''' Returns or sets the data type of a Field object, the Type property is read-only when the Field object is associated with a Field collection.
    ''' </summary>
    Property Type() As Constants.DataTypeEnum

    ''' <summary>
    ''' Returns or sets the value of a Field object, or default value of a Parameter or Property object.
    ''' </summary>
    Property Value() As String

    ''' <summary>
    ''' Indicates whether a Property has been inherited from or appended to an object.
    ''' </summary>
    ReadOnly Property Inherited() As Boolean

End Interface
End Namespace
