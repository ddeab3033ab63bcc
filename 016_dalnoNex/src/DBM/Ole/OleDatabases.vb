' Keeps IDatabase objects in a one-based VBA.Collection created in the constructor. It offers
' adding, counting, lookup by zero-based position or by name, and For Each through
' OleDatabaseEnumerator, which works on the same collection. Most members rethrow failures as a
' plain Exception with the text "Error in <member> : <message>".
Imports System.Runtime.InteropServices
Imports dalnoNex.IDAO

Namespace DBM.Ole
<ClassInterface(ClassInterfaceType.AutoDual)> _
Friend Class OleDatabases
    Implements IDatabases
    Implements System.Collections.IEnumerable


    Private WithEvents _Items As VBA.Collection


    Public Sub Add(ByVal pvoDatabase As IDatabase) Implements IDatabases.Add
        Dim vsCallerName As String

        Try
            ' Added without a key, so duplicates are accepted and lookups by name have to scan the
            ' items.
            _Items.Add(pvoDatabase)
        Catch vpException As Exception
            vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
            Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

        End Try
    End Sub

    ''PURPOSE:  Dispense Property's for attributes of Database collection
    Public ReadOnly Property Count() As Integer Implements IDatabases.Count
        Get
            ' Not wrapped, so a failure here reaches the caller unchanged.
            Return _Items.Count
        End Get
    End Property

    Public Function Exists(ByVal pvsDatabaseName As String) As Boolean Implements IDatabases.Exists
        Dim vsCallerName As String
        Dim vpEntry As OleDatabase

        Try
            ' Linear scan in which each item is cast to OleDatabase, and the first Name match
            ' returns True. An empty collection returns False.
            For Each vpEntry In _Items
                If vpEntry.Name = pvsDatabaseName Then
                    Return True
                End If
            Next
            Return False

        Catch vpException As Exception
            vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
            Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

        End Try

    End Function


    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator, IDatabases.GetEnumerator
        Dim vsCallerName As String
        Dim OleDatabases As OleDatabaseEnumerator

        Try
            'Create a new Enumerator for this Collection
            OleDatabases = New OleDatabaseEnumerator(_Items)

            ' The enumerator is given this instance's own collection, so Add calls made while a
            ' loop runs are seen by it.
            Return OleDatabases

        Catch vpException As Exception
            vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
            Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

        End Try
    End Function

    Public ReadOnly Property Item(ByVal pviIndex As Integer) As IDatabase
        Get
            Dim vsCallerName As String

            Try
                ' Converts the zero-based index to the collection's one-based one: 0 reads the
                ' first item, while an index equal to Count fails and is rethrown wrapped.
                Return CType(_Items.Item(pviIndex + 1), IDatabase)
            Catch vpException As Exception
                vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
                Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

            End Try
        End Get

    End Property

    Public ReadOnly Property Item(ByVal pvsIndex As String) As IDatabase
        Get
            Dim vsCallerName As String
            Dim vpEntry As OleDatabase

            Try
                ' A Name match is tried first, and among duplicate names the earliest added is
                ' returned.
                For Each vpEntry In _Items
                    If vpEntry.Name = pvsIndex Then
                        Return CType(vpEntry, IDatabase)
                    End If
                Next
                ' Only reached when no name matches; the string is then used as a collection key.
                Return CType(_Items.Item(pvsIndex), IDatabase)
            Catch vpException As Exception
                vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
                Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

            End Try
        End Get

    End Property

    Public Sub New()
        MyBase.New()
        'Initialize our collection
        _Items = New VBACollectionFactory.CollectionFactoryClass().NewVBACollection
    End Sub

End Class

End Namespace
