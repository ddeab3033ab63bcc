' Declares the internal stored-query contract: settable SQL, Fields and Properties, Execute and
' OpenRecordset to run the query, and ToXml for an XmlDocument form.
Imports System.Xml


Namespace IDAO
''' <summary>
''' Definition of a stored query
''' </summary>
Public Interface IQuerydef

    Sub Close()

    Property Connect() As String

    Function CreateProperty(Optional ByVal pvsName As String = "", _
    Optional ByVal pveType As IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, _
    Optional ByVal pvoValue As Object = "", _
    Optional ByVal pvbDDL As Boolean = False) As IProperty

    ReadOnly Property DateCreated() As Date

    Sub Execute(ByVal pvsSource As String, ByVal pveOptions As Object)

    Property Fields() As IFields

    ReadOnly Property LastUpdated() As Date

    Property Name() As String

    ''' <summary>
    ''' All four arguments are required, and three of them are untyped Object.
    ''' </summary>
    Function OpenRecordset(ByVal pvsSource As String, ByVal pveType As Object, ByVal pveOptions As Object, ByVal pveLockEdits As Object) As IRecordset

    Property Properties() As IProperties

    Property SQL() As String

    Function ToXml() As XmlDocument

    ReadOnly Property Type() As dalnoNex.DAL.Constants.DataTypeEnum

    ReadOnly Property Updatable() As Boolean
End Interface
End Namespace
