Option Strict On


Namespace DBM.Jet


''' <summary>
''' Enumerates the recordsets of a Jet Recordsets collection.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class JetRecordsetsEnumerator
    Implements System.Collections.IEnumerator, System.IDisposable

    Private _Position As Integer = -1
    Private _Items As gInt8d.DRecordsets

    Public Sub New(ByVal poRecordsets As gInt8d.DRecordsets)
        Try
            _Items = poRecordsets
        Catch ex As Exception
            ' Only the message of the inner failure is kept. The original exception is not
            ' attached, so callers see a plain Exception whose text starts with the member name.
            Throw New Exception("Error in New(): " & ex.Message)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Finalize()
    End Sub

    '' <summary>
    ''   Gets the current element in the collection.
    '' </summary>
    '' <returns>
    ''   The current Recordset object.
    '' </returns>
    '' <remarks>
    ''   The return value is a JetRecordset object.
    '' </remarks>
    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Try
                ' Before the first MoveNext the position is -1, so reading Current fails in the
                ' engine and is rethrown as "Error in Current() get". The position is passed as an
                ' Object because the engine's default item lookup takes an Object index, either an
                ' ordinal or a name.
                Return New JetRecordset(_Items(CObj(_Position)))
            Catch ex As Exception
                Throw New Exception("Error in Current() get: " & ex.Message)
            End Try
        End Get
    End Property

    '' <summary>
    ''   Advances the iterator to the next element in the collection.
    '' </summary>
    '' <returns>
    ''   Returns 'true' if successful; 'false'
    ''   if the iterator is beyond the end of the collection.
    '' </returns>
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Try
            'must exist; increase
            _Position += 1

            ' Count is read again on every call, so the live collection decides the end. An empty
            ' collection returns false on the first call. Past the end, each further call still
            ' returns false.
            Return _Position < _Items.Count
        Catch ex As Exception
            Throw New Exception("Error in MoveNext(): " & ex.Message)
        End Try
    End Function

    '' <summary>
    ''   Sets the enumerator to its initial position, which is before the
    ''   first element in the collection.
    '' </summary>
    '' <remarks>
    ''   This does _not_ update the collection.
    '' </remarks>
    Public Sub Reset() Implements IEnumerator.Reset
        Try
            ' Only the position goes back to -1. The same engine collection is enumerated again,
            ' with any changes made in the meantime.
            _Position = -1
        Catch ex As Exception
            Throw New Exception("Error in Reset(): " & ex.Message)
        End Try
    End Sub

End Class


