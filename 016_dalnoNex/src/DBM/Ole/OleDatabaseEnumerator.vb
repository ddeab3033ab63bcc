' Walks a VBA.Collection of OleDatabase objects for For Each, keeping a zero-based cursor that
' Current turns into the collection's one-based index. MoveNext must run before Current, and Reset
' puts the cursor back before the first item.
Imports System.Collections
Imports System.Runtime.InteropServices
Imports dalnoNex.IDAO


Namespace DBM.Ole
<ClassInterface(ClassInterfaceType.AutoDual)> _
Friend Class OleDatabaseEnumerator
    Implements IEnumerator
    Implements IDisposable


    ''' <summary>
    ''' -1 means before the first item; the first MoveNext moves it to 0.
    ''' </summary>
    Dim _Position As Integer = -1
    Private _Items As VBA.Collection

    Public Sub Dispose() Implements IDisposable.Dispose
        _Items = Nothing
        GC.Collect()
    End Sub

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Dim vsCallerName As String

            Try
                ' Adds 1 because VBA collections are one-based; with the cursor still at -1,
                ' Item(0) fails and surfaces as a wrapped error.
                Return CType(_Items.Item(_Position + 1), OleDatabase)
            Catch vpException As Exception
                vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
                Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Dim vsCallerName As String

        Try
            _Position += 1
            ' Count is read on every call, so items added to the shared collection during a loop
            ' are still visited. With two items, successive calls return True, True, then False.
            Return (_Position < _Items.Count)

        Catch vpException As Exception
            vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
            Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

        End Try
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        Dim vsCallerName As String

        Try
            _Position = -1
        Catch vpException As Exception
            vsCallerName = System.Reflection.MethodInfo.GetCurrentMethod.Name
            Throw New Exception("Error in " & vsCallerName & " : " & vpException.Message)

        End Try
    End Sub

    Public Sub New(ByVal pvoDatabases As VBA.Collection)
        MyBase.New()
        _Items = pvoDatabases
    End Sub

End Class

End Namespace
