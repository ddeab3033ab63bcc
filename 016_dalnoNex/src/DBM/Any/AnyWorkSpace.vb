' Provides name-keyed containers for relation fields and for relations, each backed by a
' VBA.Collection and paired with an enumerator that walks that same collection by position. Items
' are stored under their Name as the key. Item accepts either that string key or a zero-based
' Short or Integer index, which is shifted by one into the collection's one-based numbering.
' Relations raises Relation_Append after a successful add and Relation_Delete after a successful
' removal, then calls DoEvents. Every failure is rethrown as a plain Exception whose message
' starts with the failing method's name.
Imports dalnoNex.IDAO

Namespace DBM.Any

    ''' <summary>
    ''' Holds RelationField objects keyed by field name; the backing collection is created in the
    ''' parameterless constructor through the collection factory, so every constructor path has a
    ''' collection before first use.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
    Friend Class RelationFields
        Implements IFields
        Implements System.Collections.IEnumerable


        Friend Event Field_Property_Append As IFields.Field_Property_AppendEventHandler
        Friend Event Field_Property_Delete As IFields.Field_Property_DeleteEventHandler
        Private WithEvents _Items As VBA.Collection

        ''' <summary>
        ''' The setter replaces the backing collection wholesale; enumerators created earlier keep
        ''' iterating the collection they were given.
        ''' </summary>
        Public Property Items() As VBA.Collection Implements IFields.Items
            Get
                Return _Items
            End Get
            Set(ByVal Value As VBA.Collection)
                _Items = Value
            End Set
        End Property

        Friend Event Field_Append As IFields.Field_AppendEventHandler
        Friend Event Field_Rename As IFields.Field_RenameEventHandler
        Friend Event Field_Delete As IFields.Field_DeleteEventHandler

        ''' <summary>
        ''' The key is the field's Name, so appending a second field with an existing name makes Add
        ''' fail. The cast also fails for any IField that is not a RelationField. Either failure
        ''' comes back as a generic Exception, losing the original exception type.
        ''' </summary>
        Public Sub Append(ByVal pvoField As IField) Implements IFields.Append
            Try
                _Items.Add(CType(pvoField, RelationField), pvoField.Name)
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Count() As Integer Implements IFields.Count
            Get
                Return _Items.Count
            End Get
        End Property

        ''' <summary>
        ''' Removal is by key only; a name that was never added makes Remove fail, and that error is
        ''' rewrapped.
        ''' </summary>
        Public Sub Delete(ByVal pvsName As String) Implements IFields.Delete
            Try
                _Items.Remove(pvsName)
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' A linear scan comparing names ordinally and ignoring case, so "ID" matches a field named
        ''' "id"; its cost grows with the number of fields.
        ''' </summary>
        Public ReadOnly Property Exists(ByVal pvsFieldName As String) As Boolean
            Get
                Try
                    For Each oFld As Field In _Items
                        If String.Equals(oFld.Name, pvsFieldName, StringComparison.OrdinalIgnoreCase) Then
                            Return True
                        End If
                    Next
                    Return False

                Catch enumEx As Exception
                    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & enumEx.Message)
                End Try
            End Get
        End Property


        ''' <summary>
        ''' A String looks up by key, and a Short or Integer is taken as zero-based, so index 0
        ''' reads collection item 1. Any other index type, such as Long or Byte, returns Nothing
        ''' instead of throwing.
        ''' </summary>
        Public ReadOnly Property Item(ByVal pvoIndex As Object) As IField Implements IFields.Item
            Get
                Try
                    If TypeOf pvoIndex Is String Then
                        Return CType(_Items(CType(pvoIndex, String)), RelationField)
                    End If

                    If TypeOf pvoIndex Is Short Or TypeOf pvoIndex Is Integer Then
                        Return CType(_Items(CInt(pvoIndex) + 1), RelationField)
                    End If

                    Return Nothing
                Catch ex As Exception
                    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Always throws InvalidOperationException, using the method name as the message.
        ''' </summary>
        Public Sub Refresh() Implements IFields.Refresh
            Throw New InvalidOperationException(System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Sub

        ''' <summary>
        ''' Passes the current backing collection to the enumerator, so the enumerator and this
        ''' object hold the same collection.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IFields.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
            Return New AnyRelationFieldsEnumerator(Items)
        End Function

        Public Sub New()
            Dim oNewFieldsFact As New VBACollectionFactory.CollectionFactory
            _Items = oNewFieldsFact.NewVBACollection
        End Sub


        ''' <summary>
        ''' Copies the source by zero-based position from 0 to Count-1 through its Item, so the
        ''' source must accept Integer indexes. Entries are appended in source order without keys,
        ''' so they are reachable here by position.
        ''' </summary>
        Public Sub New(ByVal pvoFields As IFields)
            Me.New()
            Try
                For idx As Integer = 0 To pvoFields.Count - 1
                    _Items.Add(pvoFields.Item(idx))
                Next
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Walks a VBA.Collection by zero-based position starting at -1. After the first MoveNext,
    ''' _Position is 0 and Current reads item 1. With three items, the fourth MoveNext makes
    ''' _Position 3 and returns False.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
    Friend Class AnyRelationFieldsEnumerator
        Implements System.Collections.IEnumerator
        Implements IDisposable

        Private _Position As Integer = -1
        Private _Items As VBA.Collection

        Public Sub New(ByVal pvoFieldsCollection As VBA.Collection)
            _Items = pvoFieldsCollection
        End Sub


        ''' <summary>
        ''' For Each calls Dispose when a loop over this enumerator ends, so each finished loop
        ''' drops the reference and forces a full garbage collection. Any later MoveNext or Current
        ''' fails and is rewrapped.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            _Items = Nothing
            System.GC.Collect()
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Try
                    ' Called before the first MoveNext, this reads item 0, which is outside the
                    ' one-based range, so it throws.
                    Return CType(_Items(_Position + 1), RelationField)
                Catch ex As Exception
                    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Try
                ' The position is not clamped; each further call past the end increments again and
                ' keeps returning False.
                _Position += 1
                Return _Position < _Items.Count
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try

        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Try
                _Position = -1
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try

        End Sub

    End Class

    ''' <summary>
    ''' Holds Relation objects keyed by relation name and forwards adds and deletes to listeners as
    ''' events.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
    Friend Class Relations
        Implements IDAO.IRelations

        Friend Event Relation_Rename As IDAO.IRelations.Relation_RenameEventHandler
        Friend Event Relation_Field_Append As IDAO.IRelations.Relation_Field_AppendEventHandler
        Friend Event Relation_Field_Delete As IDAO.IRelations.Relation_Field_DeleteEventHandler
        Friend Event Relation_Field_Rename As IDAO.IRelations.Relation_Field_RenameEventHandler
        Private _Items As VBA.Collection
        Friend Event Relation_Append As IDAO.IRelations.Relation_AppendEventHandler
        Friend Event Relation_Delete As IDAO.IRelations.Relation_DeleteEventHandler

        Public Sub Append(ByVal pvoRelation As IRelation) Implements IRelations.Append
            Try
                ' A duplicate name or a non-Relation object fails here, before the event is
                ' raised, so handlers only see relations that were actually stored.
                _Items.Add(CType(pvoRelation, Relation), pvoRelation.Name)

                ' Relation_Appendevent event is just forwarded.  
                RaiseEvent Relation_Append(pvoRelation)
                ' Handlers have already run synchronously at this point. DoEvents then processes
                ' pending window messages, so other UI event code may run before Append returns.
                System.Windows.Forms.Application.DoEvents()
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Count() As Integer Implements IRelations.Count
            Get
                Return _Items.Count
            End Get
        End Property


        Public Sub Delete(ByVal pvsRelationName As String) Implements IRelations.Delete
            Dim ovRelation As IRelation
            Dim vsTableName As String

            Try
                ' IRelation_Deleteevent requires IRelation_Table. Get it 
                ' before deleting this relation.  
                ovRelation = CType(_Items(pvsRelationName.ToString), IDAO.IRelation)
                vsTableName = ovRelation.Table

                _Items.Remove(pvsRelationName)

                RaiseEvent Relation_Delete(vsTableName, pvsRelationName)
                System.Windows.Forms.Application.DoEvents()

            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Same case-insensitive linear scan as RelationFields.Exists, so a name differing only in
        ''' case counts as present.
        ''' </summary>
        Public Function Exists(ByVal pvsRelationName As String) As Boolean Implements IRelations.Exists
            Try
                For Each oRelation As Relation In _Items
                    If String.Equals(oRelation.Name, pvsRelationName, StringComparison.OrdinalIgnoreCase) Then
                        Return True
                    End If
                Next
                Return False

            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IRelations.GetEnumerator
            Try
                ' The enumerator receives this object's own collection, so adds or deletes made
                ' during enumeration change what the enumerator sees.
                Return New AnyRelationsEnumerator(_Items)
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same index rules as RelationFields.Item: a String key, a zero-based Short or Integer
        ''' shifted by one, and Nothing for other types.
        ''' </summary>
        Public ReadOnly Property Item(ByVal pvoIndex As Object) As IRelation Implements dalnoNex.IDAO.IRelations.Item
            Get
                Try
                    If TypeOf pvoIndex Is String Then
                        Return CType(_Items(CType(pvoIndex, String)), Relation)
                    End If

                    If TypeOf pvoIndex Is Short Or TypeOf pvoIndex Is Integer Then
                        Return CType(_Items(CInt(pvoIndex) + 1), Relation)
                    End If

                    Return Nothing
                Catch ex As Exception
                    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Sub Refresh() Implements IRelations.Refresh
            ' Always throws NotImplementedException, using the method name as the message.
            Throw New System.NotImplementedException(System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Sub

        Public Sub New()
            Dim oNewRelationsFact As New VBACollectionFactory.CollectionFactory
            _Items = oNewRelationsFact.NewVBACollection
        End Sub
    End Class

    ''' <summary>
    ''' Works the same way as AnyRelationFieldsEnumerator, with the same -1 start and one-based
    ''' shift, but casts each element to Relation.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
    Friend Class AnyRelationsEnumerator
        Implements System.Collections.IEnumerator
        Implements IDisposable

        Private _Position As Integer = -1
        Private _Items As VBA.Collection

        Public Sub New(ByVal pvoRelationsCollection As VBA.Collection)
            _Items = pvoRelationsCollection
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            _Items = Nothing
            System.GC.Collect()
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Try
                    Return CType(_Items(_Position + 1), Relation)
                Catch ex As Exception
                    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
                End Try

            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Try
                _Position += 1
                Return _Position < _Items.Count
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try

        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Try
                _Position = -1
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().Name & " : " & ex.Message)
            End Try

        End Sub

    End Class

End Namespace