''' <summary>
''' Provides the Jet implementation of the <see cref="IDAO.IRelation">Relation</see> object.
''' </summary>
''' <remarks>
''' Historically, this object is Microsoft's DAO Relation object.
''' </remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class JetRelation
    Implements IDAO.IRelation

    Friend _Relation As gInt8d.DRelation = Nothing

    ''' <summary>
    ''' With this constructor _Relation stays Nothing. Every member then fails and is rethrown with
    ''' its own "Error in ..." message, because nothing here binds a relation later.
    ''' </summary>
    Public Sub New()
        'do nothing
    End Sub

    Public Sub New(ByVal pRelation As gInt8d.DRelation)
        Me.New()
        Try
            _Relation = pRelation
        Catch ex As Exception
            Throw New Exception("Error in New(relation): " & ex.Message)
        End Try
    End Sub

    '' <summary>
    ''   Get or Set characteristic of relation.
    '' </summary>
    '' <value>
    ''   One or more of the following constant expressions as needed.
    '' <list type="bullet">
    '' <item>
    ''   <term>dbRelationDontEnforce  (2) </term>
    ''   <description>
    ''     No enforcement of referential integrity.
    '' 
    ''   </description>
    ''   <seealso cref="IDAO.IRelation"/>
    ''   </item>
    '' <item>
    ''   <term>dbRelationInherited  (4) </term>
    ''   <description>
    ''     The primary and foreign tables reside in the same database. This setting
    ''     must be changed manually when either table is moved.
    '' 
    ''   </description>
    ''   <seealso cref="IDAO.IRelation"/>
    ''   </item>
    '' <item>
    ''   <term>dbRelationLeft  (16777216) </term>
    ''   <description>
    ''     A left-join query between the two tables
    '' 
    ''   </description>
    ''   <seealso cref="IDAO.IRelation"/>
    ''   </item>
    '' <item>
    ''   <term>dbRelationRight  (33554432) </term>
    ''   <description>
    ''     A right-join query between the two tables
    '' 
    ''   </description>
    ''   <seealso cref="IDAO.IRelation"/>
    ''   </item>
    '' <item>
    ''   <term>dbRelationUpdateCascade  (256) </term>
    ''   <description>
    ''     Updates to primary key fields in the primary table are automatically
    ''     updated in the foreign table.
    '' 
    ''   </description>
    ''   <seealso cref="IDAO.IRelation"/>
    ''   </item>
    '' <item>
    ''   <term>dbRelationDeleteCascade  (4096) </term>
    ''   <description>
    ''     Deleting a record in the primary table automatically deletes
    ''     related records in the foreign table.
    '' 
    ''   </description>
    ''   <seealso cref="IDAO.IRelation"/>
    ''   </item>
    '' <item>
    ''   <term>dbRelationUnique  (1) </term>
    ''   <description>
    ''     The relation between the two tables is one-to-one.
    '' 
    ''   </description>
    ''   <seealso cref="IDAO.IRelation"/>
    ''   </item>
    '' </list>
    '' </value>
    '' <remarks>
    ''   Read/write Long.
    '' </remarks>
    Public Property Attributes() As Integer Implements IDAO.IRelation.Attributes
        Get
            Try
                Return _Relation.Attributes
            Catch ex As Exception
                Throw New Exception("Error in Attributes() get: " & ex.Message)
            End Try
        End Get

        Set(ByVal Value As Integer)
            Try
                ' The value is passed to the engine unchanged, so flags must be combined before
                ' assignment. For example, dbRelationUpdateCascade Or dbRelationDeleteCascade is
                ' 256 Or 4096, which gives 4352.
                _Relation.Attributes = Value
            Catch ex As Exception
                Throw New Exception("Error in Attributes() set: " & ex.Message)
            End Try
        End Set
    End Property

    '' <summary>
    ''   Creates a new, unappended Field object.
    '' </summary>
    '' <param name="pvsName">
    ''   A String value that is a unique name in the Fields collection.
    '' </param>
    '' <param name="pveType">
    ''   A value of <see cref="IDAO.IDAO_Constants.DataTypeEnum">DataTypeEnum</see> that indicates the type of field.
    '' </param>
    '' <param name="pvlSize">
    ''   Optional for fixed-length data-type fields; required for Text and Binary
    '' data-type fields.
    '' </param>
    '' <returns>
    ''   A newly created Field object.
    '' </returns>
    '' <remarks>
    ''   Use the Append method of the owning Fields collection object to save field changes
    '' to the Fields collection.
    ''
    ''   <para>
    ''   This method returns an instance of a <see cref="IDAO.IField">Field</see> object.
    ''   </para>
    ''   <seealso cref="IDAO.IDAO_Constants.DataTypeEnum">DataTypeEnum</seealso>
    ''   <seealso cref="IDAO.IRelations">Relations Collection</seealso>
    '' </remarks>
    Public Function CreateField(Optional ByVal pvsName As String = Nothing, _
            Optional ByVal pveType As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum = dalnoNex.IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, _
            Optional ByVal pvlSize As Integer = -1) _
            As dalnoNex.IDAO.IField Implements dalnoNex.IDAO.IRelation.CreateField

        Try
            ' The defaults (Nothing name, dbTypeNotSet, size -1) go to the engine unchanged. CInt
            ' turns the enum into the engine's integer type code. The field is not appended by
            ' this call.
            Return New DBM.Jet.JetField(_Relation.CreateField(pvsName, CInt(pveType), pvlSize))
        Catch ex As Exception
            Throw New Exception("Error in CreateField(): " & ex.Message)
        End Try
    End Function

    Friend Event Relation_Field_Append As dalnoNex.IDAO.IRelation.Relation_Field_AppendEventHandler

    Friend Event Relation_Field_Delete As dalnoNex.IDAO.IRelation.Relation_Field_DeleteEventHandler

    Friend Event Relation_Field_Rename As dalnoNex.IDAO.IRelation.Relation_Field_RenameEventHandler

    Public Property Fields() As dalnoNex.IDAO.IFields Implements dalnoNex.IDAO.IRelation.Fields
        Get
            Try
                With _Relation

                    ' A new JetFields wrapper is built on every read over the relation's live
                    ' engine Fields collection.
                    Dim l As New DBM.Jet.JetFields(.Fields)

                    Return l
                End With
            Catch ex As Exception
                Throw New Exception("Error in Fields() get: " & ex.Message)
            End Try
        End Get
        Set(ByVal Value As dalnoNex.IDAO.IFields)
            ' The Fields collection can only be read through this wrapper. Assigning it always
            ' throws.
            Throw New System.NotImplementedException("Fields() set")
        End Set
    End Property

    '' <summary>
    ''   Get or Set the name of the table or linked table in the current database that
    '' contains the foreign key.
    '' </summary>
    '' <value>
    ''   A String value.
    '' </value>
    '' <remarks>
    ''   Read/write.
    ''
    ''   <seealso cref="IDAO.IRelation">Relation Object</seealso>
    ''   <seealso cref="IDAO.IRelations">Relations Collection</seealso>
    '' </remarks>
    Public Property ForeignTable() As String Implements IDAO.IRelation.ForeignTable
        Get
            Try
                Return _Relation.ForeignTable

            Catch ex As Exception
                Throw New Exception("Error in ForeignTable() get: " & ex.Message)
            End Try
        End Get

        Set(ByVal Value As String)
            Try
                ' The table name is passed to the engine as given. The engine rejects values it
                ' cannot accept, and the failure is rethrown as "Error in ForeignTable() set".
                _Relation.ForeignTable = Value

            Catch ex As Exception
                Throw New Exception("Error in ForeignTable() set: " & ex.Message)
            End Try
        End Set
    End Property

    Friend Event Relation_Rename As dalnoNex.IDAO.IRelation.Relation_RenameEventHandler

    Public Property Name() As String Implements IDAO.IRelation.Name
        Get
            Try
                Return _Relation.Name

            Catch ex As Exception
                Throw New Exception("Error in Name() get: " & ex.Message)
            End Try
        End Get

        Set(ByVal Value As String)
            Try
                ' Renaming goes straight to the engine. A duplicate or invalid name fails there
                ' and is rethrown as "Error in Name() set".
                _Relation.Name = Value

            Catch ex As Exception
                Throw New Exception("Error in Name() set: " & ex.Message)
            End Try
        End Set
    End Property

    '' <summary>
    ''   Returns a Properties collection containing all of the properties for
    '' the current relationship.
    '' </summary>
    '' <value>
    ''   A <see cref="IDAO.IProperties">Properties collection</see>.
    '' </value>
    '' <remarks>
    ''   Read-only; setting it is not supported.
    '' </remarks>
    Public Property Properties() As dalnoNex.IDAO.IProperties Implements dalnoNex.IDAO.IRelation.Properties
        Get
            Try
                ' A new JetProperties wrapper is built on every read.
                Return New DBM.Jet.JetProperties(_Relation.Properties)
            Catch ex As Exception
                Throw New Exception("Error in Properties() get: " & ex.Message)
            End Try
        End Get
        Set(ByVal Value As dalnoNex.IDAO.IProperties)
            ' Assigning Properties always throws. Read the collection and change its members
            ' instead.
            Throw New System.NotImplementedException("Properties() set")
        End Set
    End Property


    '' <summary>
    ''   Gets or sets the name of the table or linked table in the current
    ''   database that contains the primary key.
    '' </summary>
    '' <value>
    ''   A String value.
    '' </value>
    '' <remarks>
    ''   Read/write String.
    ''
    ''   <seealso cref="IDAO.IRelation">Relation Object</seealso>
    ''   <seealso cref="IDAO.IRelations">Relations Collection</seealso>
    '' </remarks>
    Public Property Table() As String Implements IDAO.IRelation.Table
        Get
            Try
                Return _Relation.Table

            Catch ex As Exception
                Throw New Exception("Error in Table() get: " & ex.Message)
            End Try
        End Get

        Set(ByVal Value As String)
            Try
                ' The primary table name is passed to the engine as given. An engine failure is
                ' rethrown as "Error in Table() set".
                _Relation.Table = Value

            Catch ex As Exception
                Throw New Exception("Error in Table() set: " & ex.Message)
            End Try
        End Set
    End Property

