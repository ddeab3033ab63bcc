' Declares the COM-facing stored-query contract, an IDispatch counterpart of IDAO.IQuerydef that
' has no ToXml and, unlike its sibling shim interfaces, no XmlRoot.
Imports dalnoNex.IDAO
Imports dalnoNex.DAL


Namespace DaoShim
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
       Public Interface IDQuerydef

    Sub Close()

    Property Connect() As String

    ''' <summary>
    ''' An omitted name or value defaults to an empty string here, not to Nothing as in the other
    ''' shim CreateProperty methods.
    ''' </summary>
    Function CreateProperty(Optional ByVal pvsName As String = "", _
    Optional ByVal pveType As Constants.DataTypeEnum = Constants.DataTypeEnum.dbTypeNotSet, _
    Optional ByVal pvsValue As String = "", _
    Optional ByVal pvbDDL As Boolean = False) As IDProperty

    ReadOnly Property DateCreated() As Date
    Sub Execute(ByVal pvsSource As String, ByVal pveOptions As Object)

    Property Fields() As IDFields

    ReadOnly Property LastUpdated() As Date
    Property Name() As String

    ''' <summary>
    ''' All four arguments are required, and the type and both option arguments are untyped Object.
    ''' </summary>
    Function OpenRecordset(ByVal pvsSource As String, ByVal pveType As Object, ByVal pveOptions As Object, ByVal pveLockEdits As Object) As IDRecordset

    Property Properties() As IDProperties

    Property SQL() As String
    ReadOnly Property Type() As Constants.DataTypeEnum

    ReadOnly Property Updatable() As Boolean
End Interface
End Namespace
