' Keeps relations in a VBA.Collection keyed by relation name, with lookup by name or by zero-based
' position, removal by name, and enumeration. Unlike the recordset set, Append always passes the
' name as key, so each stored relation must carry a name not already used as a key. GetEnumerator
' passes this same collection to OleRelationsEnumerator, which walks it by one-based position.
' Failures are caught and rethrown as a plain Exception carrying the method name and the original
' message. Refresh always throws NotImplementedException.
Namespace DBM.Ole
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Friend Class OleRelations
        Implements IDAO.IRelations
        Implements System.Collections.IEnumerable

        Friend Event Relation_Rename As IDAO.IRelations.Relation_RenameEventHandler
        Friend Event Relation_Field_Append As IDAO.IRelations.Relation_Field_AppendEventHandler
        Friend Event Relation_Field_Delete As IDAO.IRelations.Relation_Field_DeleteEventHandler
        Friend Event Relation_Field_Rename As IDAO.IRelations.Relation_Field_RenameEventHandler

        Private _Items As VBA.Collection

        Public Sub Append(ByVal pvoRelation As IDAO.IRelation) Implements IDAO.IRelations.Append
            Try
                ' A duplicate name makes Add fail, and an IRelation that is not an OleRelation
                ' fails the cast; both surface as the wrapped exception.
                _Items.Add(CType(pvoRelation, OleRelation), (pvoRelation.Name))
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub


        Friend Event Relation_Append As IDAO.IRelations.Relation_AppendEventHandler

        Public ReadOnly Property Count() As Integer Implements IDAO.IRelations.Count
            Get
                Return _Items.Count
            End Get
        End Property

        Friend Event Relation_Delete As IDAO.IRelations.Relation_DeleteEventHandler

        Public Sub Delete(ByVal pvsName As String) Implements IDAO.IRelations.Delete
            Try
                ' The name is passed as an Object holding a String, which the collection reads as
                ' a key rather than a position. A name that is not present makes Remove fail with
                ' the wrapped exception.
                _Items.Remove(CObj(pvsName))
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub

        Public Function Exists(ByVal pvsName As String) As Boolean Implements IDAO.IRelations.Exists
            Try
                For Each proRelation As OleRelation In _Items
                    ' Ordinal, case-insensitive scan over every relation's name. This differs from
                    ' the recordset set's StrComp text comparison, which follows locale rules.
                    If String.Equals(proRelation.Name, pvsName, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
                Return False
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function

        Default Public ReadOnly Property Item(ByVal pvoIndex As Object) As IDAO.IRelation Implements dalnoNex.IDAO.IRelations.Item
            Get
                Try
                    ' Same index rules as the recordset set. A String is a key, Int16 or Int32 is
                    ' zero-based (2 reads item 3), and any other type returns Nothing.
                    If TypeOf pvoIndex Is String Then
                        Return _Items.Item(CStr(pvoIndex))
                    ElseIf TypeOf pvoIndex Is Int16 Or TypeOf pvoIndex Is Int32 Then
                        Return _Items.Item(CInt(pvoIndex) + 1)
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Sub Refresh() Implements IDAO.IRelations.Refresh
            Throw New NotImplementedException(Reflection.MethodInfo.GetCurrentMethod.Name)
        End Sub

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator, IDAO.IRelations.GetEnumerator
            Try
                Return New OleRelationsEnumerator(_Items)
            Catch ex As Exception
                Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function

        Public Sub New()
            MyBase.New
            Dim proFactory As New VBACollectionFactory.CollectionFactory
            _Items = proFactory.NewVBACollection()
        End Sub
    End Class

    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Friend Class OleRelationsEnumerator
        Implements System.IDisposable
        Implements System.Collections.IEnumerator

        Private _Position As Integer = -1
        Private _Items As VBA.Collection

        ''' <summary>
        ''' Gives an enumerator over a new empty collection, so its first MoveNext returns false.
        ''' </summary>
        Public Sub New()
            MyBase.new
            Dim proFactory As New VBACollectionFactory.CollectionFactory
            _Items = proFactory.NewVBACollection()
        End Sub

        Public Sub New(ByVal pvoCollection As VBA.Collection)
            MyBase.new()
            _Items = pvoCollection
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Releases only this enumerator's reference to the collection, which OleRelations
            ' still holds. Any later MoveNext or Current fails with the wrapped exception.
            _Items = Nothing
            GC.Collect()
        End Sub

        ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Try
                    ' Valid only after MoveNext has returned true. Before the first call _Position
                    ' is -1, so this reads item 0, which the one-based collection rejects.
                    Return CType(_Items.Item(_Position + 1), OleRelation)
                Catch ex As Exception
                    Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Try
                _Position = _Position + 1
                ' Compares against the live Count, so relations appended or deleted in the shared
                ' collection during a walk change where it stops.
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