End Class

''' <summary>
''' Provides the Jet implementation of the <see cref="IDAO.IRelations">Relations</see> object.
''' </summary>
''' <remarks>
''' Historically, this object is Microsoft's DAO Relations object.
''' </remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class JetRelations
    Implements dalnoNex.IDAO.IRelations

    Private _Relations As gInt8d.DRelations = Nothing

    Public Sub New()
        'do nothing
    End Sub

    Public Sub New(ByVal pRelations As gInt8d.DRelations)
        Me.New()
        Try
            _Relations = pRelations
        Catch ex As Exception
            Throw New Exception("Error in New(relations): " & ex.Message)
        End Try
    End Sub

    Friend Event Relation_Append As dalnoNex.IDAO.IRelations.Relation_AppendEventHandler

    Friend Event Relation_Rename As dalnoNex.IDAO.IRelations.Relation_RenameEventHandler

    '' <summary>
    ''   Appends a <see cref="dalnoNex.IDAO.IRelation">Relation</see> object made by
    '' CreateRelation to the engine's collection.
    '' </summary>
    '' <param name="pvoRelation">
    ''   A Jet Relation object.
    '' </param>
    Public Sub Append(ByVal pvoRelation As IDAO.IRelation) Implements IDAO.IRelations.Append
        Try
            _Relations.Append(CType(pvoRelation, JetRelation)._Relation)
        Catch ex As Exception
            Throw New Exception("Error in Append(): " & ex.Message)
        End Try
    End Sub

    '' <summary>
    ''   Returns the number of objects in a collection.
    '' </summary>
    '' <value>
    ''   A Long value.
    '' </value>
    '' <remarks>
    ''   Read-only.
    '' </remarks>
    Public ReadOnly Property Count() As Integer Implements dalnoNex.IDAO.IRelations.Count
        Get
            Try
                Return _Relations.Count
            Catch ex As Exception
                Throw New Exception("Error in Count() get: " & ex.Message)
            End Try
        End Get
    End Property

    Friend Event Relation_Delete As dalnoNex.IDAO.IRelations.Relation_DeleteEventHandler

    '' <summary>
    ''   Removes a Relation object from the
    ''   <see cref="IDAO.IRelations">Relations collection</see>.
    '' </summary>
    '' <param name="pvsName">
    ''   A String value that names a Relation object to remove from
    '' the collection.
    '' </param>
    Public Sub Delete(ByVal pvsName As String) Implements dalnoNex.IDAO.IRelations.Delete
        Try
            ' The name goes straight to the engine. An unknown name fails there and is rethrown as
            ' "Error in Delete()".
            _Relations.Delete(pvsName)
        Catch ex As Exception
            Throw New Exception("Error in Delete(): " & ex.Message)
        End Try
    End Sub

    '' <summary>
    ''   Checking whether a
    '' <see cref="DBM.Jet.JetRelation">Relation object</see> exists is not supported.
    '' </summary>
    '' <param name="pvsRelationName">
    ''   A String value that names a Relation object.
    '' </param>
    '' <remarks>
    ''   Always throws a NotImplementedException.
    '' </remarks>
    Public Function Exists(ByVal pvsRelationName As String) As Boolean Implements dalnoNex.IDAO.IRelations.Exists
        ' Exists always throws, so callers have to test for a relation by other means, such as
        ' enumerating it.
        Throw New System.NotImplementedException("Exists()")
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IDAO.IRelations.GetEnumerator
        Try
            ' The enumerator shares the live engine collection rather than a snapshot. Deleting or
            ' refreshing during enumeration changes what it sees.
            Return New JetRelationsEnumerator(_Relations)
        Catch ex As Exception
            Throw New Exception("Error in GetEnumerator(): " & ex.Message)
        End Try
    End Function

    Public ReadOnly Property Item(ByVal pvoIndex As Object) As dalnoNex.IDAO.IRelation Implements dalnoNex.IDAO.IRelations.Item
        Get
            Try
                ' The index is passed to the engine unchanged, so either an ordinal or a relation
                ' name works as the engine allows. Each call returns a new wrapper.
                Return New JetRelation(_Relations.Item(pvoIndex))
            Catch ex As Exception
                Throw New Exception("Error in Item() get: " & ex.Message)
            End Try
        End Get
    End Property

    '' <summary>
    ''   Occurs when a Field object is appended to a relation.
    '' </summary>
    Friend Event Relation_Field_Append As dalnoNex.IDAO.IRelations.Relation_Field_AppendEventHandler

    '' <summary>
    ''   Occurs following deletion of a Field object from a relation.
    '' </summary>
    Friend Event Relation_Field_Delete As dalnoNex.IDAO.IRelations.Relation_Field_DeleteEventHandler

    '' <summary>
    ''   Occurs when a Field object of a relation is renamed.
    '' </summary>
    Friend Event Relation_Field_Rename As dalnoNex.IDAO.IRelations.Relation_Field_RenameEventHandler

    '' <summary>
    ''   Retrieves members from the data source for a connected collection to ensure
    '' that its members accurately reflect existing Relation objects.
    '' </summary>
    Public Sub Refresh() Implements dalnoNex.IDAO.IRelations.Refresh
        Try
            ' The engine collection is refreshed in place. Enumerators and wrappers that share it
            ' see the refreshed members.
            _Relations.Refresh()
        Catch ex As Exception
            Throw New Exception("Error in Refresh(): " & ex.Message)
        End Try
    End Sub

