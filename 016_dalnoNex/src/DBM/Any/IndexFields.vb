Option Strict Off
Option Explicit On

Imports belleLia.DAO

Namespace DBM.Any
''' <summary>
''' Holds index fields in a VBA.Collection and exposes them through zero-based positions. Every
''' wrapped failure is rethrown as a plain System.Exception that keeps only the message. For
''' example, a failure in the Item getter surfaces as "Error in get_Item : " followed by the
''' original text, so callers cannot catch by the original exception type.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Friend Class IndexFields
	Implements dalnoNex.IDAO.IFields, System.Collections.IEnumerable
	
	'**********************************************************************
	'
	' Any Version:  Database-specific implementation of the Fields class.
	'               This class will proxy to the underlying database's API.
	'
    '**********************************************************************

    Private WithEvents _Items As VBA.Collection
    Private Event Field_Property_Append As dalnoNex.IDAO.IFields.Field_Property_AppendEventHandler
    Private Event Field_Property_Delete As dalnoNex.IDAO.IFields.Field_Property_DeleteEventHandler


    ' Field Collection
    Public Property Items() As VBA.Collection Implements dalnoNex.IDAO.IFields.Items
        Get
            Return _Items
        End Get
        Set(ByVal Value As VBA.Collection)
            _Items = Value

        End Set
    End Property

    ' Collection Events
    Friend Event Field_Append(ByVal pvoField As dalnoNex.IDAO.IField)
    Friend Event Field_Rename(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
    Friend Event Field_Delete(ByVal pvsFieldName As String)


    ' Field Collection Methods
    Private Sub ehField_Rename(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
        Dim loError As System.Exception

        Try
            RaiseEvent Field_Rename(pvsOldFieldName, pvsNewFieldName)
            ' DoEvents processes pending window messages before returning, so other handlers,
            ' including ones that change this collection, can run at this point.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub

        Catch loError
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
        End Try

    End Sub
    ' Appends an item
    Public Sub Append(ByVal pvoField As dalnoNex.IDAO.IField) Implements dalnoNex.IDAO.IFields.Append
        Dim loError As System.Exception

        Try
            ' The cast fails for any IField that is not an IndexField, and then the item is
            ' neither added nor announced. Items are added without a key.
            _Items.Add(CType(pvoField, IndexField))
            ' The event fires only after the add succeeded, so handlers already see the new field
            ' in Count and in enumeration.
            RaiseEvent Field_Append(pvoField)
            System.Windows.Forms.Application.DoEvents()
            Exit Sub

        Catch loError
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
        End Try

    End Sub
    ' Count of items
    Public ReadOnly Property Count() As Integer Implements dalnoNex.IDAO.IFields.Count
        Get
            Return _Items.Count
        End Get
    End Property

    ' Deletes an item by name
    Public Sub Delete(ByVal pvsName As String) Implements dalnoNex.IDAO.IFields.Delete
        Dim loError As System.Exception

        Try
            ' If nothing matches the name, Remove throws and Field_Delete is not raised.
            _Items.Remove(FindIndex(pvsName))
            RaiseEvent Field_Delete(pvsName)
            System.Windows.Forms.Application.DoEvents()
            Exit Sub

        Catch loError
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
        End Try

    End Sub

    ' Returns the one-based position of the item with the given name, or 0 if none matches
    Private Function FindIndex(ByVal pvsName As String) As Integer
        Dim liIndex As Integer
        For liIndex = 1 To _Items.Count
            If (_Items.Item(liIndex).Name = pvsName) Then
                Return liIndex
            End If
        Next liIndex
        Return 0
    End Function

    ' Checks for the existence of an item
    Public ReadOnly Property Exists(ByVal pvsFieldName As String) As Boolean
        Get
            Dim loField As Field
            Dim loError As System.Exception

            Try
                ' This is a linear scan comparing Name, and an empty collection gives False.
                For Each loField In _Items
                    If (loField.Name = pvsFieldName) Then
                        Exists = True
                        Exit Property
                    End If
                Next loField

                Exists = False

                Exit Property

            Catch loError
                Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
            End Try
        End Get

    End Property

    ' Retrieves an item by index or String
    Public ReadOnly Property Item(ByVal pvoIndex As Object) As dalnoNex.IDAO.IField Implements dalnoNex.IDAO.IFields.Item
        Get
            Dim loError As System.Exception

            Try
                ' A String is matched against each item's Name, while Int16 and Int32 are
                ' zero-based positions. Any other type, such as Long or Byte, yields Nothing
                ' rather than an error.
                If (TypeOf pvoIndex Is String) Then
                    Item = CType(_Items.Item(FindIndex(CStr(pvoIndex))), IndexField)
                ElseIf (TypeOf pvoIndex Is Int16) Or (TypeOf pvoIndex Is Int32) Then
                    ' The collection is one-based, so Item(0) reads element 1 and Item(Count - 1)
                    ' reads the last element.
                    Item = CType(_Items.Item(CInt(pvoIndex) + 1), IndexField)
                Else
                    Item = Nothing
                End If

                Exit Property

            Catch loError
                Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
            End Try

        End Get
    End Property

    ' Refresh the collection (only valid for TableDefs.Fields and Parameters)
    Public Sub Refresh() Implements dalnoNex.IDAO.IFields.Refresh

        Throw New System.NotImplementedException(System.Reflection.MethodBase.GetCurrentMethod.Name)

    End Sub
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator, dalnoNex.IDAO.IFields.GetEnumerator
        ' The enumerator receives this same collection instance, so adds or deletes made during a
        ' loop are visible to it.
        Return New dalnoNex.DBM.Any.IndexFieldsEnumerator(_Items)
    End Function

    ' Initialize the Fields Collection
    Public Sub New()
        Dim loFactory As New VBACollectionFactory.CollectionFactory
        _Items = loFactory.NewVBACollection()
    End Sub

    ' Initializes the Fields Collection to the Fields of a TableDef
    Public Sub New(ByVal pvoFields As Fields)
        ' This must run first, because the parameterless constructor creates _Items, which the
        ' loop below adds to.
        Me.New()
        Dim liIndex As Integer
        Dim loError As System.Exception

        Try
            ' Source positions are zero-based, and an empty Fields adds nothing. Items are stored
            ' as they come, without the IndexField cast that Append applies.
            For liIndex = 0 To pvoFields.Count - 1
                _Items.Add(pvoFields(liIndex))
            Next liIndex
            Exit Sub

        Catch loError
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
        End Try

    End Sub

End Class

''' <summary>
''' _Position is zero-based and starts at -1, before the first item.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Friend Class IndexFieldsEnumerator
    Implements System.Collections.IEnumerator, System.IDisposable

    '**************************************************************************
    '
    ' Any Version:  This class provides a standard implementation of the
    '               IEnumerator interface against a VBA Collection object.
    '
    '**************************************************************************

    Private _Position As Integer = -1
    Private _Items As VBA.Collection

    Public Sub New(ByVal pvoFieldsCollection As VBA.Collection)
        _Items = pvoFieldsCollection
    End Sub

    ' Dispose method required by IDisposable interface
    Public Sub Dispose() Implements System.IDisposable.Dispose
        _Items = Nothing
        GC.Collect()
    End Sub

    ' Current item (enumerator's default item)
    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Dim loError As System.Exception

            Try
                ' This converts the zero-based position to the collection's one-based index. After
                ' the first MoveNext, _Position is 0 and element 1 is returned. Reading before
                ' MoveNext asks for element 0 and throws.
                Current = CType(_Items.Item(_Position + 1), IndexField)
                Exit Property

            Catch loError
                Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
            End Try
        End Get
    End Property

    ' Move to next item
    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        '----------------------------------
        ' MoveNext method (required by IEnumerator interface)
        '----------------------------------

        Try
            ' The position advances before the test, so the first call moves from -1 to 0 and
            ' returns True only if at least one item exists.
            _Position = _Position + 1
            MoveNext = _Position < _Items.Count
            Exit Function

        Catch loError As System.Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
        End Try
    End Function

    ' Reset back to the beginning of the collection
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        '----------------------------------
        ' Reset method (required by IEnumerator interface)
        '----------------------------------

        Try
            _Position = -1
            Exit Sub

        Catch loError As System.Exception
            Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & loError.Message)
        End Try
    End Sub
End Class
End Namespace
