' Declares the internal query parameter contract: a name, a direction, a DAL data type and an
' Object value, with ToXml giving an XmlDocument form.
Imports System.Xml
Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' A parameter of a query
''' </summary>
<XmlRoot("parameter")> Public Interface IParameter

    Property Direction() As IDAO_Constants.ParameterDirectionEnum

    Property Name() As String

    Function ToXml() As XmlDocument

    Property Type() As dalnoNex.DAL.Constants.DataTypeEnum

    Property Value() As Object

End Interface
End Namespace
