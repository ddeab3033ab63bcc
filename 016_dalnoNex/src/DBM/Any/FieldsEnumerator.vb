' Walks a VBA Collection of fields for For Each, keeping a zero-based cursor that starts before
' the first entry and reading each item at the cursor plus one.
Namespace DBM.Any
	<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
	Friend Class FieldsEnumerator
		Implements System.Collections.IEnumerator
		Implements IDisposable
        Sub New(pvoFieldsCollection As VBA.Collection)
            MyBase.New()
            _Items = pvoFieldsCollection
        End Sub
        Private _Items As VBA.Collection
        ''' <summary>
        ''' A value of -1 means before the first item. With two items, MoveNext moves the cursor to
        ''' 0 and then 1, returning True each time, then to 2, returning False.
        ''' </summary>
        Private _Position As Integer = -1

        ''' <summary>
        ''' After Dispose the collection reference is gone, so later MoveNext or Current calls fail
        ''' and are rethrown wrapped.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            'dereference coll
            _Items = Nothing
            'Suggest Garbage Collection to release coll from memory
            GC.Collect()
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Try
                    ' Adds one because the collection is one-based, so cursor 0 reads item 1.
                    ' Reading before the first MoveNext asks for position 0 and reading past the
                    ' end asks for Count + 1; both fail in the collection and are rethrown
                    ' wrapped.
                    Return CType(_Items.Item(_Position + 1), Field)
                Catch ex As Exception
                    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Try
                _Position = _Position + 1
                ' The cursor advances first and is then compared with the live Count, so adding or
                ' removing items during enumeration changes where it stops.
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
