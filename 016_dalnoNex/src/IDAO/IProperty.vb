Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' A user-defined or built-in property of an object
''' </summary>
<XmlRoot("property")> Public Interface IProperty

    ReadOnly Property Inherited() As Boolean

    Property Name() As String

    Property Type() As IDAO_Constants.DataTypeEnum

    ''' <summary>
    ''' Value is an Object here, whereas IDProperty exposes it as a String.
    ''' </summary>
    Property Value() As Object

End Interface
End Namespace
