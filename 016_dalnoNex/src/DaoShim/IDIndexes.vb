Imports System.Xml.Serialization
Imports dalnoNex.IDAO


Namespace DaoShim
''' <summary>
''' Collection of Index objects
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("indexes")> _
       Public Interface IDIndexes
    ''' <summary>
    ''' Create an index
    ''' </summary>
    Sub Append(ByVal pvoIndex As IDIndex)

    ''' <summary>
    ''' the number of members of a collection.
    ''' </summary>
    ReadOnly Property Count() As Integer

    ''' <summary>
    ''' Remove an Index
    ''' </summary>
    ''' <param name="Name">Name of Index</param>
    Sub Delete(ByVal Name As String)

    ''' <summary>
    ''' Returns a value indicating whether a specific index exists.
    ''' </summary>
    ''' <param name="IndexName">Name of Index</param>
    Function Exists(ByVal IndexName As String) As Boolean

    ''' <summary>
    ''' Interlink into the members
    ''' </summary>
    Function GetEnumerator() As IEnumerator

    ''' <summary>
    ''' Return an indexed member of a collection.
    ''' </summary>
    ''' <returns>Requested index</returns>
    ReadOnly Property Item(ByVal pvoIndex As Object) As IDIndex

    ''' <summary>
    ''' Updates the Indexes collection to reflect any new or deleted Index objects.
    ''' </summary>
    Sub Refresh()

End Interface
End Namespace
