' Walks a VBA collection for For Each over NetRelations, turning the zero-based position that
' IEnumerator works with into the collection's 1-based indexes. _Position is its only state and
' starts before the first item.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Namespace DBM.Net
<ClassInterface(ClassInterfaceType.AutoDual)> Friend Class NetRelationsEnumerator
    Implements System.Collections.IEnumerator, IDisposable

    ''' <summary>
    ''' -1 marks the spot before the first item, so the first MoveNext lands on 0.
    ''' </summary>
    Private _Position As Integer = -1
    'local variable to hold collection
    Private _Items As VBA.Collection

    Public Sub Dispose() Implements IDisposable.Dispose
        Finalize()
    End Sub

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                ' Position 0 maps to item 1; reading before the first MoveNext or after MoveNext
                ' has returned False asks for an index outside 1 to Count and fails.
                Return CType(_Items.Item(_Position + 1), dalnoNex.IDAO.IRelation)
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Try
            ' With two relations: MoveNext gives 0 < 2 True, then 1 < 2 True, then 2 < 2 False,
            ' which ends the loop.
            _Position = _Position + 1
            Return _Position < _Items.Count()
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        Try
            _Position = -1
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    Public Sub New()
        Dim loVBACollectionFactory As New VBACollectionFactory.CollectionFactory
        _Items = loVBACollectionFactory.NewVBACollection
    End Sub

    Public Sub New(ByVal pvoCollection As VBA.Collection)
        ' Count is re-read on each MoveNext, so the items seen follow the collection as it stands
        ' at each call.
        _Items = pvoCollection
    End Sub

End Class
End Namespace
