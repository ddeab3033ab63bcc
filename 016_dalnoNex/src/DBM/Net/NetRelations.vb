' Keeps a name-keyed collection of NetRelation objects and republishes their changes as events.
' Append and Delete are the public path: they change the underlying VBA collection through _Append
' and _Delete, wire or unwire the relation's field events to the private eh handlers, then raise
' their own event and pump the Windows message queue. The eh handlers pass each field append,
' delete or rename from a held relation on to this collection's listeners with the same arguments.
' Lookups go by relation name or by a zero-based number, and enumeration hands the same collection
' to NetRelationsEnumerator.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Namespace DBM.Net
<ClassInterface(ClassInterfaceType.AutoDual)> Friend Class NetRelations
    Implements dalnoNex.IDAO.IRelations, System.Collections.IEnumerable
    'local variable for collection of relations
    Private _Items As VBA.Collection

    ''' <summary>
    ''' Append and Delete are raised by this class's own methods, while the three Field events below
    ''' are relays of the same-named events of the relations it holds.
    ''' </summary>
    Friend Event Relation_Append As dalnoNex.IDAO.IRelations.Relation_AppendEventHandler
    Friend Event Relation_Delete As dalnoNex.IDAO.IRelations.Relation_DeleteEventHandler
    Friend Event Relation_Rename As dalnoNex.IDAO.IRelations.Relation_RenameEventHandler
    Friend Event Relation_Field_Append As dalnoNex.IDAO.IRelations.Relation_Field_AppendEventHandler
    Friend Event Relation_Field_Delete As dalnoNex.IDAO.IRelations.Relation_Field_DeleteEventHandler
    Friend Event Relation_Field_Rename As dalnoNex.IDAO.IRelations.Relation_Field_RenameEventHandler

    Private Sub ehRelationRename(ByVal pvsOldRelationName As String, ByVal pvsNewRelationName As String)
        Try
            RaiseEvent Relation_Rename(pvsOldRelationName, pvsNewRelationName)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Relays a held relation's field append to this collection's listeners, then runs DoEvents so
    ''' pending window messages are handled before control returns to the relation; a listener's
    ''' error comes back with this method's name prefixed to its message.
    ''' </summary>
    Private Sub ehRelationFieldAppend(ByVal pvsRelationName As String, ByVal pvoField As dalnoNex.IDAO.IField)
        Try
            RaiseEvent Relation_Field_Append(pvsRelationName, pvoField)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    Private Sub ehRelationFieldDelete(ByVal pvsRelationName As String, ByVal pvsFieldName As String)
        Try
            RaiseEvent Relation_Field_Delete(pvsRelationName, pvsFieldName)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    Private Sub ehRelationFieldRename(ByVal pvsRelationName As String, ByVal pvsOldName As String, ByVal pvsNewName As String)
        Try
            RaiseEvent Relation_Field_Rename(pvsRelationName, pvsOldName, pvsNewName)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adding first means a duplicate name, which makes the collection's Add fail, stops the call
    ''' before any handler is attached or Relation_Append raised; the error then reads like "Error
    ''' in Append : Error in _Append : ..." because each level wraps it again.
    ''' </summary>
    Public Sub Append(ByVal pvoRelation As dalnoNex.IDAO.IRelation) Implements dalnoNex.IDAO.IRelations.Append
        Try
            _Append(pvoRelation)

            ' Handlers are attached after the add, so every relation held here forwards its field
            ' events.
            AddHandler CType(pvoRelation, NetRelation).Relation_Field_Append, AddressOf ehRelationFieldAppend
            AddHandler CType(pvoRelation, NetRelation).Relation_Field_Delete, AddressOf ehRelationFieldDelete
            AddHandler CType(pvoRelation, NetRelation).Relation_Field_Rename, AddressOf ehRelationFieldRename

            RaiseEvent Relation_Append(pvoRelation)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the relation under its Name without attaching handlers or raising events; the cast
    ''' means anything other than a NetRelation fails here.
    ''' </summary>
    Friend Sub _Append(ByVal pvoRelation As dalnoNex.IDAO.IRelation)
        Try
            _Items.Add(CType(pvoRelation, NetRelation), pvoRelation.Name)
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    Public ReadOnly Property Count() As Integer Implements dalnoNex.IDAO.IRelations.Count
        Get
            Return _Items.Count()
        End Get
    End Property

    Public Sub Delete(ByVal pvsRelationName As String) Implements dalnoNex.IDAO.IRelations.Delete
        Dim loNetRelation As NetRelation
        Dim lsTableName As String
        Try
            ' Looking the relation up before removal keeps its Table for the Relation_Delete
            ' event; an unknown name fails at this lookup, so nothing is unhooked or removed.
            loNetRelation = _Items.Item(pvsRelationName.ToString)
            lsTableName = loNetRelation.Table

            ' Unhooking before removal means the dropped relation no longer feeds field events
            ' into this collection.
            RemoveHandler loNetRelation.Relation_Field_Append, AddressOf ehRelationFieldAppend
            RemoveHandler loNetRelation.Relation_Field_Delete, AddressOf ehRelationFieldDelete
            RemoveHandler loNetRelation.Relation_Field_Rename, AddressOf ehRelationFieldRename

            _Delete(pvsRelationName)

            RaiseEvent Relation_Delete(lsTableName, pvsRelationName)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Removes by name only, with no handler cleanup and no event.
    ''' </summary>
    Friend Sub _Delete(ByVal pvsRelationName As String)
        Try
            _Items.Remove(pvsRelationName)
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Sub

    Public Function Exists(ByVal pvsName As String) As Boolean Implements dalnoNex.IDAO.IRelations.Exists
        Try
            ' Walks every item comparing names ordinally without case, so an absent name gives
            ' False instead of the error a keyed lookup would raise.
            For Each loRelation As NetRelation In _Items
                If String.Equals(loRelation.Name, pvsName, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Function

    Public ReadOnly Property Item(ByVal pvoIndex As Object) As dalnoNex.IDAO.IRelation Implements dalnoNex.IDAO.IRelations.Item
        Get
            Try
                ' A string is used as the key; a Short or Integer is treated as zero-based and
                ' shifted to the collection's 1-based index, so Item(0) returns the first relation
                ' and Item(2) the third; any other type, Long included, yields Nothing.
                If TypeOf pvoIndex Is String Then
                    Return _Items.Item(CType(pvoIndex, String))
                ElseIf TypeOf pvoIndex Is Short OrElse TypeOf pvoIndex Is Integer Then
                    Return _Items.Item(CType(pvoIndex, Integer) + 1)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Get
    End Property

    Public Sub Refresh() Implements dalnoNex.IDAO.IRelations.Refresh

        Throw New NotImplementedException(System.Reflection.MethodBase.GetCurrentMethod().Name)

    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements dalnoNex.IDAO.IRelations.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        Try
            ' The enumerator is given this collection's own _Items, so relations added or deleted
            ' during a For Each change what it reads.
            Return New NetRelationsEnumerator(_Items)
        Catch ex As Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
        End Try
    End Function

    Public Sub New()
        Dim loVBACollectionFactory As New VBACollectionFactory.CollectionFactory
        ' Every member reads _Items without a Nothing check, so it has to be set here.
        _Items = loVBACollectionFactory.NewVBACollection
    End Sub

End Class
End Namespace
