' Declares the internal recordset collection with a default Item indexer and no Delete; Append
' takes the recordset ByRef, so an implementation may reassign the caller's variable.
Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' Collection of Recordset objects
''' </summary>
<XmlRoot("recordsets")> Public Interface IRecordsets

    Sub Append(ByRef pvoRecordset As IRecordset)

    ReadOnly Property Count() As Integer

    Default ReadOnly Property Item(ByVal pvoIndex As Object) As IRecordset

    Function Exists(ByVal pvsName As String) As Boolean

    Function GetEnumerator() As IEnumerator

End Interface
End Namespace
