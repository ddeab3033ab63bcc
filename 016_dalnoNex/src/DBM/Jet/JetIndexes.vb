' Presents a belleLia8d.DIndexes collection as an IDAO.IIndexes and lets callers enumerate it.
' JetIndexes forwards Append, Count, Delete, Item and Refresh to the wrapped collection. It
' unwraps JetIndex arguments through their Friend _Index field and wraps each returned DIndex in a
' new JetIndex. GetEnumerator passes the same collection to JetIndexesEnumerator, which walks it
' by position. The collection class rethrows failures as plain Exceptions prefixed with the member
' name, while the enumerator lets them propagate unchanged.
Option Explicit

Imports System
Imports belleLia8d
Imports System.Runtime.InteropServices
Imports System.Collections
Imports dalnoNex.IDAO

Namespace DBM.Jet
    <ClassInterfaceAttribute(ClassInterfaceType.AutoDual)> _
    Class JetIndexes
        Implements dalnoNex.IDAO.IIndexes
        ''' <summary>
        ''' Nothing after the parameterless constructor; members then fail inside their Try and
        ''' report with their own prefix.
        ''' </summary>
        Private _Indexes As belleLia8d.DIndexes

        Public Sub New()
            _Indexes = Nothing
        End Sub
        Public Sub New(ByVal pIndexes As belleLia8d.DIndexes)
            Me.New()
            Try
                _Indexes = pIndexes
            Catch ex As Exception
                Throw New Exception("Error in New(indexes) : " & ex.Message)
            End Try
        End Sub


        Friend Event Index_Append As IDAO.IIndexes.Index_AppendEventHandler
        ''' <summary>
        ''' Only JetIndex instances are accepted, because the underlying DIndex is read from their
        ''' _Index field. Another IIndex implementation fails the cast and is reported as an "Error
        ''' in Append(index): " exception.
        ''' </summary>
        Public Sub Append(ByVal pvoIndex As IDAO.IIndex) Implements IDAO.IIndexes.Append
            Try
                _Indexes.Append(CType(pvoIndex, JetIndex)._Index)
            Catch ex As Exception
                Throw New Exception("Error in Append(index): " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Count() As Integer Implements IDAO.IIndexes.Count
            Get
                Try
                    Return _Indexes.Count
                Catch ex As Exception
                    Throw New Exception("Error in Count() get: " & ex.Message)
                End Try
            End Get
        End Property

        Friend Event Index_Delete As IDAO.IIndexes.Index_DeleteEventHandler
        Public Sub Delete(ByVal pvsName As String) Implements IDAO.IIndexes.Delete
            Try
                _Indexes.Delete(pvsName)
            Catch ex As Exception
                Throw New Exception("Error in Delete(): " & ex.Message)
            End Try
        End Sub

        Public Function Exists(ByVal pvsIndexName As String) As Boolean Implements IDAO.IIndexes.Exists
            Throw New NotImplementedException("Exists()")
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IDAO.IIndexes.GetEnumerator
            Try
                GetEnumerator = New JetIndexesEnumerator(_Indexes)
            Catch ex As Exception
                Throw New Exception("Error in GetEnumerator(): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The index object goes unchanged to the wrapped collection's default member, and every
        ''' get returns a new JetIndex around the result.
        ''' </summary>
        Public ReadOnly Property Item(ByVal pvoIndex As Object) As IDAO.IIndex Implements dalnoNex.IDAO.IIndexes.Item
            Get
                Dim pIndex As DIndex
                Dim pJetIndex As JetIndex

                Try
                    pIndex = _Indexes(pvoIndex)
                    pJetIndex = New JetIndex(pIndex)
                    Item = pJetIndex
                Catch ex As Exception
                    Throw New Exception("Error in Item() get: " & ex.Message)
                End Try
            End Get
        End Property

        Friend Event Index_Rename As IDAO.IIndexes.Index_RenameEventHandler

        Friend Event Index_Field_Append As IDAO.IIndexes.Index_Field_AppendEventHandler
        Friend Event Index_Field_Delete As IDAO.IIndexes.Index_Field_DeleteEventHandler
        Friend Event Index_Field_Rename As IDAO.IIndexes.Index_Field_RenameEventHandler

        Public Sub Refresh() Implements IDAO.IIndexes.Refresh
            Try
                _Indexes.Refresh()
            Catch ex As Exception
                Throw New Exception("Error in Refresh(): " & ex.Message)
            End Try
        End Sub


    End Class

    ''' <summary>
    ''' Position-based cursor over a DIndexes collection. It has no Try blocks, so errors from the
    ''' collection reach the caller exactly as thrown.
    ''' </summary>
    <ClassInterfaceAttribute(ClassInterfaceType.AutoDual)> _
    Class JetIndexesEnumerator
        Implements System.Collections.IEnumerator, System.IDisposable
        ''' <summary>
        ''' -1 means before the first item, so Current is only meaningful after a MoveNext that
        ''' returned True.
        ''' </summary>
        Private _Position As Integer = -1
        Private _Items As DIndexes

        Public Sub New(ByVal poIndexes As belleLia8d.DIndexes)
            _Items = poIndexes
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Finalize()
        End Sub
        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                Dim pIndex As DIndex
                Dim pJetIndex As JetIndex

                ' Uses the cursor position directly as the Item index.
                pIndex = _Items.Item(_Position)
                pJetIndex = New JetIndex(pIndex)
                Current = pJetIndex

            End Get
        End Property
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Increments, then tests against the live Count. With 2 indexes it returns True at
            ' positions 0 and 1 and False at 2, and an empty collection returns False on the first
            ' call.
            _Position = _Position + 1
            MoveNext = (_Position < _Items.Count)
        End Function
        Public Sub Reset() Implements IEnumerator.Reset
            _Position = -1
        End Sub
    End Class
End Namespace
