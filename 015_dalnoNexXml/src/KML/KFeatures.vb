Imports System
Imports System.Runtime.InteropServices
Imports VBA

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KFeatures
    Implements Collections.IEnumerable

#Region "Member Variables"
    ''' <summary>
    ''' Friend so that KFeaturesEnumerator can read this same collection; its positions are
    ''' one-based.
    ''' </summary>
    Friend _Items As VBA.Collection

#End Region

#Region "Constructors"
    Public Sub New()
        Dim loFactory As New VBACollectionFactory.CollectionFactory
        _Items = loFactory.NewVBACollection()
    End Sub
#End Region

#Region "Public Procedures"

    Public Sub Add(ByVal pvoFeature As Object)
        Try
            ' Items are added without a key, so duplicate names are allowed, and the name lookups
            ' return the first match.
            _Items.Add(pvoFeature)
        Catch axException As Exception
            Throw New Exception("Error in KFeatures.Add(): " & axException.Message)
        End Try
    End Sub
#End Region

#Region "ReadOnly Properties"

    Public ReadOnly Property Count() As Integer
        Get
            Return _Items.Count
        End Get
    End Property

#End Region

#Region "Read-Write Properties"
    ''' <summary>
    ''' Compares names exactly; an item that is not a KFeature raises a cast error, which is
    ''' rethrown as an Exists error.
    ''' </summary>
    Public Overloads Function Exists(ByVal pvsName As String) As Boolean

        Try
            For Each loObject As Object In _Items
                If DirectCast(loObject, KFeature).name = pvsName Then
                    Return True
                End If
            Next
            Return False
        Catch axException As Exception
            Throw New Exception("Error in KFeatures.Exists(): " & axException.Message)
        End Try
    End Function

    Default Public Overloads ReadOnly Property Item(ByVal pviIndex As Integer) As Object
        Get
            Try
                ' Converts the zero-based index to the collection's one-based position: index 0
                ' reads item 1, and index Count reads past the end and raises an error.
                Dim pviCollectionIndex As Object = pviIndex + 1
                Return _Items.Item(pviCollectionIndex)
            Catch axException As Exception
                Throw New Exception("Error in KFeatures.Item(): " & axException.Message)
            End Try
        End Get
    End Property
    Default Public Overloads ReadOnly Property Item(ByVal pvsIndex As String) As Object
        Get
            Try
                ' Linear search returning the first item whose name matches. A miss throws, and
                ' the catch below wraps that message once more with the Item prefix.
                For Each loItem As Object In _Items
                    If DirectCast(loItem, KFeature).name = pvsIndex Then
                        Return loItem
                    End If
                Next
                Throw New Exception("Item " & pvsIndex & " not found.")
            Catch axException As Exception
                Throw New Exception("Error in KFeatures.Item(): " & axException.Message)
            End Try
        End Get
    End Property
#End Region

#Region "IEnumerable Interface Implementation"

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        'Collection uses 1 based index
        Try
            ' Each call returns a fresh enumerator positioned before the first item.
            Return New KFeaturesEnumerator(Me)
        Catch axException As Exception
            Throw New Exception("Error in KFeatures.GetEnumerator: " & axException.Message)
        End Try
    End Function

#End Region

End Class
End Namespace
