' Declares the internal property collection with a default, Object-keyed Item indexer; the two
' delegates give the signatures for reporting appended and deleted properties.
Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' Collection of Property objects
''' </summary>
<XmlRoot("properties")> Public Interface IProperties

    Delegate Sub Property_AppendEventHandler(ByVal pvoProperty As IProperty)
    Delegate Sub Property_DeleteEventHandler(ByVal pvsPropertyName As String)

    Sub Append(ByVal pvoProperty As IProperty)

    ReadOnly Property Count() As Integer

    Default ReadOnly Property Item(ByVal pvoIndex As Object) As IProperty

    ''' <summary>
    ''' The name is passed ByRef, so an implementation may change the caller's variable.
    ''' </summary>
    Sub Delete(ByRef pvsName As String)

    Function Exists(ByVal pvsPropertyName As String) As Boolean

    Function GetEnumerator() As IEnumerator

    Sub Refresh()

End Interface
End Namespace
