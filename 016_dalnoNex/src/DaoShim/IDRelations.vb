' Declares the COM-facing collection of relations, looked up through an Object-keyed Item or
' checked by name with Exists.
Imports System.Xml.Serialization


Namespace DaoShim
''' <summary>
''' Collection of Relation objects
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("relations")> _
       Public Interface IDRelations

    ''' <summary>
    ''' Append takes the relation ByRef, so an implementation may reassign the caller's variable.
    ''' </summary>
    Sub Append(ByRef proRelation As IDRelation)

    ReadOnly Property Count() As Integer

    Sub Delete(ByVal pvsName As String)

    Function Exists(ByVal pvsRelationName As String) As Boolean

    Function GetEnumerator() As IEnumerator

    ReadOnly Property Item(ByVal pvoIndex As Object) As IDRelation

    Sub Refresh()
End Interface
End Namespace
