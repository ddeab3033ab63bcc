Imports System.Xml.Serialization


Namespace DaoShim
''' <summary>
''' Catalog of TableDef objects
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("tabledefs")> _
Public Interface IDTabledefs
    ''' <summary>
    ''' Appends a TableDef object to the TableDefs collection.
    ''' </summary>
    Sub Append(ByVal proTableDef As IDTabledef)

    ''' <summary>
    ''' Return the number of TableDefs in the collection
    ''' </summary>
    ReadOnly Property Count() As Integer

    ''' <summary>
    ''' Deletes a TableDef object in the TableDefs collection.
    ''' </summary>
    Sub Delete(ByVal pvsName As String)

    ''' <summary>
    ''' Returns a value indicating whether a member of a collection exists.
    ''' </summary>
    Function Exists(ByVal pvsTableDefName As String) As Boolean

    ''' <summary>
    ''' Get the enumerator
    ''' </summary>
    Function GetEnumerator() As IEnumerator

    ''' <summary>
    ''' Return an indexed member of a collection.
    ''' </summary>
    ReadOnly Property Item(ByVal pvoIndex As Object) As IDTabledef

    ''' <summary>
    ''' Updates the TableDefs collection to reflect that a TableDef object has been changed.
    ''' </summary>
    Sub Refresh()

End Interface
End Namespace
