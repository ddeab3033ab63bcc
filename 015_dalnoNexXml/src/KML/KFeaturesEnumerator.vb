' Walks a KFeatures collection for For Each, keeping a zero-based position over the shared
' one-based VBA collection. MoveNext advances the position and reports whether it is still inside
' the collection. Current reads the item at the position plus one.
Imports System
Imports System.Runtime.InteropServices
Imports VBA

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Friend Class KFeaturesEnumerator
    Implements IEnumerator
    Implements IDisposable

#Region "Member Variables"
    ''' <summary>
    ''' -1 means before the first item, so the first MoveNext lands on 0.
    ''' </summary>
    Private _Position As Integer = -1
    Private _Items As VBA.Collection

#End Region

#Region "Constructors and Disposal"
    Public Sub New(ByVal pvoFeatures As KFeatures)
        _Items = pvoFeatures._Items
    End Sub

    'Dispose() method is required for IDisposable interface
    Public Sub Dispose() Implements IDisposable.Dispose
        _Items = Nothing
        GC.Collect()
    End Sub
#End Region

#Region "IEnumerator Interface"

    ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Dim piCollectionIndex As Object

            Try
                ' Position 0 maps to collection item 1; reading Current before the first MoveNext
                ' asks for item 0 and raises an error.
                piCollectionIndex = _Position + 1
                Return _Items.Item(piCollectionIndex)
            Catch axException As Exception
                Throw New Exception("Error in KFeaturesEnumerator.Current(): " & axException.Message)
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Try
            _Position = _Position + 1
            ' With 3 items, positions 0, 1 and 2 return True and position 3 returns False. Count
            ' is read on every call, so the bound follows the collection's current size.
            Return (_Position < _Items.Count())
        Catch axException As Exception
            Throw New Exception("Error in KFeaturesEnumerator.MoveNext(): " & axException.Message)
        End Try
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        Try
            _Position = -1
        Catch axException As Exception
            Throw New Exception("Error in KFeaturesEnumerator.Reset(): " & axException.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
