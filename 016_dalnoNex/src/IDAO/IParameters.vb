' Declares the internal parameter collection, with Item overloaded by String name and by Integer
' position, and ToXml for the whole set; it has no Append or Delete.
Imports System.Xml
Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' Collection of Parameter objects
''' </summary>
<XmlRoot("parameters")> Public Interface IParameters

    ReadOnly Property Count() As Integer

    ReadOnly Property Item(ByVal pvsIndex As String) As IParameter

    ReadOnly Property Item(ByVal pviIndex As Integer) As IParameter

    Function GetEnumerator() As IEnumerator

    Sub Refresh()

    Function ToXml() As XmlDocument

End Interface
End Namespace
