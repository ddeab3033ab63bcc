' Declares the internal relation contract between Table and ForeignTable, with its own Fields and
' Properties and CreateField for building fields. Its four delegates each pass the relation name
' first, giving the signatures for field append, delete and rename and for renaming the relation;
' IRelations repeats them.
Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' Relation between two tables
''' </summary>
<XmlRoot("relation")> Public Interface IRelation

    Delegate Sub Relation_Field_AppendEventHandler(ByVal pvsRelationName As String, ByVal pvoField As IField)
    Delegate Sub Relation_Field_DeleteEventHandler(ByVal pvsRelationName As String, ByVal pvsFieldName As String)
    Delegate Sub Relation_Field_RenameEventHandler(ByVal pvsRelationName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
    Delegate Sub Relation_RenameEventHandler(ByVal pvsOldRelationName As String, ByVal pvsNewRelationName As String)

    Property Attributes() As Integer

    ''' <summary>
    ''' An omitted size defaults to -1 and an omitted type to dbTypeNotSet.
    ''' </summary>
    Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1) As IField

    Property Fields() As IFields

    Property ForeignTable() As String

    Property Name() As String

    Property Properties() As IProperties

    Property Table() As String

End Interface
End Namespace