End Class

''' <summary>
''' Enumerates the relations of a Jet Relations collection, using the same position rules as
''' JetRecordsetsEnumerator.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class JetRelationsEnumerator
    Implements System.Collections.IEnumerator, System.IDisposable

    Private _Position As Integer = -1
    Private _Items As gInt8d.DRelations

    Public Sub New(ByVal poRelations As gInt8d.DRelations)
        Try
            _Items = poRelations
        Catch ex As Exception
            Throw New Exception("Error in New(): " & ex.Message)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Finalize()
    End Sub

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                ' This builds a new JetRelation wrapper on each read, so two reads of the same
                ' position return different wrapper instances over the same engine relation.
                Return New JetRelation(_Items(CObj(_Position)))
            Catch ex As Exception
                Throw New Exception("Error in Current() get: " & ex.Message)
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Try
            'must exist; increase
            _Position += 1

            ' The enumerator ends when the position reaches the engine's current Count. For
            ' example, with 3 relations MoveNext returns true for positions 0, 1 and 2, then
            ' false.
            Return _Position < _Items.Count
        Catch ex As Exception
            Throw New Exception("Error in MoveNext(): " & ex.Message)
        End Try
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        Try
            _Position = -1
        Catch ex As Exception
            Throw New Exception("Error in Reset(): " & ex.Message)
        End Try
    End Sub
End Class

End Namespace
