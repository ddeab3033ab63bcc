' Keeps an in-memory list of open databases, keyed by name, and drops each one automatically when
' it raises its close event. Add subscribes to the database's Database_Close event before storing
' it. The handler calls Delete, which unsubscribes and removes the entry, so the subscription and
' the list entry are created and removed together. Lookups use the VB Collection, which numbers
' items from 1 and matches keys regardless of letter case. NetDatabaseEnumerator walks that same
' live collection, and most members rewrap failures with the failing method's name as a prefix.
Option Explicit On

Imports System.Reflection

Namespace DBM.Net
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class NetDatabases
    Implements IDAO.IDatabases
    Implements System.Collections.IEnumerable

    Private WithEvents _Items As Collection = New Collection

    Public Sub Add(ByVal pvoDatabase As IDAO.IDatabase) _
                Implements IDAO.IDatabases.Add
        Try
            ' The cast accepts only a NetDatabase; any other IDatabase fails here and is reported
            ' as an Add error. Subscribing first lets the entry remove itself later when that
            ' database closes.
            AddHandler CType(pvoDatabase, NetDatabase).Database_Close, AddressOf ehDatabase_Close
            ' The database name is the key, so a second database whose name differs only in letter
            ' case still makes Collection.Add throw.
            _Items.Add(pvoDatabase, pvoDatabase.Name)
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The name passed by the close event must equal the key used in Add, or Delete throws and the
    ''' closed database stays listed.
    ''' </summary>
    Private Sub ehDatabase_Close(ByVal pvsDatabaseName As String)
        Try
            Delete(pvsDatabaseName)
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Raised from ehDatabase_Close (a client action)
    ''' </summary>
    Friend Sub Delete(ByVal pvsDatabaseName As String)
        Try
            ' An unknown name throws here, before any handler is detached, and the error surfaces
            ' with Delete's name.
            Dim loDatabase As NetDatabase = _Items.Item(pvsDatabaseName)
            RemoveHandler loDatabase.Database_Close, AddressOf ehDatabase_Close
            _Items.Remove(pvsDatabaseName)
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    Public ReadOnly Property Count() As Integer Implements IDAO.IDatabases.Count
        Get
            Return (_Items.Count)
        End Get
    End Property

    Public Function Exists(ByVal pvsDatabaseName As String) As Boolean Implements IDAO.IDatabases.Exists
        Try
            ' Upper-casing both sides before the linear scan makes "Sales" and "SALES" count as
            ' the same database.
            Dim lsDatabaseName As String = pvsDatabaseName.ToUpper
            For Each loNetDatabase As NetDatabase In _Items
                If loNetDatabase.Name.ToUpper = lsDatabaseName Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IDAO.IDatabases.GetEnumerator, IEnumerable.GetEnumerator
        Try
            ' The enumerator reads the live collection, so a database closed during a For Each
            ' shifts the positions it visits.
            Return (New NetDatabaseEnumerator(_Items))
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Function

    Public ReadOnly Property Item(ByVal pviIndex As Integer) As IDAO.IDatabase
        Get
            Try
                ' Positions start at 1: with three databases, 1 to 3 are valid and 0 or 4 throw;
                ' the error prefix here is the getter's name, get_Item.
                Return (_Items.Item(pviIndex))
            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Get
    End Property

    Public ReadOnly Property Item(ByVal pvsIndex As String) As IDAO.IDatabase
        Get
            Try
                ' Looks up by database name, ignoring letter case; an unknown name throws.
                Return (_Items.Item(pvsIndex))
            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Get
    End Property


End Class

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class NetDatabaseEnumerator
    Implements System.Collections.IEnumerator
    Implements System.IDisposable

    ''' <summary>
    ''' Position 0 sits just before the first 1-based item, so the first MoveNext lands on item 1.
    ''' </summary>
    Private _Position As Integer = 0
    Private _Items As Collection

    Public Sub New(ByVal pvoDatabases As Collection)
        _Items = pvoDatabases
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' After Dispose the enumerator holds no collection, and any later MoveNext or Current call
        ' throws.
        _Items = Nothing
    End Sub

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                ' Reads whatever item sits at the current position now, so it reflects removals
                ' made since the last MoveNext.
                Current = CType(_Items.Item(_Position), IDAO.IDatabase)
            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Try
            _Position += 1
            ' With two databases, MoveNext moves to 1 and 2 returning True, then to 3 returning
            ' False.
            Return (_Position <= _Items.Count)
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        Try
            ' Going back to 0 restarts the walk, so the next MoveNext returns item 1 again.
            _Position = 0
        Catch ex As Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
