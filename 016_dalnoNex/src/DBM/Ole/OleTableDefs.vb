' Keeps table definitions in a 1-based VBA Collection keyed by table name and exposes them through
' the ITabledefs interface, where integer indexes are 0-based. Append, Delete and lookup by name
' go through the collection's keys. Exists instead scans every entry with a case-insensitive
' comparison. Enumeration hands the same collection to OleTabledefEnumerator, which keeps a
' 0-based cursor and adds one on each read. Errors in each member are rethrown as a plain
' Exception whose message names the failing member and carries over only the original message.
Imports dalnoNex.IDAO
Imports DAL8
Imports belleLiaLIB8

Namespace DBM.Ole
#Region "belleLia_IDAO_TableDefs"
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
    Friend Class OleTableDefs : Implements dalnoNex.IDAO.ITabledefs, System.Collections.IEnumerable

        ''' <summary>
        ''' Every enumerator this instance creates holds a reference to this same collection, so
        ''' adding or removing items during a For Each shifts the positions the enumerator reads.
        ''' </summary>
        Private _Items As VBA.Collection
        Sub New()
            Dim pvoCollectionFactory As New VBACollectionFactory.CollectionFactoryClass
            ' Starts empty, so Count is 0 until Append is called.
            Me._Items = pvoCollectionFactory.NewVBACollection
        End Sub

        Friend Event Table_Append As IDAO.ITabledefs.Table_AppendEventHandler Implements IDAO.ITabledefs.Table_Append

        Friend Event Table_Delete As IDAO.ITabledefs.Table_DeleteEventHandler Implements IDAO.ITabledefs.Table_Delete

        Friend Event Table_Rename As IDAO.ITabledefs.Table_RenameEventHandler Implements IDAO.ITabledefs.Table_Rename

        Friend Event Table_Field_Append As IDAO.ITabledefs.Table_Field_AppendEventHandler Implements IDAO.ITabledefs.Table_Field_Append

        Friend Event Table_Field_Delete As IDAO.ITabledefs.Table_Field_DeleteEventHandler Implements IDAO.ITabledefs.Table_Field_Delete

        Friend Event Table_Field_Rename As IDAO.ITabledefs.Table_Field_RenameEventHandler Implements IDAO.ITabledefs.Table_Field_Rename

        Friend Event Table_Field_Property_Append As IDAO.ITabledefs.Table_Field_Property_AppendEventHandler Implements IDAO.ITabledefs.Table_Field_Property_Append

        Friend Event Table_Field_Property_Delete As IDAO.ITabledefs.Table_Field_Property_DeleteEventHandler Implements IDAO.ITabledefs.Table_Field_Property_Delete

        Friend Event Table_Index_Append As IDAO.ITabledefs.Table_Index_AppendEventHandler Implements IDAO.ITabledefs.Table_Index_Append

        Friend Event Table_Index_Delete As IDAO.ITabledefs.Table_Index_DeleteEventHandler Implements IDAO.ITabledefs.Table_Index_Delete

        Friend Event Table_Index_Rename As IDAO.ITabledefs.Table_Index_RenameEventHandler Implements IDAO.ITabledefs.Table_Index_Rename

        Friend Event Table_Index_Field_Append As IDAO.ITabledefs.Table_Index_Field_AppendEventHandler Implements IDAO.ITabledefs.Table_Index_Field_Append

        Friend Event Table_Index_Field_Delete As IDAO.ITabledefs.Table_Index_Field_DeleteEventHandler Implements IDAO.ITabledefs.Table_Index_Field_Delete

        Friend Event Table_Index_Field_Rename As IDAO.ITabledefs.Table_Index_Field_RenameEventHandler Implements IDAO.ITabledefs.Table_Index_Field_Rename

        Friend Event Table_Property_Append As IDAO.ITabledefs.Table_Property_AppendEventHandler Implements IDAO.ITabledefs.Table_Property_Append

        Friend Event Table_Property_Delete As IDAO.ITabledefs.Table_Property_DeleteEventHandler Implements IDAO.ITabledefs.Table_Property_Delete

        Public Sub Append(ByVal proTableDef As IDAO.ITabledef) Implements IDAO.ITabledefs.Append
            Try
                ' The cast needs the concrete OleTableDef type, so any other ITabledef
                ' implementation fails here. The name becomes the key, and VBA keys ignore case,
                ' so a second table with the same name is rejected and the first one is kept.
                Me._Items.Add(CType(proTableDef, OleTableDef), proTableDef.Name)
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Count() As Integer Implements IDAO.ITabledefs.Count
            Get
                Return Me._Items.Count
            End Get
        End Property

        Public Sub Delete(ByVal pvsName As String) Implements IDAO.ITabledefs.Delete
            Try
                ' Removal is by key only, so a name that is not in the collection raises an error,
                ' which is rewrapped below.
                Me._Items.Remove(pvsName)
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub

        Public Function Exists(ByVal pvsName As String) As Boolean Implements IDAO.ITabledefs.Exists
            Try
                ' Walks every entry rather than using the key, so the cost grows with the number
                ' of tables. The match ignores case, so Orders finds a table named ORDERS.
                For Each lo_TableDef As OleTableDef In Me._Items
                    If String.Equals(lo_TableDef.Name, pvsName, StringComparison.OrdinalIgnoreCase) Then
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IDAO.ITabledefs.GetEnumerator, Collections.IEnumerable.GetEnumerator
            Try
                ' Each call returns a fresh cursor at position -1 over the live collection, not
                ' over a snapshot of it.
                Return (New OleTabledefEnumerator(Me._Items))
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function

        Public ReadOnly Property Item(ByVal pvoIndex As Object) As IDAO.ITabledef Implements dalnoNex.IDAO.ITabledefs.Item
            Get
                Try
                    ' A String index is taken as a table name, and an Int16 or Int32 index as a
                    ' 0-based position, so 0 reads VBA item 1.
                    If TypeOf (pvoIndex) Is String Then
                        Return CType(Me._Items.Item(CType(pvoIndex, String)), IDAO.ITabledef)
                    ElseIf TypeOf (pvoIndex) Is Int16 Or TypeOf (pvoIndex) Is Int32 Then
                        'vba is 1 based not zero
                        Return CType(Me._Items.Item(CType(pvoIndex, Integer) + 1), IDAO.ITabledef)
                    End If
                    ' Any other index type, such as Int64 or Byte, reaches this line and returns
                    ' Nothing instead of raising an error.
                    Return Nothing
                Catch ex As Exception
                    Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Sub Refresh() Implements IDAO.ITabledefs.Refresh
            Throw New NotImplementedException(System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Sub

    End Class
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
    Friend Class OleTabledefEnumerator
        Implements System.Collections.IEnumerator, System.IDisposable

        ''' <summary>
        ''' The cursor is 0-based: it is -1 before the first MoveNext and equals Count once the last
        ''' item has been passed.
        ''' </summary>
        Private _Position As Integer
        Private _Items As VBA.Collection

        Sub New()
            ' Starts before the first item, and with the empty collection made below, the first
            ' MoveNext returns False.
            _Position = -1
            Dim pvoCollectionFactory As New VBACollectionFactory.CollectionFactoryClass
            _Items = pvoCollectionFactory.NewVBACollection
        End Sub

        Sub New(ByVal pvoVBACollection As VBA.Collection)
            MyBase.New()
            _Position = -1
            _Items = pvoVBACollection
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Drops the reference to the collection, so any later MoveNext or Current call on this
            ' enumerator fails.
            _Items = Nothing
            GC.Collect()
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Try
                    ' Converts the 0-based cursor to VBA's 1-based index, so after the first
                    ' MoveNext the cursor is 0 and item 1 is returned. Reading before MoveNext or
                    ' past the end makes the collection raise an error.
                    Return CType(Me._Items.Item(_Position + 1), OleTableDef)
                Catch ex As Exception
                    Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Try
                _Position = _Position + 1
                ' With 3 items, the calls return True at positions 0, 1 and 2 and False at 3. An
                ' empty collection returns False on the first call.
                Return _Position < Me._Items.Count
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Try
                ' Goes back to -1 so the next MoveNext lands on the first item again.
                _Position = -1
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub

    End Class
#End Region

End Namespace
