' Keeps an ordered list of index objects in a VBA Collection and exposes it through IIndexes by
' name or by zero-based position. Appends go to the end. Lookups by name scan from the first entry
' and take the first match, so duplicate names are accepted, but only the earliest is reachable by
' name or by Delete. The collection's 1-based positions are shifted by one wherever a 0-based
' index is offered, in Item and in the enumerator.
Option Explicit On
Imports VBA
Namespace DBM.Any
  <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
  Friend Class Indexes
    Implements dalnoNex.IDAO.IIndexes
    Implements System.Collections.IEnumerable
#Region "Local variables for object Properties and Methods"
#End Region
#Region "Interface methods and variables internally managed"
    ''' <summary>
    ''' Entries are added without keys, so every name lookup is a linear scan over the stored Index
    ''' objects.
    ''' </summary>
    Private _Items As VBA.Collection
#End Region
#Region "Events"
    Friend Event Index_Append As dalnoNex.IDAO.IIndexes.Index_AppendEventHandler
    Friend Event Index_Delete As dalnoNex.IDAO.IIndexes.Index_DeleteEventHandler
    Friend Event Index_Rename As dalnoNex.IDAO.IIndexes.Index_RenameEventHandler
    Friend Event Index_Field_Append As dalnoNex.IDAO.IIndexes.Index_Field_AppendEventHandler
    Friend Event Index_Field_Delete As dalnoNex.IDAO.IIndexes.Index_Field_DeleteEventHandler
    Friend Event Index_Field_Rename As dalnoNex.IDAO.IIndexes.Index_Field_RenameEventHandler
#End Region
#Region "Constructor/Destructor"
    Public Sub New()
      MyBase.New()
      ' Each instance gets its own new empty collection from the factory, so a copy made by the
      ' other constructor has a separate list.
      Dim oVBACollFact As VBACollectionFactory.CollectionFactory = New VBACollectionFactory.CollectionFactoryClass()
      _Items = oVBACollFact.NewVBACollection()
    End Sub
    Public Sub New(ByVal pvoIndexes As Indexes)
      Me.New()
      Dim i As Integer
      Try
        ' Copies through the 0-based default Item, so i = 0 reads the source's entry 1 and order
        ' is preserved; a Nothing source fails on Count and is rethrown wrapped.
        For i = 0 To pvoIndexes.Count - 1
          _Items.Add(pvoIndexes(i))
        Next i
      Catch ex As Exception
        Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
      End Try
    End Sub
#End Region
#Region "Exposed Properties, Methods and Events dealing with the items"
    Public Sub Append(ByVal pvoIndex As dalnoNex.IDAO.IIndex) Implements dalnoNex.IDAO.IIndexes.Append
      Try
        _Items.Add(pvoIndex)
      Catch ex As Exception
        Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
      End Try
    End Sub
    Public ReadOnly Property Count() As Integer Implements dalnoNex.IDAO.IIndexes.Count
      Get
        Return _Items.Count
      End Get
    End Property
    Private Function IndexPosition(ByVal pvsName As String) As Integer
      Dim i As Integer
      ' Returns the 1-based position of the first entry whose Name equals the argument, or 0 when
      ' none does; an entry that is not an Index makes the cast throw.
      For i = 1 To _Items.Count
        If CType(_Items.Item(i), Index).Name = pvsName Then Return i
      Next i
      Return 0
    End Function
    Public Sub Delete(ByVal pvsName As String) Implements dalnoNex.IDAO.IIndexes.Delete
      Try
        ' Removes the first entry with that name. If no entry has that name, the collection raises
        ' and the error is rethrown wrapped.
        _Items.Remove(IndexPosition(pvsName))
      Catch ex As Exception
        Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
      End Try
    End Sub
    Public Function Exists(ByVal pvsIndexName As String) As Boolean Implements dalnoNex.IDAO.IIndexes.Exists
      Dim oIndex As Index = Nothing
      Try
        For Each oIndex In _Items
          If oIndex.Name = pvsIndexName Then Return True
        Next
        Return False
      Catch ex As Exception
        Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
      End Try
    End Function
    ' This property, accessible at run time only, specifies the Field object 
    ' or object variable, by name or ordinal number, in the collection. 
    Default Public ReadOnly Property Item(ByVal pvoIndex As Object) As dalnoNex.IDAO.IIndex Implements dalnoNex.IDAO.IIndexes.Item
      Get
        Try
          ' Strings are looked up by index name. Short and Integer are 0-based positions
          ' shifted by one, so Item(0) reads entry 1. Long, Byte or any other type returns Nothing
          ' instead of throwing.
          If TypeOf pvoIndex Is String Then
            ' A name that is not found gives position 0, which the 1-based collection rejects, so
            ' a missing name throws instead of returning Nothing.
            Return CType(_Items.Item(IndexPosition(CStr(pvoIndex))), Index)
          ElseIf TypeOf pvoIndex Is Short Or TypeOf pvoIndex Is Integer Then
            ' With three entries, Item(2) reads entry 3, while Item(3) asks for entry 4 and throws
            ' wrapped.
            Return CType(_Items.Item(CInt(pvoIndex) + 1), Index)
          Else
            Return Nothing
          End If
        Catch ex As Exception
          Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
      End Get
    End Property
    Public Sub Refresh() Implements dalnoNex.IDAO.IIndexes.Refresh
      ' Unlike the other failures here, this throws NotImplementedException directly rather than a
      ' wrapped Exception.
      Throw New System.NotImplementedException(System.Reflection.MethodBase.GetCurrentMethod().Name)
    End Sub
#End Region
#Region "Required To implement dalnoNex.IDAO.IIndexes Collection"
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements dalnoNex.IDAO.IIndexes.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
      ' The enumerator receives this same collection object, so appending or deleting during a For
      ' Each changes what Current returns.
      Return New IndexesEnumerator(_Items)
    End Function
#End Region
  End Class
  <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
  Friend Class IndexesEnumerator
    Implements System.Collections.IEnumerator
    Implements IDisposable
    Dim _Position As Integer = -1
    Dim _Items As VBA.Collection
    Public Sub New(ByVal pvoIndexesCollection As VBA.Collection)
      MyBase.New()
      _Items = pvoIndexesCollection
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
      _Items = Nothing
      ' After this, MoveNext and Current fail on the missing collection and are rethrown wrapped.
      System.GC.Collect()
    End Sub
    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
      Get
        Try
          ' Maps the 0-based cursor to the 1-based collection: after the first MoveNext, _Position
          ' is 0 and entry 1 is read.
          Return CType(_Items.Item(_Position + 1), Index)
        Catch ex As Exception
          Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
      End Get
    End Property
    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
      Try
        _Position = _Position + 1
        ' Increments before checking: with two entries the calls return True at 0 and 1 and False
        ' at 2, and the cursor keeps advancing on further calls.
        Return (_Position < _Items.Count)
      Catch ex As Exception
        Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
      End Try
    End Function
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
      Try
        _Position = -1
      Catch ex As Exception
        Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
      End Try
    End Sub
  End Class
End Namespace
