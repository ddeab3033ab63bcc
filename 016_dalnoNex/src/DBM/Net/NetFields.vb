' Keeps a keyed collection of fields for the Net provider and passes field-level changes up to
' whoever holds the collection. Append wraps each incoming field in a NetField, subscribes to that
' wrapper's property-append, property-delete and rename events, stores it under its name, then
' raises Field_Append. Those field events come back through the private eh handlers and are raised
' again from this class. Delete unsubscribes before removing. NetFieldsEnumerator walks the same
' collection object by position, turning its 1-based indexing into the usual -1-start enumerator
' protocol.
Imports dalnoNex.IDAO
Imports dalnoNex.IDAO.IDAO_Constants
Namespace DBM.Net
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class NetFields
    Implements IFields
    Implements System.Collections.IEnumerable

    Public Sub New()
        MyBase.New()
        ' The collection must exist before any other member runs, since Append, Count, Item,
        ' Exists and GetEnumerator all read _Items without a null check.
        _Items = (New VBACollectionFactory.CollectionFactoryClass).NewVBACollection
    End Sub

#Region "Field_Property_Append Event"
    Friend Event Field_Property_Append As IFields.Field_Property_AppendEventHandler
    ''' <summary>
    ''' Relays a property append from one contained field. The CType to NetProperty throws for any
    ''' other IProperty implementation. That error is rethrown as a new Exception whose message is
    ''' "Error in ehFieldPropertyAppend : " followed by the original message.
    ''' </summary>
    Private Sub ehFieldPropertyAppend(ByVal pvsFieldName As String, ByVal pvoProperty As IProperty)
        'NetFields incoming event
        Try
            RaiseEvent Field_Property_Append(pvsFieldName, CType(pvoProperty, NetProperty))
            ' DoEvents processes pending Windows Forms messages, so UI that reacts to the event
            ' can update before control returns to the field that raised it.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Field_Property_Delete Event"
    Friend Event Field_Property_Delete As IFields.Field_Property_DeleteEventHandler
    Private Sub ehFieldPropertyDelete(ByVal pvsFieldName As String, ByVal pvsPropertyName As String)
        'NetField incoming event
        Try
            RaiseEvent Field_Property_Delete(pvsFieldName, pvsPropertyName)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Field_Append Event"
    Friend Event Field_Append As IFields.Field_AppendEventHandler
    ''' <summary>
    ''' The handlers are attached before _Append, so a failed add (duplicate name, for instance)
    ''' leaves the wrapper subscribed but unstored. The event carries the caller's original field,
    ''' not the NetField wrapper.
    ''' </summary>
    Public Sub Append(ByVal pvoField As IField) Implements IFields.Append
        Dim ldbFields As NetField
        Try
            'Wrap provider Field in interface Field.
            ldbFields = New NetField(pvoField)
            AddHandler ldbFields.Field_Property_Append, AddressOf ehFieldPropertyAppend
            AddHandler ldbFields.Field_Property_Delete, AddressOf ehFieldPropertyDelete
            AddHandler ldbFields.Field_Rename, AddressOf ehFieldRename
            _Append(ldbFields)
            'Raise Field append event.
            RaiseEvent Field_Append(pvoField)
            'Allows objects to handle events.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Friend entry point that stores an already-wrapped field without wiring handlers or raising
    ''' Field_Append. Any object that is not a NetField fails the CType and is rethrown as an "Error
    ''' in _Append" exception. Adding a second item under a name already used as a key also fails.
    ''' </summary>
    Friend Sub _Append(ByVal pvoField As IField)
        Try
            Me._Items.Add(CType(pvoField, NetField), pvoField.Name)
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Count Property"
    Public ReadOnly Property Count() As System.Int32 Implements IFields.Count
        Get
            Try
                Return _Items.Count
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Get
    End Property
#End Region

#Region "Field_Delete Event"
    Friend Event Field_Delete As IFields.Field_DeleteEventHandler
    Public Sub Delete(ByVal pvsName As String) Implements IFields.Delete
        Dim ldbField As NetField
        Try
            ' The inner Try swallows a failed lookup or unsubscribe, so Remove is still attempted.
            ' For an unknown name Remove fails as well, the outer handler rethrows, and
            ' Field_Delete is not raised.
            Try
                ldbField = _Items.Item(pvsName)
                RemoveHandler ldbField.Field_Property_Append, AddressOf ehFieldPropertyAppend
                RemoveHandler ldbField.Field_Property_Delete, AddressOf ehFieldPropertyDelete
                RemoveHandler ldbField.Field_Rename, AddressOf ehFieldRename
            Catch ex As Exception
            End Try
            'Native delete field.
            Me._Items.Remove(pvsName)
            'Raise Field delete event.
            RaiseEvent Field_Delete(pvsName)
            'Allows objects to handle events.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Field_Rename Event"
    Friend Event Field_Rename As IFields.Field_RenameEventHandler
    Private Sub ehFieldRename(ByVal pvsOldFieldName As String, ByVal pvsNewFieldName As String)
        'NetFields incoming event
        Try
            RaiseEvent Field_Rename(pvsOldFieldName, pvsNewFieldName)
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Exists Property"
    ''' <summary>
    ''' A linear scan comparing upper-cased names, so "Id", "ID" and "id" all match. An empty
    ''' collection returns False. Fields stored without a key are still found here because each
    ''' item's Name is compared.
    ''' </summary>
    Public ReadOnly Property Exists(ByVal pvsFieldName As String) As System.Boolean
        Get
            Dim lvsName As String
            Dim litem As NetField
            Try
                lvsName = UCase(pvsFieldName)
                For Each litem In _Items
                    If UCase(litem.Name) = lvsName Then
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Get
    End Property
