' Declares the internal field collection with a default Item indexer, so callers can write
' fields(key), and a read/write Items property typed as VBA.Collection. Its delegates give the
' signatures for field append, delete and rename and for property changes on a field; unlike
' IDFields, it has no Exists member.
Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' Collection of Field objects
''' </summary>
<XmlRoot("fields")> Public Interface IFields

    Delegate Sub Field_AppendEventHandler(ByVal pvoField As IField)
    Delegate Sub Field_DeleteEventHandler(ByVal pvsName As String)
    Delegate Sub Field_Property_AppendEventHandler(ByVal pvsFieldName As String, ByVal pvoProperty As IProperty)
    Delegate Sub Field_Property_DeleteEventHandler(ByVal pvsFieldName As String, ByVal pvsPropertyName As String)
    Delegate Sub Field_RenameEventHandler(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)

    Sub Append(ByVal pvoField As IField)

    ReadOnly Property Count() As Integer

    Sub Delete(ByVal pvsName As String)

    Function GetEnumerator() As IEnumerator

    Default ReadOnly Property Item(ByVal pvoIndex As Object) As IField

    Property Items() As VBA.Collection

    Sub Refresh()

End Interface
End Namespace
