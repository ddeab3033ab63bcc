' Declares the COM-facing relation contract between Table and ForeignTable, an IDispatch
' counterpart of IDAO.IRelation without its change-notification delegates.
Imports System.Xml.Serialization
Imports dalnoNex.IDAO


Namespace DaoShim
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("relation")> _
       Public Interface IDRelation

    Property Attributes() As Integer

    ''' <summary>
    ''' An omitted type defaults to dbTypeNotSet and an omitted size to -1, as in the other shim
    ''' CreateField methods.
    ''' </summary>
    Function CreateField(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As Constants.DataTypeEnum = Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvlSize As Integer = -1) As IDField

    Property Fields() As IDFields

    Property ForeignTable() As String

    Property Name() As String

    Property Properties() As IDProperties

    Property Table() As String

End Interface
End Namespace
