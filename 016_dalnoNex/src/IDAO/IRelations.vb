' Declares the internal relation collection with a default Item indexer and Exists for lookup by
' name. Its delegates cover appending and deleting relations, plus the same field and rename
' signatures as IRelation.
Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' Collection of Relation objects
''' </summary>
<XmlRoot("relations")> Public Interface IRelations

    Delegate Sub Relation_AppendEventHandler(ByVal pvoRelation As IRelation)
    ''' <summary>
    ''' This delete handler takes a table name as well as the relation name, although Delete itself
    ''' takes only a name.
    ''' </summary>
    Delegate Sub Relation_DeleteEventHandler(ByVal pvsTablename As String, ByVal pvsRelationName As String)
    Delegate Sub Relation_Field_AppendEventHandler(ByVal pvsRelationName As String, ByVal pvoField As IField)
    Delegate Sub Relation_Field_DeleteEventHandler(ByVal pvsRelationName As String, ByVal pvsFieldName As String)
    Delegate Sub Relation_Field_RenameEventHandler(ByVal pvsRelationName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
    Delegate Sub Relation_RenameEventHandler(ByVal pvsOldRelationName As String, ByVal pvsNewRelationName As String)

    ''' <summary>
    ''' Append takes the relation ByVal here, whereas DaoShim.IDRelations.Append takes it ByRef.
    ''' </summary>
    Sub Append(ByVal pvoRelation As IRelation)

    ReadOnly Property Count() As Integer

    Default ReadOnly Property Item(ByVal pvoIndex As Object) As IRelation

    Sub Delete(ByVal pvsName As String)

    Function Exists(ByVal pvsRelationName As String) As Boolean

    Function GetEnumerator() As IEnumerator

    Sub Refresh()

End Interface
End Namespace
