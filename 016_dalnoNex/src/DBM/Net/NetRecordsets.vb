' Keeps recordsets in a VB Collection, keyed by name when they have one, and hands out enumerators
' over that same collection. Append wires each named recordset to this list's close handler, so
' when it raises Recordset_Close with its name, Delete detaches the handler and removes the entry.
' Unnamed recordsets are stored without a key and never get the handler, so Delete cannot reach
' them by name. Errors are rethrown as new exceptions carrying the type, the method name and the
' original message.
Imports dalnoNex.IDAO
Imports dalnoNex.IDAO.IDAO_Constants

Namespace DBM.Net
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Friend Class NetRecordsets
  Implements IRecordsets, System.Collections.IEnumerable

  Private WithEvents _Items As New Collection

#Region "Methods"

  Public Sub Append(ByRef pvoRecordset As IRecordset) Implements IRecordsets.Append
    Try
      ' Nothing and "" both take the unkeyed branch; Collection keys ignore case, so appending
      ' "Orders" after "orders" throws, and the error is wrapped.
      If pvoRecordset.Name Is Nothing Or pvoRecordset.Name = "" Then
        _Items.Add(CType(pvoRecordset, NetRecordset))
      Else
        AddHandler CType(pvoRecordset, NetRecordset).Recordset_Close, AddressOf ehRecordsetClose
        _Items.Add(CType(pvoRecordset, NetRecordset), pvoRecordset.Name)
      End If
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
    End Try
  End Sub

  Public ReadOnly Property Count() As Integer Implements IRecordsets.Count
    Get
      Return _Items.Count
    End Get
  End Property

  Public Function Exists(ByVal pvsName As String) As Boolean Implements IRecordsets.Exists
    Try
      Dim loLookFor As String
      Dim loItem As NetRecordset
      ' Compares lowercased names one by one, so the check ignores case and takes time linear in
      ' Count; a Nothing argument throws, and the error is wrapped.
      loLookFor = pvsName.ToLower
      For Each loItem In _Items
        If loItem.Name.ToLower = loLookFor Then
          Exists = True
          Exit Function
        End If
      Next
      Exists = False
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
    End Try
  End Function

  Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator, IRecordsets.GetEnumerator
    Try
      Return New NetRecordsetEnumerator(_Items)
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
    End Try
  End Function

  Public ReadOnly Property Item(ByVal pvoIndex As Object) As IRecordset Implements dalnoNex.IDAO.IRecordsets.Item
    Get
      Try
        ' A String is used as a key, and a Short or Integer as a one-based position, so Item(1) is
        ' the first appended; any other type, such as Long, yields Nothing.
        If TypeOf pvoIndex Is String Then
          Return _Items.Item(CStr(pvoIndex))
        ElseIf TypeOf pvoIndex Is Short Or TypeOf pvoIndex Is Integer Then
          Return _Items.Item(CInt(pvoIndex))
        Else
          Return Nothing
        End If
      Catch ex As Exception
        Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
      End Try
    End Get
  End Property

  Private Sub ehRecordsetClose(ByVal pvsRecordsetName As String)
    Try
      Delete(pvsRecordsetName)
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
    End Try
  End Sub

  Friend Sub Delete(ByVal pvsRecordsetName As String)
    Try
      ' The recordset is fetched before removal so its close handler can be detached; an unknown
      ' name throws here, and the error is wrapped.
      Dim loRecordset As NetRecordset = _Items.Item(pvsRecordsetName)
      RemoveHandler loRecordset.Recordset_Close, AddressOf ehRecordsetClose
      _Items.Remove(pvsRecordsetName)
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
    End Try
  End Sub

#End Region 'Methods

End Class
End Namespace
