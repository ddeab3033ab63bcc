' Keeps an ordered set of OLE recordsets in a VBA.Collection and gives access by name or by
' zero-based position. Append stores each recordset under its name as key when it has one. Item
' turns a caller's zero-based number into the collection's one-based number. GetEnumerator hands
' this same collection to OleRecordsetEnumerator, so changes made during a walk show up in it.
' Members catch any failure and rethrow a plain Exception whose message is "Error in", the method
' name and the original message.
Imports dalnoNex.IDAO.IDAO_Constants

Namespace DBM.Ole
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Friend Class OleRecordsets
        Implements IDAO.IRecordsets
        Implements System.Collections.IEnumerable

        ''' <summary>
        ''' Backing store, shared with every enumerator handed out; its positions are one-based.
        ''' </summary>
        Private _Items As VBA.Collection

        Public Sub Append(ByRef pvoRecordset As IDAO.IRecordset) Implements IDAO.IRecordsets.Append
            Try
                ' A nameless recordset is added without a key, so only its position can reach it.
                ' A named one is keyed, and a second recordset with the same name makes Add fail,
                ' which surfaces as the wrapped exception. The cast also fails for any IRecordset
                ' that is not an OleRecordset.
                If pvoRecordset.Name Is Nothing Or pvoRecordset.Name = "" Then
                    _Items.Add(CType(pvoRecordset, OleRecordset))
                Else
                    _Items.Add(CType(pvoRecordset, OleRecordset), (pvoRecordset.Name))
                End If
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Count() As Integer Implements IDAO.IRecordsets.Count
            Get
                Return _Items.Count
            End Get
        End Property

        Public Function Exists(ByVal pvsName As String) As Boolean Implements IDAO.IRecordsets.Exists
            Try
                ' Linear scan using StrComp with text comparison, so the match ignores case.
                For Each proRecordset As OleRecordset In _Items
                    If StrComp(proRecordset.Name, pvsName, CompareMethod.Text) = 0 Then Return True
                Next
                Return False
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator, IDAO.IRecordsets.GetEnumerator
            Try
                Return New OleRecordsetEnumerator(_Items)
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function

        Default Public ReadOnly Property Item(ByVal pvoIndex As Object) As IDAO.IRecordset Implements dalnoNex.IDAO.IRecordsets.Item
            Get
                Try
                    ' Strings are looked up as keys. Int16 and Int32 are zero-based positions, so
                    ' index 0 reads collection item 1. Any other index type, such as Long or Byte,
                    ' returns Nothing instead of raising.
                    If TypeOf pvoIndex Is String Then
                        Return _Items.Item(CStr(pvoIndex))
                    ElseIf TypeOf pvoIndex Is Int16 Or TypeOf pvoIndex Is Int32 Then
                        Return _Items.Item(CInt(pvoIndex) + 1)
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Sub New()
            MyBase.new()
            Dim proFactory As New VBACollectionFactory.CollectionFactory
            _Items = proFactory.NewVBACollection()
        End Sub
    End Class

    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Friend Class OleRecordsetEnumerator
        Implements System.IDisposable
        Implements System.Collections.IEnumerator

        ''' <summary>
        ''' -1 places the enumerator before the first item; Current reads item _Position + 1 because
        ''' the collection is one-based.
        ''' </summary>
        Private _Position As Integer = -1
        Private _Items As VBA.Collection

        Public Sub New(ByVal pvoIndexesCollection As VBA.Collection)
            MyBase.new()
            _Items = pvoIndexesCollection
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Releases only this enumerator's reference; the collection itself stays with
            ' OleRecordsets.
            _Items = Nothing
            GC.Collect()
        End Sub

        ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Try
                    Return CType(_Items.Item(_Position + 1), OleRecordset)
                Catch ex As Exception
                    Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Try
                ' With two items, the first call gives 0 and true (Current is item 1), the second
                ' gives 1 and true (item 2), and the third gives 2 and returns false.
                _Position = _Position + 1
                Return _Position < _Items.Count
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Try
                _Position = -1
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub
    End Class
End Namespace
