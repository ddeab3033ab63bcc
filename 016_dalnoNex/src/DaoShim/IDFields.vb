Imports System.Xml.Serialization


Namespace DaoShim
''' <summary>
''' Collection of Field objects
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("fields")> _
       Public Interface IDFields
    ''' <summary>
    ''' Append a new field or parameter.
    ''' </summary>
    Sub Append(ByVal pvoField As IDField)

    ''' <summary>
    ''' the number of Field objects.
    ''' </summary>
    ReadOnly Property Count() As Integer

    ''' <summary>
    ''' Delete a Field object.
    ''' </summary>
    ''' <param name="pvsName">Name of the field</param>
    Sub Delete(ByVal pvsName As String)

    ''' <summary>
    ''' Returns a value indicating whether a member of a collection exists.
    ''' </summary>
    ''' <returns>Boolean indicating existence</returns>
    ReadOnly Property Exists(ByVal pvsFieldName As String) As Boolean

    ''' <summary>
    ''' Enumerate through the members of the collection
    ''' </summary>
    Function GetEnumerator() As IEnumerator

    ''' <summary>
    ''' Return an indexed member of a collection.
    ''' </summary>
    ReadOnly Property Item(ByVal pvoIndex As Object) As IDField

    ''' <summary>
    ''' Return the collection
    ''' </summary>
    Property Items() As VBA.Collection

    ''' <summary>
    ''' Updates the Fields collection to reflect fields for any new or deleted Field objects. For multiuser applications, use the Refresh method to get the latest list of fields.
    ''' </summary>
    Sub Refresh()

End Interface
End Namespace
