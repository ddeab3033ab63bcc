' Keeps a table's indexes in a VBA.Collection keyed by index name and exposes it through
' IDAO.IIndexes. Unlike the field collection, Append stores the caller's IIndex object itself.
' Exists and the enumerator's Current, however, treat every item as an OleIndex, so those members
' work only when OleIndex objects are appended. Item, Delete and Exists find entries by name or by
' zero-based position, and GetEnumerator hands the live collection to an OleIndexesEnumerator.
' Failures are rethrown as a plain Exception carrying the member's name.
Imports dalnoNex.IDAO.IDAO_Constants
Imports VBA


Namespace DBM.Ole
''' <summary>
''' Collection of OleIndex objects
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class OleIndexes
    Implements IDAO.IIndexes
    Implements IEnumerable


    Friend Event Index_Append As IDAO.IIndexes.Index_AppendEventHandler
    Friend Event Index_Delete As IDAO.IIndexes.Index_DeleteEventHandler
    Friend Event Index_Rename As IDAO.IIndexes.Index_RenameEventHandler
    Friend Event Index_Field_Append As IDAO.IIndexes.Index_Field_AppendEventHandler
    Friend Event Index_Field_Delete As IDAO.IIndexes.Index_Field_DeleteEventHandler
    Friend Event Index_Field_Rename As IDAO.IIndexes.Index_Field_RenameEventHandler


    '_____ Interface _____
    Public Sub Append(ByVal pvoIndex As IDAO.IIndex) Implements IDAO.IIndexes.Append
        Try
            ' The key is the index's Name at the moment of appending, so renaming the index later
            ' does not change its key. Keys ignore case, so 'PK' and 'pk' collide and the error
            ' surfaces from the catch below.
            mcolItems.Add(pvoIndex, pvoIndex.Name)
        Catch oError As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
        End Try
    End Sub
    Public ReadOnly Property Count() As Integer Implements IDAO.IIndexes.Count
        Get
            Try
                Return mcolItems.Count
            Catch oError As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
            End Try
        End Get
    End Property
    Public Sub Delete(ByVal pvsName As String) Implements IDAO.IIndexes.Delete
        Try
            ' An unknown name raises a Collection error, which is rethrown with this method's
            ' name.
            mcolItems.Remove(pvsName)
        Catch oError As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
        End Try
    End Sub
    Public Function Exists(ByVal pvsIndexName As String) As Boolean Implements IDAO.IIndexes.Exists
        Dim loIndex As OleIndex

        Try
            ' The loop casts each item to OleIndex, and the name test ignores case to match how
            ' the Collection's keys compare.
            For Each loIndex In mcolItems
                If String.Equals(loIndex.Name, pvsIndexName, StringComparison.OrdinalIgnoreCase) Then Return True
            Next loIndex
        Catch oError As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
        End Try
        Return False
    End Function
    Public ReadOnly Property Item(ByVal pvoIndex As Object) As IDAO.IIndex Implements dalnoNex.IDAO.IIndexes.Item
        Get
            Try
                ' A string goes straight to the keyed lookup, while a Short or Integer is
                ' zero-based and shifted to the one-based position, so Item(1) returns the second
                ' index.
                If TypeOf pvoIndex Is String Then
                    Return mcolItems.Item(CType(pvoIndex, String))
                ElseIf TypeOf pvoIndex Is Short Or TypeOf pvoIndex Is Integer Then
                    Return mcolItems.Item(CInt(pvoIndex) + 1)
                End If
            Catch oError As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
            End Try
            ' Any other index type, such as Long, falls through to Nothing.
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Does nothing, because the collection changes only through Append and Delete.
    ''' </summary>
    Public Sub Refresh() Implements IDAO.IIndexes.Refresh
    End Sub

    '_____ Interface support _____
    Public Function GetEnumerator() As IEnumerator Implements IDAO.IIndexes.GetEnumerator
        Try
            Return New OleIndexesEnumerator(mcolItems)
        Catch oError As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
        End Try
    End Function
    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Public Sub New()
        Dim cf As New VBACollectionFactory.CollectionFactory

        mcolItems = cf.NewVBACollection
    End Sub

    Private mcolItems As VBA.Collection
End Class

''' <summary>
''' Enumerates OleIndexes
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class OleIndexesEnumerator
    Implements IEnumerator, IDisposable


    '_____ IEnumerator _____
    Public Sub New(ByVal poIndexesCollection As VBA.Collection)
        ' Keeps the caller's collection reference, so the walk reflects later appends and deletes.
        mcolItems = poIndexesCollection
    End Sub
    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                Return CType(mcolItems.Item(_Position + 1), OleIndex)
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Get
    End Property
    Public Sub Dispose() Implements IDisposable.Dispose
        ' After the reference is dropped, any later MoveNext or Current fails and is rethrown as
        ' an Exception. GC.Collect then forces a full collection on every Dispose, and For Each
        ' calls Dispose at the end of each loop.
        mcolItems = Nothing
        System.GC.Collect()
    End Sub
    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Try
            _Position += 1
            ' With three items, the calls return True three times as _Position goes from 0 to 2,
            ' then False at 3.
            Return (_Position < mcolItems.Count)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        Try
            _Position = -1
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    '_____ Fields _____
    Private _Position As Integer = -1
    Private mcolItems As VBA.Collection
End Class
End Namespace
