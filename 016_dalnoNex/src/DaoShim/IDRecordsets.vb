' Declares the COM-facing collection of recordsets; it has no Delete or Refresh, and Append takes
' the recordset ByVal where IDAO.IRecordsets.Append takes it ByRef.
Imports System.Xml.Serialization


Namespace DaoShim
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("recordsets")> _
       Public Interface IDRecordsets

    Sub Append(ByVal pvoRecordset As IDRecordset)
    ReadOnly Property Count() As Integer
    Function Exists(ByVal pvsName As String) As Boolean
    Function GetEnumerator() As IEnumerator
    ReadOnly Property Item(ByVal pvoIndex As Object) As IDRecordset
End Interface
End Namespace
