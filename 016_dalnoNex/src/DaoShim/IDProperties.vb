Imports System.Xml.Serialization


Namespace DaoShim
''' <summary>
''' Collection of Property objects
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("properties")> _
Public Interface IDProperties
    ''' <summary>
    ''' Create a property
    ''' </summary>
    Sub Append(ByVal pvoProperty As IDProperty)

    ''' <summary>
    ''' the number of properties.
    ''' </summary>
    ReadOnly Property Count() As Integer

    ''' <summary>
    ''' Delete a property
    ''' </summary>
    Sub Delete(ByRef Name As String)

    ''' <summary>
    ''' Returns a value indicating whether a member of a collection exists.
    ''' </summary>
    Function Exists(ByVal Name As String) As Boolean

    ''' <summary>
    ''' Get the enumerator
    ''' </summary>
    Function GetEnumerator() As IEnumerator

    ''' <summary>
    ''' Return an indexed member of a collection.
    ''' </summary>
    ReadOnly Property Item(ByVal pvoIndex As Object) As IDProperty

    ''' <summary>
    ''' Updates the Properties collection to reflect any new or deleted Property objects.
    ''' </summary>
    Sub Refresh()

End Interface
End Namespace