#End Region

#Region "Item Property"
    Default Public ReadOnly Property Item(ByVal pvoIndex As Object) As IField Implements IFields.Item
        Get
            'Return the collection item based on the passed index
            'This index can be either a string (the name of the field in this collection)
            'or a numeric value of the position of the field in the ordered collection of fields
            Try
                ' String indexes are collection keys. Int16 and Int32 indexes are treated as
                ' 0-based, so Item(0) returns collection item 1. Any other numeric type, such as
                ' Int64 or Double, falls to the Else branch and returns Nothing rather than
                ' failing.
                If TypeOf pvoIndex Is String Then
                    Return Me._Items.Item(CStr(pvoIndex))
                ElseIf TypeOf pvoIndex Is Int16 Or TypeOf pvoIndex Is Int32 Then
                    'If an index number has been passed, increment the index number as
                    'the passed index is 0 based and the collection is 1 based
                    Return Me._Items.Item(CInt(pvoIndex) + 1)
                Else
                    'If we get here, the passed index was of invalid type
                    Return Nothing
                End If
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Get
    End Property
#End Region

    Public Property Items() As VBA.Collection Implements IFields.Items
        Get
            Return _Items
        End Get
        Set(ByVal value As VBA.Collection)
            ' Replacing the collection leaves handlers on fields in the old collection attached,
            ' so those fields can still raise events through this object.
            _Items = value
        End Set
    End Property
    Private WithEvents _Items As VBA.Collection

    Public Sub Refresh() Implements IFields.Refresh
        Throw New System.NotImplementedException(System.Reflection.MethodBase.GetCurrentMethod.Name)
    End Sub

    ''' <summary>
    ''' The enumerator holds a reference to the live _Items object, so adds or removes during a For
    ''' Each change what it sees.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IFields.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        Try
            Return New NetFieldsEnumerator(_Items)
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
End Class
''' <summary>
''' Position-based enumerator over a VBA.Collection that converts the 0-based enumerator position to
''' the collection's 1-based index.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class NetFieldsEnumerator
    Implements System.Collections.IEnumerator
    Implements IDisposable

    Public Sub New(ByVal pvoFieldsCollection As VBA.Collection)
        MyBase.New()
        _Items = pvoFieldsCollection
    End Sub

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Finalize()
    End Sub

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                ' Valid only after MoveNext returns True. Before the first MoveNext, position -1
                ' maps to item 0, which the collection rejects, and the error is rethrown.
                Return CType(_Items.Item(_Position + 1), IField)
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Try
            _Position += 1
            ' With Count = 2: the first MoveNext gives 0 < 2 (True, item 1), the second 1 < 2
            ' (True, item 2), the third 2 < 2 (False). An empty collection returns False on the
            ' first call.
            Return _Position < _Items.Count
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

    ''' <summary>
    ''' -1 means the enumerator is before the first element. Reset restores this value, so
    ''' enumeration can restart.
    ''' </summary>
    Private _Position As Int32 = -1
    Private _Items As VBA.Collection
End Class
End Namespace
