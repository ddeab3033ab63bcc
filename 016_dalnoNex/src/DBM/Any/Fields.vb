' Keeps an ordered set of field objects in a VBA Collection obtained from a COM collection
' factory, and offers lookup by name or zero-based position, append, delete and enumeration.
' Append keys each entry by the field's name, which lets Item and Delete find entries by string,
' while the copy constructor adds entries without keys. Item turns zero-based indexes into the
' collection's one-based positions, and enumeration passes the same collection to
' FieldsEnumerator, which applies the same offset. Append, Delete, Exists and Item rethrow
' failures as a plain Exception prefixed with the method name.
Imports dalnoNex.IDAO
Namespace DBM.Any
	<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
	 Friend Class Fields
        Implements IFields, System.Collections.IEnumerable
        ''' <summary>
        ''' Each constructor creates this collection, and the Items setter can replace it entirely,
        ''' which also changes what later enumerators walk.
        ''' </summary>
        Private WithEvents _Items As VBA.Collection

        Friend Event Field_Property_Append As IFields.Field_Property_AppendEventHandler
        Friend Event Field_Property_Delete As IFields.Field_Property_DeleteEventHandler

        Public Property Items() As VBA.Collection Implements IFields.Items
            Get
                Return _Items
            End Get
            Set(value As VBA.Collection)
                _Items = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
            ' The collection comes from a COM factory class, so constructing Fields requires that
            ' COM class to be registered and creatable.
            Dim lvoNewCollection As VBACollectionFactory.CollectionFactory = New VBACollectionFactory.CollectionFactoryClass()
            _Items = lvoNewCollection.NewVBACollection()
        End Sub

        Public Sub New(ByVal pvoFields As IFields)
            Me.New()

            Try
                Dim lviIndex As Integer

                ' Copies the source by position, calling its Item with 0 through Count - 1, which
                ' the Item property here maps to positions 1 through Count. The copies are added
                ' without keys, so Item and Delete by name cannot find them afterwards, while
                ' positional lookup and the name scan in Exists still reach them. The field
                ' objects are shared with the source, not cloned.
                For lviIndex = 0 To pvoFields.Count - 1
                    _Items.Add(pvoFields.Item(lviIndex))
                Next
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub

        Friend Event Field_Append As IFields.Field_AppendEventHandler

        Friend Event Field_Rename As IFields.Field_RenameEventHandler

        ''' <summary>
        ''' Adds at the end, keyed by the field's name. Duplicate names are not checked here; the
        ''' collection raises an error for a repeated key.
        ''' </summary>
        Sub Append(ByVal pvoField As IField) Implements IFields.Append
            Try
                ' The key is the name at the moment of appending. Renaming the field later does
                ' not re-key the entry, so lookups by the new name do not find it.
                _Items.Add(pvoField, pvoField.Name)
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub
        Public ReadOnly Property Count() As Integer Implements IFields.Count
            Get
                Return _Items.Count()
            End Get
        End Property

        Friend Event Field_Delete As IFields.Field_DeleteEventHandler

        Public Sub Delete(ByVal pvsName As String) Implements IFields.Delete
            Try
                ' Removes by key, so the name must match the key given at Append. A missing name
                ' raises an error in the collection, which is rethrown wrapped.
                _Items.Remove(pvsName)
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Exists(ByVal pvsFieldName As String) As Boolean
            Get
                Dim lvoField As Field
                Try
                    ' Scans the entries in order and compares names with ordinal, case-insensitive
                    ' rules, returning True at the first match. An empty collection returns False.
                    ' Each item is cast to the concrete Field class during the loop, so an entry
                    ' of another IField implementation makes the scan throw.
                    For Each lvoField In _Items
                        If String.Equals(lvoField.Name, pvsFieldName, StringComparison.OrdinalIgnoreCase) Then
                            Return True
                        End If
                    Next
                    Return False
                Catch ex As Exception
                    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property Item(ByVal pvoIndex As Object) As IField Implements IFields.Item
            Get
                Try
                    ' A string looks up by key. A Short or Integer is taken as zero-based and
                    ' shifted by one, so index 0 returns the entry at collection position 1. Any
                    ' other index type, including Long or Nothing, returns Nothing instead of
                    ' failing.
                    If TypeOf (pvoIndex) Is String Then
                        Return CType(_Items.Item(CStr(pvoIndex)), Field)
                    ElseIf TypeOf (pvoIndex) Is Short Or TypeOf (pvoIndex) Is Integer Then
                        Return CType(_Items.Item(CInt(pvoIndex) + 1), Field)
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Sub Refresh() Implements IFields.Refresh
            Throw New NotImplementedException(System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Sub
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IFields.GetEnumerator
            ' Passes the Items property, so the enumerator walks whichever collection is current
            ' when this is called.
            Return New FieldsEnumerator(Items)
        End Function
        Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
