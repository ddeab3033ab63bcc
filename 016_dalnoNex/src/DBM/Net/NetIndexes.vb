' Keeps named collections of index and property objects, each held in a VBA.Collection keyed by
' the object's Name. Enumerators walk these collections, turning zero-based .NET positions into
' the collection's one-based ones. NetIndexes subscribes to four events of every NetIndex it
' appends and re-raises them with the same arguments, dropping those subscriptions when the index
' is deleted or its append fails. NetProperties stores NetProperty copies of the properties handed
' to it and raises its own append and delete events only after the collection has changed. Most
' members wrap failures in a new Exception whose message names the method and carries the inner
' message.
Imports dalnoNex.IDAO

Namespace DBM.Net

    ''' <summary>
    ''' AutoDual exposes a COM class interface for late- and early-bound COM callers. The class adds
    ''' its own Index_Append and Index_Delete notifications to those it relays from each member
    ''' index.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
    Friend Class NetIndexes
        Implements System.Collections.IEnumerable
        Implements dalnoNex.IDAO.IIndexes

        ''' <summary>
        ''' Items are keyed by Name, so adding a second index under an existing key raises an error.
        ''' Numeric positions inside the collection start at 1.
        ''' </summary>
        Private _Items As VBA.Collection = _
            New VBACollectionFactory.CollectionFactory().NewVBACollection

        ''' <summary>
        ''' Raised from ehIndexFieldAppend whenever a member NetIndex reports a field added.
        ''' </summary>
        Friend Event Index_Field_Append As dalnoNex.IDAO.IIndexes.Index_Field_AppendEventHandler
        ''' <summary>
        ''' Relay target for a member index's Index_Field_Append; Append wires it up and Delete
        ''' unhooks it. Listeners on this collection learn of field changes without subscribing to
        ''' each index themselves.
        ''' </summary>
        Private Sub ehIndexFieldAppend(ByVal pvsIndexName As String, ByVal pvoField As dalnoNex.IDAO.IField)

            Try
                RaiseEvent Index_Field_Append(pvsIndexName, pvoField)
                ' Pumps pending Windows Forms messages so a listening form can update before
                ' control returns to the index that raised the event. Queued handlers may run
                ' re-entrantly here.
                Windows.Forms.Application.DoEvents()

            Catch loEx As System.Exception
                ' A listener's failure becomes "Error in ehIndexFieldAppend : <listener message>"
                ' and propagates back into the raising NetIndex.
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Sub

        Friend Event Index_Field_Delete As dalnoNex.IDAO.IIndexes.Index_Field_DeleteEventHandler
        ''' <summary>
        ''' Same relay as ehIndexFieldAppend, passing the index name and the removed field's name
        ''' unchanged.
        ''' </summary>
        Private Sub ehIndexFieldDelete(ByVal pvsIndexName As String, ByVal pvsFieldName As String)

            Try
                RaiseEvent Index_Field_Delete(pvsIndexName, pvsFieldName)
                Windows.Forms.Application.DoEvents()

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Raised once per successful Append, after the index is in the collection and its events
        ''' are hooked.
        ''' </summary>
        Friend Event Index_Append As dalnoNex.IDAO.IIndexes.Index_AppendEventHandler

        ''' <summary>
        ''' Raised by Delete only after the key has been removed, so a missing name produces no
        ''' event.
        ''' </summary>
        Friend Event Index_Delete As dalnoNex.IDAO.IIndexes.Index_DeleteEventHandler

        Friend Event Index_Rename As dalnoNex.IDAO.IIndexes.Index_RenameEventHandler
        ''' <summary>
        ''' Relays a member index's rename with old and new names. The collection key stays the name
        ''' the index had when it was appended.
        ''' </summary>
        Private Sub ehIndexRename(ByVal pvsOldIndexName As String, ByVal pvsNewIndexName As String)

            Try
                RaiseEvent Index_Rename(pvsOldIndexName, pvsNewIndexName)
                Windows.Forms.Application.DoEvents()

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Sub

        Friend Event Index_Field_Rename As dalnoNex.IDAO.IIndexes.Index_Field_RenameEventHandler
        ''' <summary>
        ''' Relays a field rename inside one member index, keeping the argument order index, old
        ''' field name, new field name.
        ''' </summary>
        Private Sub ehIndexFieldRename(ByVal pvsIndexName As String, ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
            Try
                RaiseEvent Index_Field_Rename(pvsIndexName, pvsOldFieldName, pvsNewFieldName)
                Windows.Forms.Application.DoEvents()

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)
            End Try

        End Sub

        ''' <summary>
        ''' The argument must be a NetIndex; any other IIndex fails the first CType before anything
        ''' is hooked or stored, and the cast error is wrapped. Order matters: handlers are attached
        ''' first, the item is stored, and only then is Index_Append raised.
        ''' </summary>
        Public Sub Append(ByVal pvoIndex As dalnoNex.IDAO.IIndex) Implements dalnoNex.IDAO.IIndexes.Append

            Try
                AddHandler CType(pvoIndex, dalnoNex.DBM.Net.NetIndex).Index_Field_Append, AddressOf ehIndexFieldAppend
                AddHandler CType(pvoIndex, dalnoNex.DBM.Net.NetIndex).Index_Field_Delete, AddressOf ehIndexFieldDelete
                AddHandler CType(pvoIndex, dalnoNex.DBM.Net.NetIndex).Index_Rename, AddressOf ehIndexRename
                AddHandler CType(pvoIndex, dalnoNex.DBM.Net.NetIndex).Index_Field_Rename, AddressOf ehIndexFieldRename

                Try
                    ' If the store fails, for example on a duplicate name, the inner catch
                    ' detaches all four handlers so the rejected index cannot keep firing into
                    ' this collection. The message then reads "Error in Append : Error in _Append
                    ' : <collection error>".
                    _Append(pvoIndex)

                Catch
                    RemoveHandler CType(pvoIndex, dalnoNex.DBM.Net.NetIndex).Index_Field_Append, AddressOf ehIndexFieldAppend
                    RemoveHandler CType(pvoIndex, dalnoNex.DBM.Net.NetIndex).Index_Field_Delete, AddressOf ehIndexFieldDelete
                    RemoveHandler CType(pvoIndex, dalnoNex.DBM.Net.NetIndex).Index_Rename, AddressOf ehIndexRename
                    RemoveHandler CType(pvoIndex, dalnoNex.DBM.Net.NetIndex).Index_Field_Rename, AddressOf ehIndexFieldRename
                    Throw

                End Try

                ' Listeners see the index only after it is retrievable through Item and counted by
                ' Count.
                RaiseEvent Index_Append(CType(pvoIndex, dalnoNex.DBM.Net.NetIndex))

                Windows.Forms.Application.DoEvents()

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Stores without hooking events or raising Index_Append, for use inside the assembly. It
        ''' accepts any IIndex, though Exists and Delete later cast members to NetIndex.
        ''' </summary>
        Friend Sub _Append(ByVal pvoIndex As dalnoNex.IDAO.IIndex)

            Try
                _Items.Add(pvoIndex, pvoIndex.Name)

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Returns 0 for an empty collection; it is also the upper bound used by the enumerator's
        ''' MoveNext.
        ''' </summary>
        Public ReadOnly Property Count() As Integer _
            Implements dalnoNex.IDAO.IIndexes.Count

            Get
                Try
                    Return _Items.Count

                Catch loEx As System.Exception
                    Throw New System.Exception("Error in " & _
                                               reflection.methodbase.GetCurrentMethod.name & " : " & _
                                               loEx.Message)

                End Try

            End Get

        End Property

        ''' <summary>
        ''' Unhooking is best effort: if the name is not found or the item is not a NetIndex, the
        ''' inner catch swallows that. _Delete then still runs and raises the real error for an
        ''' unknown name, so Index_Delete is not raised.
        ''' </summary>
        Public Sub Delete(ByVal pvsName As String) Implements dalnoNex.IDAO.IIndexes.Delete
            Dim loIndex As dalnoNex.DBM.Net.NetIndex

            Try
                Try
                    loIndex = CType(_Items.Item(CType(pvsName, Object)), dalnoNex.DBM.Net.NetIndex)
                    RemoveHandler loIndex.Index_Field_Append, AddressOf ehIndexFieldAppend
                    RemoveHandler loIndex.Index_Field_Delete, AddressOf ehIndexFieldDelete
                    RemoveHandler loIndex.Index_Rename, AddressOf ehIndexRename
                    RemoveHandler loIndex.Index_Field_Rename, AddressOf ehIndexFieldRename

                Catch loIgnore As System.Exception

                End Try

                ' Removal uses the name as the collection key, so it must match the name the index
                ' had when appended.
                _Delete(pvsName)

                RaiseEvent Index_Delete(pvsName)

                Windows.Forms.Application.DoEvents()

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Removes by key only; callers inside the assembly that bypass Delete leave any relay
        ''' handlers attached.
        ''' </summary>
        Friend Sub _Delete(ByVal pvsName As String)

            Try
                _Items.Remove(CType(pvsName, Object))

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Sub

        Public Sub Refresh() Implements dalnoNex.IDAO.IIndexes.Refresh

        End Sub

        ''' <summary>
        ''' Linear scan comparing upper-cased names, so "PkIdx" finds an index named "PKIDX". An
        ''' empty collection returns False. Every member is cast to NetIndex during the loop.
        ''' </summary>
        Public Function Exists(ByVal pvsIndexName As String) As Boolean Implements dalnoNex.IDAO.IIndexes.Exists
            Dim lsTest As String
            Dim loIndex As dalnoNex.DBM.Net.NetIndex

            Try
                lsTest = UCase(pvsIndexName)

                For Each loIndex In _Items
                    If UCase(loIndex.Name) = lsTest Then
                        Return True

                    End If

                Next loIndex

                Return False

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Function

        ''' <summary>
        ''' A String is a key lookup. A Short or Integer is a zero-based position shifted by one for
        ''' the one-based collection: Item(0) returns the first index and Item(Count - 1) the last.
        ''' Any other type, such as a Long, returns Nothing. An unknown key or out-of-range position
        ''' raises a wrapped error.
        ''' </summary>
        Public ReadOnly Property Item(ByVal pvoIndex As Object) As dalnoNex.IDAO.IIndex Implements dalnoNex.IDAO.IIndexes.Item
            Get
                Try
                    If TypeOf pvoIndex Is String Then
                        Return CType( _
                            _Items.Item(CType(pvoIndex, String)), _
                            dalnoNex.IDAO.IIndex)

                    ElseIf TypeOf pvoIndex Is Short Or TypeOf pvoIndex Is Integer Then
                        Return CType( _
                            _Items.Item(CType(pvoIndex, Integer) + 1), _
                            dalnoNex.IDAO.IIndex)

                    Else
                        Return Nothing

                    End If

                Catch loEx As System.Exception
                    Throw New System.Exception("Error in " & _
                                               reflection.methodbase.GetCurrentMethod.name & " : " & _
                                               loEx.Message)

                End Try
            End Get
        End Property

        ''' <summary>
        ''' Each call builds a fresh enumerator over the same collection object, so For Each loops
        ''' and IIndexes callers share one path. Adding or deleting during a loop changes what the
        ''' enumerator sees.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator _
            Implements dalnoNex.IDAO.IIndexes.GetEnumerator, _
                       System.Collections.IEnumerable.GetEnumerator

            Try
                Return New dalnoNex.DBM.Net.NetIndexesEnumerator(_Items)

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Function

    End Class

    ''' <summary>
    ''' Cursor over the VBA.Collection handed in by NetIndexes.GetEnumerator, starting before the
    ''' first item.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
    Friend Class NetIndexesEnumerator
        Implements System.Collections.IEnumerator
        Implements System.IDisposable

        ''' <summary>
        ''' -1 means "before the first item"; MoveNext must be called once before Current is valid.
        ''' </summary>
        Private _Position As Integer = -1
        Private _Items As VBA.Collection

        Public Sub New(ByVal poIndexesCollection As VBA.Collection)

            _Items = poIndexesCollection

        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose

            Me.Finalize()

        End Sub


        ''' <summary>
        ''' Converts the zero-based cursor to the one-based collection: position 0 reads Item(1).
        ''' Reading before MoveNext or after it returns False raises a wrapped error.
        ''' </summary>
        Public ReadOnly Property Current() As Object _
            Implements System.Collections.IEnumerator.Current

            Get
                Try
                    Return CType(_Items.Item(_Position + 1), dalnoNex.IDAO.IIndex)

                Catch loEx As System.Exception
                    Throw New System.Exception("Error in " & _
                                               reflection.methodbase.GetCurrentMethod.name & " : " & _
                                               loEx.Message)

                End Try

            End Get

        End Property

        ''' <summary>
        ''' With two items, the first call moves to 0 and returns True (0 &lt; 2), the second moves
        ''' to 1 and returns True, and the third moves to 2 and returns False. An empty collection
        ''' returns False at once.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext

            Try
                _Position += 1

                Return _Position < _Items.Count()

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Function

        ''' <summary>
        ''' Puts the cursor back before the first item so the next MoveNext starts over.
        ''' </summary>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset

            Try
                _Position = -1

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Sub

    End Class

    ''' <summary>
    ''' Property bag for a table or field, keyed by property name. Items are always NetProperty
    ''' objects: Append wraps whatever it receives, and the PropertyCollection constructor builds
    ''' them itself.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
    Friend Class NetProperties
        Implements dalnoNex.IDAO.IProperties
        Implements System.Collections.IEnumerable

        Private _Items As VBA.Collection = _
            New VBACollectionFactory.CollectionFactory().NewVBACollection

        Friend Event Property_Append As dalnoNex.IDAO.IProperties.Property_AppendEventHandler

        ''' <summary>
        ''' Stores a new NetProperty built from the argument rather than the argument itself, so
        ''' later Name or Type changes on the caller's object do not reach the stored item.
        ''' Listeners receive that new copy.
        ''' </summary>
        Public Sub Append(ByVal pvoProperty As dalnoNex.IDAO.IProperty) _
            Implements dalnoNex.IDAO.IProperties.Append

            Dim loProperty As dalnoNex.DBM.Net.NetProperty

            Try
                'What's ia bit odd is that this does NOT dimension an IProperty or CType it. However,
                'NetProperty is an IProperty and it implements all of its methods.
                loProperty = New dalnoNex.DBM.Net.NetProperty(pvoProperty)
                ' A duplicate name raises here, before Property_Append is raised.
                _Append(loProperty)

                RaiseEvent Property_Append(loProperty)

                Windows.Forms.Application.DoEvents()

            Catch loEx As System.Exception
                Throw New System.Exception("Error in Append: " & loEx.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Takes a NetProperty directly and keys it by its current Name, raising no event.
        ''' </summary>
        Friend Sub _Append(ByVal pvoProperty As dalnoNex.DBM.Net.NetProperty)

            Try
                _Items.Add(pvoProperty, pvoProperty.Name)

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Sub

        Public ReadOnly Property Count() As Integer Implements dalnoNex.IDAO.IProperties.Count

            Get
                Try
                    Return _Items.Count

                Catch loEx As System.Exception
                    Throw New System.Exception("Error in Count: " & loEx.Message)

                End Try

            End Get

        End Property

        Friend Event Property_Delete As dalnoNex.IDAO.IProperties.Property_DeleteEventHandler

        ''' <summary>
        ''' ByRef is required by the interface. Removal happens first, so an unknown name throws and
        ''' Property_Delete is not raised.
        ''' </summary>
        Public Sub Delete(ByRef pvsPropertyName As String) Implements dalnoNex.IDAO.IProperties.Delete

            Try
                _Delete(pvsPropertyName)

                'notify NetFields instances to delete FieldProperty objects.
                RaiseEvent Property_Delete(pvsPropertyName)

                Windows.Forms.Application.DoEvents()

            Catch loEx As System.Exception
                Throw New System.Exception("Error in Delete: " & loEx.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Removes by key only, with no event.
        ''' </summary>
        Friend Sub _Delete(ByRef pvsPropertyName As String)

            Try
                'note: DBM is not going to be able to use these - it does not allow multiple 
                'tables ot share field definitions among themselves.

                _Items.Remove(CType(pvsPropertyName, Object))

            Catch loEx As System.Exception
                Throw New System.Exception("Error in " & _
                                           reflection.methodbase.GetCurrentMethod.name & " : " & _
                                           loEx.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Case-insensitive linear scan, so "Caption" matches "CAPTION". Returns False when the
        ''' collection is empty.
        ''' </summary>
        Public Function Exists(ByVal pvsPropertyName As String) As Boolean Implements dalnoNex.IDAO.IProperties.Exists
            Dim loProperty As dalnoNex.DBM.Net.NetProperty

            Try
                For Each loProperty In _Items
                    If UCase(loProperty.Name) = UCase(pvsPropertyName) Then
                        Return True

                    End If

                Next loProperty

                Return False


            Catch loEx As System.Exception
                Throw New System.Exception("Error in Exists: " & loEx.Message)

            End Try

        End Function

        ''' <summary>
        ''' Same lookup rules as NetIndexes.Item: a String is a key, a Short or Integer is
        ''' zero-based (Item(0) returns the first property), and any other type returns Nothing.
        ''' </summary>
        Public ReadOnly Property Item(ByVal pvoIndex As Object) As dalnoNex.IDAO.IProperty Implements dalnoNex.IDAO.IProperties.Item
            Get
                Try
                    If TypeOf pvoIndex Is String Then
                        Return CType( _
                            _Items.Item(CType(pvoIndex, String)), _
                            dalnoNex.IDAO.IProperty)

                    ElseIf TypeOf pvoIndex Is Short Or TypeOf pvoIndex Is Integer Then
                        Return CType( _
                            _Items.Item(CType(pvoIndex, Integer) + 1), _
                            dalnoNex.IDAO.IProperty)

                    Else
                        Return Nothing

                    End If

                Catch loEx As System.Exception
                    Throw New System.Exception("Error in Item: " & loEx.Message)

                End Try
            End Get
        End Property

        Public Sub Refresh() Implements dalnoNex.IDAO.IProperties.Refresh

            Throw New NotImplementedException(System.Reflection.MethodBase.GetCurrentMethod.Name)

        End Sub

        ''' <summary>
        ''' Each call returns a new enumerator over the live collection, not a snapshot.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator _
            Implements dalnoNex.IDAO.IProperties.GetEnumerator, _
                       System.Collections.IEnumerable.GetEnumerator

            Try
                Return New dalnoNex.DBM.Net.NetPropertiesEnumerator(_Items)

            Catch loEx As System.Exception
                Throw New System.Exception("Error in GetEnumerator: " & loEx.Message)

            End Try

        End Function

        ''' <summary>
        ''' Starts with an empty collection; the PropertyCollection overload chains here before
        ''' filling it.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies each key/value pair of an ADO.NET PropertyCollection into a text-typed
        ''' NetProperty named by the key's string form. A Nothing value fails at ToString, and that
        ''' failure is not wrapped here.
        ''' </summary>
        Public Sub New(ByVal pvoProperties As System.Data.PropertyCollection)
            Me.New()

            Dim loProperty As dalnoNex.DBM.Net.NetProperty
            Dim loProp As System.Collections.DictionaryEntry

            For Each loProp In pvoProperties

                loProperty = New dalnoNex.DBM.Net.NetProperty( _
                    loProp.Key.ToString, _
                    dalnoNex.IDAO.IDAO_Constants.DataTypeEnum.dbText, _
                    loProp.Value.ToString)

                loProperty.Value = loProp.Value.ToString

                ' Adds to the collection directly rather than through _Append, so the same
                ' name-key rule applies but no event can be raised during construction.
                _Items.Add(loProperty, loProperty.Name)

            Next loProp

        End Sub

    End Class

    ''' <summary>
    ''' Cursor over the collection handed in by NetProperties.GetEnumerator, using the same -1 start
    ''' and one-based reads as NetIndexesEnumerator.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
    Friend Class NetPropertiesEnumerator
        Implements System.Collections.IEnumerator
        Implements System.IDisposable

        Private _Position As Integer = -1
        Private _Items As VBA.Collection

        Public Sub New(ByVal pvoPropertiesCollection As VBA.Collection)

            _Items = pvoPropertiesCollection

        End Sub

        ''' <summary>
        ''' Clears the reference to the collection, so Current and MoveNext fail with wrapped errors
        ''' after Dispose.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            _Items = Nothing

            System.GC.Collect()

        End Sub


        ''' <summary>
        ''' Position 0 reads Item(1); before the first MoveNext or past the end this raises a
        ''' wrapped error.
        ''' </summary>
        Public ReadOnly Property Current() As Object _
            Implements System.Collections.IEnumerator.Current

            Get
                Try
                    Return CType(_Items.Item(_Position + 1), dalnoNex.IDAO.IProperty)

                Catch loEx As System.Exception
                    Throw New System.Exception("Error in Current: " & loEx.Message)

                End Try

            End Get

        End Property

        ''' <summary>
        ''' Advances first, then reports whether the new position is below Count; with one item, the
        ''' first call returns True and the second False.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext

            Try
                _Position += 1

                Return _Position < _Items.Count()

            Catch loEx As System.Exception
                Throw New System.Exception("Error in MoveNext: " & loEx.Message)

            End Try

        End Function

        ''' <summary>
        ''' Returns the cursor to before the first item.
        ''' </summary>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset

            Try
                _Position = -1

            Catch loEx As System.Exception
                Throw New System.Exception("Error in Reset: " & loEx.Message)

            End Try

        End Sub

    End Class

    ''' <summary>
    ''' A single named, typed value. Inherited is set only by the constructors, since its property
    ''' has no setter.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
    Friend Class NetProperty
        Implements dalnoNex.IDAO.IProperty

        ''' <summary>
        ''' Written only in constructors: copied from the source property or taken from pvbDDL.
        ''' </summary>
        Private _Inherited As Boolean = False
        Private _Name As String = ""
        ''' <summary>
        ''' Stays dbTypeNotSet unless a constructor or the Type setter supplies a type.
        ''' </summary>
        Private _Type As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum = dalnoNex.IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet
        Private _Value As Object = ""

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies each of the four values from another IProperty. Inherited is assigned to the
        ''' field because its property is read-only. Value is copied as the same object reference
        ''' the source returns.
        ''' </summary>
        Public Sub New(ByVal pvoProperty As dalnoNex.IDAO.IProperty)
            'Source sets these directly. Full property constructors are used in DBM,
            'which only deals with tables and fields.
            Me.New()

            Try
                _Inherited = pvoProperty.Inherited
                Me.Name = pvoProperty.Name
                Me.Type = pvoProperty.Type
                Me.Value = pvoProperty.Value

            Catch loEx As System.Exception
                Throw New System.Exception("Error in New: " & loEx.Message)

            End Try

        End Sub

        ''' <summary>
        ''' NetProperties uses this overload with dbText and the entry's string value, leaving
        ''' Inherited False.
        ''' </summary>
        Public Sub New( _
            ByVal pvsName As String, _
            Optional ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO_Constants.DataTypeEnum.dbTypeNotSet, _
            Optional ByVal pvoValue As Object = Nothing, _
            Optional ByVal pvbDDL As Boolean = False)
            ' The value is stored as its string form; a missing value leaves Value empty. pvbDDL becomes
            ' Inherited.
            Me.New()

            Try
                Me.Name = pvsName
                Me.Type = pveType
                ' An integer 5 is stored as "5", so Value read back is a String rather than the
                ' original type.
                If pvoValue IsNot Nothing Then Me.Value = pvoValue.ToString
                _Inherited = pvbDDL

            Catch loEx As System.Exception
                Throw New System.Exception("Error in CNetProperty.New(): " & loEx.Message)

            End Try

        End Sub

        Public ReadOnly Property Inherited() As Boolean Implements dalnoNex.IDAO.IProperty.Inherited
            Get
                Return _Inherited

            End Get

        End Property

        ''' <summary>
        ''' Plain field accessor with no validation; changing Name after the property is in a
        ''' NetProperties does not change its collection key.
        ''' </summary>
        Public Property Name() As String Implements dalnoNex.IDAO.IProperty.Name
            Get
                Return _Name
            End Get

            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        Public Property Type() As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum Implements dalnoNex.IDAO.IProperty.Type
            Get
                Return _Type
            End Get

            Set(ByVal Value As dalnoNex.IDAO.IDAO_Constants.DataTypeEnum)
                _Type = Value
            End Set
        End Property

        ''' <summary>
        ''' Accepts any object with no conversion, unlike the constructor, which stores the string
        ''' form.
        ''' </summary>
        Public Property Value() As Object Implements dalnoNex.IDAO.IProperty.Value
            Get
                Return _Value
            End Get

            Set(ByVal Value As Object)
                _Value = Value
            End Set
        End Property

    End Class

End Namespace
