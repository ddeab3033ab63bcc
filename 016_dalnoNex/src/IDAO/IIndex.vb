' Declares the internal index contract: a named set of fields with Primary, Unique, Clustered,
' IgnoreNulls and Required flags, plus CreateField for building fields. Each delegate passes the
' index name first, so one handler can tell which index changed; IIndexes repeats the field and
' rename signatures.
Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' Defines a key of a table or query
''' </summary>
<XmlRoot("index")> Public Interface IIndex

    Delegate Sub Index_Field_AppendEventHandler(ByVal pvsIndexName As String, ByVal pvoField As IField)
    Delegate Sub Index_Field_DeleteEventHandler(ByVal pvsIndexName As String, ByVal pvsFieldName As String)
    Delegate Sub Index_Field_RenameEventHandler(ByVal pvsIndexName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
    Delegate Sub Index_RenameEventHandler(ByVal pvsOldIndexName As String, ByVal pvsNewIndexName As String)

    Property Clustered() As Boolean

    Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1) As IField

    ReadOnly Property DistinctCount() As Integer

    Property Fields() As IFields

    ''' <summary>
    ''' Foreign is read-only, while Primary and Unique can be set.
    ''' </summary>
    ReadOnly Property Foreign() As Boolean

    Property IgnoreNulls() As Boolean

    Property Name() As String

    Property Primary() As Boolean

    Property Properties() As IProperties

    Property Required() As Boolean

    Property Unique() As Boolean

End Interface
End Namespace
