' Keeps an ordered, name-keyed collection of NetTableDef objects and relays the schema changes
' each table announces (field, index, property and rename events) as events of its own, so one
' subscriber can watch all tables through this collection. Append stores a table, wires its
' fourteen events to the private eh* handlers and then raises Table_Append. Delete unwires the
' same handlers, removes the table and raises Table_Delete. Each handler re-raises its event and
' calls Application.DoEvents so pending window messages are processed right after each change.
' Lookups go by name, case-insensitively, or by a zero-based position mapped onto the one-based
' VBA.Collection, and failures are rethrown with the failing method's name prefixed to the
' message.
Imports System.Windows.Forms
Imports dalnoNex.IDAO
Namespace DBM.Net

    ''' <summary>
    ''' AutoDual makes COM clients get a generated class interface for this type, supporting both
    ''' late-bound and early-bound calls to its public members.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Class NetTableDefs
        Implements ITabledefs, System.Collections.IEnumerable

        ''' <summary>
        ''' Holds the tables keyed by their name at the time they were appended or last renamed.
        ''' VBA.Collection keys compare case-insensitively, so two tables whose names differ only in
        ''' case cannot both be stored, and positional access is one-based.
        ''' </summary>
        Private _Items As VBA.Collection

#Region "Events"
        ''' <summary>
        ''' Raised by Append only after the table is stored and its handlers are attached, so a
        ''' subscriber reacting to it already receives that table's child events.
        ''' </summary>
        Friend Event Table_Append(ByVal Tabledef As dalnoNex.IDAO.ITabledef) Implements dalnoNex.IDAO.ITabledefs.Table_Append
        ''' <summary>
        ''' Re-keys the renamed table so name lookups keep working, then forwards the rename. Any
        ''' failure here, such as a new name already in use, surfaces as an exception from the code
        ''' that raised Table_Rename on the table.
        ''' </summary>
        Private Sub ehTableRename(ByVal pvsOldTableName As String, ByVal pvsNewTableName As String)
            Try
                ' The comparison is case-insensitive because collection keys are. For example,
                ' "Orders" to "ORDERS" skips re-keying, since adding "ORDERS" would collide with
                ' the existing "Orders" key, and the old key still finds the table.
                If UCase(pvsOldTableName) <> UCase(pvsNewTableName) Then
                    Dim oTableDef As Object = _Items(pvsOldTableName)
                    ' The item is added under the new key before the old item and only then is the
                    ' old key removed, because the Before argument needs the old key to still
                    ' exist. For example, [A, B, C] with B renamed to X becomes [A, X, B, C] and
                    ' then [A, X, C], so positional indexes do not shift. If X is already a key,
                    ' Add throws, nothing is moved and no event is raised.
                    _Items.Add(oTableDef, pvsNewTableName, pvsOldTableName)
                    _Items.Remove(pvsOldTableName)
                End If
                ' Raised for case-only renames too, even though the key was left alone.
                RaiseEvent Table_Rename(pvsOldTableName, pvsNewTableName)
                ' DoEvents pumps the message queue, so other UI event handlers can run before this
                ' method returns, and they may call back into this collection.
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                ' Only the original message is carried forward, prefixed with this method's name.
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Rename(ByVal OldTableName As String, ByVal NewTableName As String) Implements dalnoNex.IDAO.ITabledefs.Table_Rename
        ''' <summary>
        ''' This handler and the ones below it forward their arguments unchanged under the matching
        ''' event name. They receive events only from tables that were added through Append, not
        ''' through _Append.
        ''' </summary>
        Private Sub ehTableFieldAppend(ByVal pvsTableName As String, ByVal pvoField As dalnoNex.IDAO.IField)
            Try
                RaiseEvent Table_Field_Append(pvsTableName, pvoField)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Field_Append(ByVal TableName As String, ByVal Field As dalnoNex.IDAO.IField) Implements dalnoNex.IDAO.ITabledefs.Table_Field_Append
        Private Sub ehTableFieldDelete(ByVal pvsTableName As String, ByVal pvsName As String)
            Try
                RaiseEvent Table_Field_Delete(pvsTableName, pvsName)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Field_Delete(ByVal TableName As String, ByVal Name As String) Implements dalnoNex.IDAO.ITabledefs.Table_Field_Delete
        Private Sub ehTableFieldRename(ByVal pvsTableName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
            Try
                RaiseEvent Table_Field_Rename(pvsTableName, pvsOldFieldName, pvsNewFieldName)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Field_Rename(ByVal TableName As String, ByVal OldFieldName As String, ByVal NewFieldName As String) Implements dalnoNex.IDAO.ITabledefs.Table_Field_Rename
        Private Sub ehTableFieldPropertyAppend(ByVal pvsTableName As String, ByVal pvsFieldName As String, ByVal pvoProperty As dalnoNex.IDAO.IProperty)
            Try
                RaiseEvent Table_Field_Property_Append(pvsTableName, pvsFieldName, pvoProperty)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Field_Property_Append(ByVal TableName As String, ByVal FieldName As String, ByVal [Property] As dalnoNex.IDAO.IProperty) Implements dalnoNex.IDAO.ITabledefs.Table_Field_Property_Append
        Private Sub ehTableFieldPropertyDelete(ByVal pvsTableName As String, ByVal pvsFieldName As String, ByVal pvsPropertyName As String)
            Try
                RaiseEvent Table_Field_Property_Delete(pvsTableName, pvsFieldName, pvsPropertyName)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Field_Property_Delete(ByVal TableName As String, ByVal FieldName As String, ByVal PropertyName As String) Implements dalnoNex.IDAO.ITabledefs.Table_Field_Property_Delete
        Private Sub ehTableIndexAppend(ByVal pvsTableName As String, ByVal pvoIndex As dalnoNex.IDAO.IIndex)
            Try
                RaiseEvent Table_Index_Append(pvsTableName, pvoIndex)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Index_Append(ByVal TableName As String, ByVal Index As dalnoNex.IDAO.IIndex) Implements dalnoNex.IDAO.ITabledefs.Table_Index_Append
        Private Sub ehTableIndexDelete(ByVal pvsTableName As String, ByVal pvsName As String)
            Try
                RaiseEvent Table_Index_Delete(pvsTableName, pvsName)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Index_Delete(ByVal TableName As String, ByVal Name As String) Implements dalnoNex.IDAO.ITabledefs.Table_Index_Delete
        Private Sub ehTableIndexRename(ByVal pvsTableName As String, ByVal pvsOldIndexName As String, ByVal pvsNewIndexName As String)
            Try
                RaiseEvent Table_Index_Rename(pvsTableName, pvsOldIndexName, pvsNewIndexName)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Index_Rename(ByVal TableName As String, ByVal OldIndexName As String, ByVal NewIndexName As String) Implements dalnoNex.IDAO.ITabledefs.Table_Index_Rename
        Private Sub ehTablePropertyAppend(ByVal pvsTableName As String, ByVal pvoProperty As dalnoNex.IDAO.IProperty)
            Try
                RaiseEvent Table_Property_Append(pvsTableName, pvoProperty)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Property_Append(ByVal TableName As String, ByVal [Property] As dalnoNex.IDAO.IProperty) Implements dalnoNex.IDAO.ITabledefs.Table_Property_Append
        Private Sub ehTablePropertyDelete(ByVal pvsTableName As String, ByVal pvsPropertyName As String)
            Try
                RaiseEvent Table_Property_Delete(pvsTableName, pvsPropertyName)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Property_Delete(ByVal TableName As String, ByVal PropertyName As String) Implements dalnoNex.IDAO.ITabledefs.Table_Property_Delete
        Private Sub ehTableIndexFieldAppend(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvoField As dalnoNex.IDAO.IField)
            Try
                RaiseEvent Table_Index_Field_Append(pvsTableName, pvsIndexName, pvoField)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Index_Field_Append(ByVal TableName As String, ByVal IndexName As String, ByVal Field As dalnoNex.IDAO.IField) Implements dalnoNex.IDAO.ITabledefs.Table_Index_Field_Append
        Private Sub ehTableIndexFieldDelete(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvsFieldName As String)
            Try
                RaiseEvent Table_Index_Field_Delete(pvsTableName, pvsIndexName, pvsFieldName)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Index_Field_Delete(ByVal TableName As String, ByVal IndexName As String, ByVal FieldName As String) Implements dalnoNex.IDAO.ITabledefs.Table_Index_Field_Delete
        Private Sub ehTableIndexFieldRename(ByVal pvsTableName As String, ByVal pvsIndexName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
            Try
                RaiseEvent Table_Index_Field_Rename(pvsTableName, pvsIndexName, pvsOldFieldName, pvsNewFieldName)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub
        Friend Event Table_Index_Field_Rename(ByVal TableName As String, ByVal IndexName As String, ByVal OldFieldName As String, ByVal NewFieldName As String) Implements dalnoNex.IDAO.ITabledefs.Table_Index_Field_Rename
#End Region

        ''' <summary>
        ''' Adds a table and makes this collection the relay for its events. The argument must be a
        ''' NetTableDef, or the casts throw.
        ''' </summary>
        Public Sub Append(ByVal proTableDef As dalnoNex.IDAO.ITabledef) Implements dalnoNex.IDAO.ITabledefs.Append
            Try
                ' Storing happens first, so a duplicate name or a wrong type fails before any
                ' handler is attached or Table_Append is raised.
                Me._Append(proTableDef)
                AddHandler CType(proTableDef, NetTableDef).Table_Field_Append, AddressOf ehTableFieldAppend
                AddHandler CType(proTableDef, NetTableDef).Table_Field_Delete, AddressOf ehTableFieldDelete
                AddHandler CType(proTableDef, NetTableDef).Table_Field_Rename, AddressOf ehTableFieldRename
                AddHandler CType(proTableDef, NetTableDef).Table_Field_Property_Append, AddressOf ehTableFieldPropertyAppend
                AddHandler CType(proTableDef, NetTableDef).Table_Field_Property_Delete, AddressOf ehTableFieldPropertyDelete
                AddHandler CType(proTableDef, NetTableDef).Table_Index_Append, AddressOf ehTableIndexAppend
                AddHandler CType(proTableDef, NetTableDef).Table_Index_Delete, AddressOf ehTableIndexDelete
                AddHandler CType(proTableDef, NetTableDef).Table_Index_Rename, AddressOf ehTableIndexRename
                AddHandler CType(proTableDef, NetTableDef).Table_Property_Append, AddressOf ehTablePropertyAppend
                AddHandler CType(proTableDef, NetTableDef).Table_Property_Delete, AddressOf ehTablePropertyDelete
                AddHandler CType(proTableDef, NetTableDef).Table_Index_Field_Append, AddressOf ehTableIndexFieldAppend
                AddHandler CType(proTableDef, NetTableDef).Table_Index_Field_Delete, AddressOf ehTableIndexFieldDelete
                AddHandler CType(proTableDef, NetTableDef).Table_Index_Field_Rename, AddressOf ehTableIndexFieldRename
                ' Table renames are also forwarded. The collection key follows the table's new
                ' name.
                AddHandler CType(proTableDef, NetTableDef).Table_Rename, AddressOf ehTableRename

                ' Raised last so that any listener that immediately edits the new table sees its
                ' edits relayed.
                RaiseEvent Table_Append(CType(proTableDef, NetTableDef))
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Stores the table under its current Name without subscribing to its events or raising
        ''' Table_Append. Tables added this way do not forward child events, and a rename of one
        ''' does not update its key here.
        ''' </summary>
        Friend Sub _Append(ByVal proTableDef As dalnoNex.IDAO.ITabledef)
            Try
                _Items.Add(CType(proTableDef, NetTableDef), proTableDef.Name)
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub

        Public ReadOnly Property Count() As Integer Implements ITabledefs.Count
            Get
                Count = _Items.Count()
            End Get
        End Property

        Friend Event Table_Delete(ByVal Name As String) Implements dalnoNex.IDAO.ITabledefs.Table_Delete

        ''' <summary>
        ''' Removes a table by its key, which is its current name compared case-insensitively, after
        ''' detaching this collection's handlers from it.
        ''' </summary>
        Public Sub Delete(ByVal pvsName As String) Implements dalnoNex.IDAO.ITabledefs.Delete
            Dim oNetTableDef As NetTableDef
            Try
                ' Lookup, cast and unsubscribe failures are swallowed here so execution always
                ' reaches Remove. For an unknown name, Remove then throws and the error is wrapped
                ' below. RemoveHandler for a handler that was never attached, as with tables added
                ' through _Append, does nothing.
                Try
                    oNetTableDef = _Items(pvsName)
                    ' Release event handlers so garbage collection can occur
                    RemoveHandler oNetTableDef.Table_Field_Append, AddressOf ehTableFieldAppend
                    RemoveHandler oNetTableDef.Table_Field_Delete, AddressOf ehTableFieldDelete
                    RemoveHandler oNetTableDef.Table_Field_Rename, AddressOf ehTableFieldRename
                    RemoveHandler oNetTableDef.Table_Field_Property_Append, AddressOf ehTableFieldPropertyAppend
                    RemoveHandler oNetTableDef.Table_Field_Property_Delete, AddressOf ehTableFieldPropertyDelete
                    RemoveHandler oNetTableDef.Table_Index_Append, AddressOf ehTableIndexAppend
                    RemoveHandler oNetTableDef.Table_Index_Delete, AddressOf ehTableIndexDelete
                    RemoveHandler oNetTableDef.Table_Index_Rename, AddressOf ehTableIndexRename
                    RemoveHandler oNetTableDef.Table_Property_Append, AddressOf ehTablePropertyAppend
                    RemoveHandler oNetTableDef.Table_Property_Delete, AddressOf ehTablePropertyDelete
                    RemoveHandler oNetTableDef.Table_Index_Field_Append, AddressOf ehTableIndexFieldAppend
                    RemoveHandler oNetTableDef.Table_Index_Field_Delete, AddressOf ehTableIndexFieldDelete
                    RemoveHandler oNetTableDef.Table_Index_Field_Rename, AddressOf ehTableIndexFieldRename
                    RemoveHandler oNetTableDef.Table_Rename, AddressOf ehTableRename
                Catch eX As Exception
                End Try
                _Items.Remove(pvsName)
                ' Raised only after Remove succeeded, so listeners never hear of a deletion that
                ' did not happen.
                RaiseEvent Table_Delete(pvsName)
                Application.DoEvents()    ' Added to insure RAPID re-draws
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Scans every table in order and compares upper-cased names, so "orders" matches a table
        ''' named "Orders". An empty collection returns False. The check reads each table's Name
        ''' property rather than the collection key, so it reflects the table's own current name.
        ''' </summary>
        Public Function Exists(ByVal pvsName As String) As Boolean Implements dalnoNex.IDAO.ITabledefs.Exists
            Dim oNetTableDef As NetTableDef
            Dim sSearchTableName As String
            Try
                sSearchTableName = UCase(pvsName)
                For Each oNetTableDef In _Items
                    If UCase(oNetTableDef.Name) = sSearchTableName Then
                        Exists = True
                        Exit Function
                    End If
                Next
                Exists = False
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements ITabledefs.GetEnumerator, _
            System.Collections.IEnumerable.GetEnumerator
            Try
                ' The enumerator is built over the live _Items collection rather than a snapshot.
                GetEnumerator = New NetTabledefEnumerator(_Items)
            Catch eX As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message)
            End Try
        End Function

        ''' <summary>
        ''' Accepts either a name or a zero-based position.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal pvoIndex As Object) As dalnoNex.IDAO.ITabledef Implements dalnoNex.IDAO.ITabledefs.Item
            Get
                Try
                    ' A string is used as the collection key, the table's current name.
                    If TypeOf pvoIndex Is String Then
                        Return _Items(CStr(pvoIndex))
                    ElseIf TypeOf pvoIndex Is Short Or TypeOf pvoIndex Is Integer Then
                        ' Converts the zero-based index to VBA.Collection's one-based position.
                        ' For example, Item(0) returns the first table, and Item(Count) is out of
                        ' range and throws.
                        Return _Items(CInt(pvoIndex) + 1)
                    Else
                        Return Nothing
                    End If
                Catch eX As Exception
                    ' Unlike the other members, this one keeps the original exception as
                    ' InnerException, and it throws ApplicationException.
                    Throw New ApplicationException("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & eX.Message, eX)
                End Try
            End Get
        End Property

        Public Sub Refresh() Implements dalnoNex.IDAO.ITabledefs.Refresh
            ' Every call throws, so callers must not rely on Refresh to reload the collection.
            Throw New System.NotImplementedException("CNetTableDefs.Refresh")
        End Sub

        Public Sub New()
            ' The collection comes from the factory, and it must exist before any other member
            ' runs, since every member uses _Items directly.
            Dim oVBACollectionFactory As New VBACollectionFactory.CollectionFactoryClass
            _Items = oVBACollectionFactory.NewVBACollection
        End Sub

    End Class

End Namespace
