' Walks a VB Collection of recordsets using one-based positions. The position starts at 0, each
' MoveNext advances it and reports whether it is still within Count, and Current casts the item at
' that position to IRecordset. The collection is the same object the owning list holds, so items
' added or removed during a walk change what is seen.
Imports dalnoNex.IDAO

Namespace DBM.Net
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Friend Class NetRecordsetEnumerator
  Implements System.Collections.IEnumerator, System.IDisposable

  ''' <summary>
  ''' 0 means before the first item; Collection indexes start at 1, so reading Current before
  ''' MoveNext throws, and the error is wrapped.
  ''' </summary>
  Private _Position As Int32 = 0
  Private _Items As Collection

#Region "Constructors"

  Public Sub New(ByVal pvoIndexesCollection As Collection)
    _Items = pvoIndexesCollection
  End Sub

  Public Sub Dispose() Implements System.IDisposable.Dispose
    _Items = Nothing
    GC.Collect()
  End Sub

  Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
    Get
      Try
        Return CType(_Items.Item(_Position), IRecordset)
      Catch ex As Exception
        Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
      End Try
    End Get
  End Property

  Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
    Try
      _Position += 1
      ' With two items, the first two calls return True for positions 1 and 2, and the third
      ' returns False at position 3.
      Return (_Position <= _Items.Count)
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
    End Try
  End Function

  Public Sub Reset() Implements System.Collections.IEnumerator.Reset
    Try
      _Position = 0
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
    End Try
  End Sub

#End Region ' Constructors
End Class
End Namespace
