Imports System.Xml.Serialization


Namespace DaoShim
''' <summary>
''' Schema of databases in a collection
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("databases")> _
Public Interface IDDatabases
    ''' <summary>
    ''' Adds a database to the collection
    ''' </summary>
    Sub Add(ByVal poDatabase As IDDatabase)

    ''' <summary>
    ''' Returns the number of databases defined in the collection
    ''' </summary>
    ReadOnly Property Count() As Integer

    ''' <summary>
    ''' Check whether a database exists in the collection.
    ''' </summary>
    Function Exists(ByVal psDatabaseName As String) As Boolean

    ''' <summary>
    ''' Get the enumeration object for this collection
    ''' </summary>
    Function GetEnumerator() As IEnumerator

    ''' <summary>
    ''' Get a database by indexing into the collection
    ''' </summary>
    ReadOnly Property Item(ByVal poIndex As Object) As IDDatabase
End Interface
End Namespace
