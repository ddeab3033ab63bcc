' Enumerates the items of a VBA collection for For Each and returns each one as IDAO.ITabledef.
' The collection is either made empty through the collection factory or passed in by the caller.
' _Position starts at -1, MoveNext must be called before the first Current, and Reset starts over.
Option Explicit On

Namespace DBM.Net
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class NetTabledefEnumerator
    Implements System.Collections.IEnumerator
    Implements System.IDisposable

    ' local variable(s) to hold property value(s)
    Private _Position As Integer = -1
    ''' <summary>
    ''' The VBA collection's indexes start at 1 and the position starts at 0, which is why Current
    ''' adds one.
    ''' </summary>
    Private _Items As VBA.Collection

    Public Sub New()
        MyBase.New()
        Dim objVBACollectionFac As VBACollectionFactory.CollectionFactory = New VBACollectionFactory.CollectionFactoryClass
        ' The collection comes from a COM factory object rather than being made with New.
        _Items = CType(objVBACollectionFac, VBACollectionFactory._CollectionFactory).NewVBACollection
    End Sub

    Public Sub New(ByVal pvoVBACollection As VBA.Collection)
        Me.New()
        ' Me.New first builds an empty factory collection, and this line then replaces it with the
        ' caller's collection.
        _Items = pvoVBACollection
    End Sub

#Region "IDisposable"
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        If _Items IsNot Nothing Then
            _Items = Nothing
        End If
        ' Only the reference is released; the collection itself is not emptied.
        System.GC.Collect()
    End Sub
#End Region


    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                ' A VBA collection starts at 1, so position 0 reads item 1. If an item is not an
                ' ITabledef, the cast fails and is rethrown as a wrapped error.
                Current = CType(_Items.Item(_Position + 1), IDAO.ITabledef)
            Catch ex As System.Exception
                Throw (New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message))
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Try
            _Position += 1
            ' With two items, the calls give positions 0 and 1 and return True, then position 2
            ' returns False.
            Return _Position < _Items.Count
        Catch ex As System.Exception
            Throw (New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message))
        End Try
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        Try
            _Position = -1
        Catch ex As System.Exception
            Throw (New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message))
        End Try
    End Sub

End Class
End Namespace
