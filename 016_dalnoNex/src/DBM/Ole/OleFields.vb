' Keeps a table's fields in a VBA.Collection keyed by field name and exposes it through the
' IDAO.IFields interface. Append wraps each incoming IField in a new OleField before storing it,
' and Item, Delete and Exists then find entries by that name or by a zero-based position.
' GetEnumerator passes the same collection object to an OleFieldsEnumerator, which walks it by
' position. Appends or deletes made during a walk therefore change what the walk sees. Each
' failure is rethrown as a plain Exception whose message starts with the failing member's name.
Imports dalnoNex.IDAO.IDAO_Constants
Imports VBA


Namespace DBM.Ole
''' <summary>
''' Collection of OleField objects
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class OleFields
    Implements IDAO.IFields
    Implements IEnumerable


    ''' <summary>
    ''' Setting Items swaps the backing collection outright, and enumerators already handed out keep
    ''' the collection they were given.
    ''' </summary>
    Public Property Items() As VBA.Collection Implements IDAO.IFields.Items
        Get
            Return mcolItems
        End Get
        Set(ByVal Value As VBA.Collection)
            mcolItems = Value
        End Set
    End Property
    ''' <summary>
    ''' Created by the constructor through VBACollectionFactory; keys are field names and positions
    ''' are one-based, as in any VBA.Collection.
    ''' </summary>
    Private mcolItems As VBA.Collection


    Friend Event Field_Append As IDAO.IFields.Field_AppendEventHandler
    Friend Event Field_Rename As IDAO.IFields.Field_RenameEventHandler
    Friend Event Field_Property_Append As IDAO.IFields.Field_Property_AppendEventHandler
    Friend Event Field_Property_Delete As IDAO.IFields.Field_Property_DeleteEventHandler
    Friend Event Field_Delete As IDAO.IFields.Field_DeleteEventHandler


    '_____ Interface _____
    Public Sub Append(ByVal pvoField As IDAO.IField) Implements IDAO.IFields.Append
        Dim lNewField As OleField

        Try
            ' The key is the wrapper's Name, and VBA.Collection keys ignore case, so adding a
            ' second field named 'ID' after 'Id' raises a duplicate-key error that reaches the
            ' catch below.
            lNewField = New OleField(pvoField)
            With mcolItems
                .Add(lNewField, lNewField.Name)
            End With
        Catch oError As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
        End Try
    End Sub
    Public ReadOnly Property Count() As Integer Implements IDAO.IFields.Count
        Get
            Try
                Return mcolItems.Count
            Catch oError As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
            End Try
        End Get
    End Property

    Public Sub Delete(ByVal pvsName As String) Implements IDAO.IFields.Delete
        Try
            ' Removal is by key only, and an unknown name raises a Collection error that is
            ' rethrown with this method's name.
            mcolItems.Remove(pvsName)
        Catch oError As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
        End Try
    End Sub
    Public ReadOnly Property Exists(ByVal pvsFieldName As String) As Boolean
        Get
            Dim lField As DBM.Ole.OleField

            Try
                ' The loop variable is an OleField, so every stored item must be one; the
                ' case-insensitive test matches how Collection keys compare, so 'ID' finds a field
                ' named 'Id'.
                For Each lField In Me.Items
                    If String.Equals(lField.Name, pvsFieldName, StringComparison.OrdinalIgnoreCase) Then Return True
                Next lField
            Catch oError As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
            End Try
            Return False
        End Get
    End Property
    Public ReadOnly Property Item(ByVal pvoIndex As Object) As IDAO.IField Implements IDAO.IFields.Item
        Get
            Try
                ' A string is used as the key, while a Short or Integer is treated as zero-based
                ' and shifted by one for the one-based Collection, so Item(0) returns the first
                ' field.
                If TypeOf pvoIndex Is String Then
                    Return mcolItems.Item(CType(pvoIndex, String))
                ElseIf TypeOf pvoIndex Is Short Or TypeOf pvoIndex Is Integer Then
                    Return mcolItems.Item(CInt(pvoIndex) + 1)
                End If
            Catch oError As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
            End Try
            ' Reached for any other index type, such as Long or Byte, which yields Nothing instead
            ' of raising an error.
            Return Nothing
        End Get
    End Property
    Public Sub Refresh() Implements IDAO.IFields.Refresh
        Throw New NotImplementedException(Reflection.MethodBase.GetCurrentMethod.Name)
    End Sub

    '_____ Interface support _____
    Public Function GetEnumerator() As IEnumerator Implements IDAO.IFields.GetEnumerator
        Try
            Return New OleFieldsEnumerator(mcolItems)
        Catch oError As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & oError.Message)
        End Try
    End Function
    ''' <summary>
    ''' Routes IEnumerable.GetEnumerator to the public version, so For Each and IDAO callers get the
    ''' same enumerator type.
    ''' </summary>
    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Public Sub New()
        Dim cf As New VBACollectionFactory.CollectionFactory

        mcolItems = cf.NewVBACollection
    End Sub
End Class


''' <summary>
''' Enumerates OleFields
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class OleFieldsEnumerator
    Implements IEnumerator, IDisposable


    ''' <summary>
    ''' Stores the caller's collection reference rather than a copy, and starts the walk before the
    ''' first item.
    ''' </summary>
    Public Sub New(ByVal pvoFieldsCollection As VBA.Collection)
        mcolItems = pvoFieldsCollection
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Finalize()
    End Sub
    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Try
                ' _Position is zero-based, so one is added for the one-based Collection; reading
                ' Current before the first MoveNext asks for Item(0) and fails.
                Return CType(mcolItems.Item(_Position + 1), OleField)
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Get
    End Property
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Try
            _Position += 1
            ' Count is read on each call, so with two items the calls return True, True, then
            ' False as _Position goes 0, 1, 2.
            Return (_Position < mcolItems.Count)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
    Public Sub Reset() Implements IEnumerator.Reset
        Try
            _Position = -1
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    Private _Position As Integer = -1
    Private mcolItems As VBA.Collection
End Class
End Namespace
