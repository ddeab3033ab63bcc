Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' Collection of Index objects
''' </summary>
<XmlRoot("indexes")> Public Interface IIndexes

    ''' <summary>
    ''' Append passes the index object, but delete passes only its name. The field and rename
    ''' delegates repeat those of IIndex.
    ''' </summary>
    Delegate Sub Index_AppendEventHandler(ByVal pvoIndex As IIndex)
    Delegate Sub Index_DeleteEventHandler(ByVal pvsIndexName As String)
    Delegate Sub Index_Field_AppendEventHandler(ByVal pvsIndexName As String, ByVal pvoField As IField)
    Delegate Sub Index_Field_DeleteEventHandler(ByVal pvsIndexName As String, ByVal pvsFieldName As String)
    Delegate Sub Index_Field_RenameEventHandler(ByVal pvsIndexName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
    Delegate Sub Index_RenameEventHandler(ByVal pvsOldIndexName As String, ByVal pvsNewIndexName As String)

    ''' <summary>
    ''' Members are reached by name or 0-based position through the default Item, or by enumeration.
    ''' </summary>
    Sub Append(ByVal pvoIndex As IIndex)

    ReadOnly Property Count() As Integer

    Default ReadOnly Property Item(ByVal pvoIndex As Object) As IIndex

    Sub Delete(ByVal pvsName As String)

    Function Exists(ByVal pvsIndexName As String) As Boolean

    Function GetEnumerator() As IEnumerator

    Sub Refresh()

End Interface
End Namespace
