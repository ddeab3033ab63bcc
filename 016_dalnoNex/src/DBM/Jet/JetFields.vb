' Exposes a belleLia8d.DFields collection through the IDAO.IFields interface and lets callers walk
' it with For Each. JetFields holds the wrapped collection and forwards Append, Count, Delete,
' Item and Refresh to it. On the way in it unwraps JetField arguments, and on the way out it wraps
' each returned DField in a new JetField. GetEnumerator hands the same collection to
' JetFieldsEnumerator, which keeps its own cursor over it. Each forwarded call catches any failure
' and rethrows a plain Exception whose message names the member, followed by the underlying
' message.
Option Explicit

Imports System
Imports belleLia8d
Imports System.Runtime.InteropServices
Imports dalnoNex.IDAO
Imports dalnoNex.DBM
Imports System.Collections

Namespace DBM.Jet
    <ClassInterfaceAttribute(ClassInterfaceType.AutoDual)> _
    Class JetFields
        Implements dalnoNex.IDAO.IFields
        ''' <summary>
        ''' The wrapped collection. It stays Nothing when the parameterless constructor is used, and
        ''' then every forwarding member fails inside its Try and reports with its own error prefix.
        ''' </summary>
        Private _Fields As belleLia8d.DFields

        Friend Event Field_Append As IDAO.IFields.Field_AppendEventHandler
        ''' <summary>
        ''' The argument must be a JetField, because the underlying DField is taken from its _Field.
        ''' Any other IField implementation fails the cast and surfaces as an "Error in Append(): "
        ''' exception.
        ''' </summary>
        Public Sub Append(ByVal pvoField As IDAO.IField) Implements IDAO.IFields.Append
            Try
                _Fields.Append(CType(pvoField, JetField)._Field)
            Catch ex As Exception
                Throw New Exception("Error in Append(): " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Count() As Integer Implements IDAO.IFields.Count
            Get
                Try
                    Return _Fields.Count
                Catch ex As Exception
                    Throw New Exception("Error in Count() get: " & ex.Message)
                End Try
            End Get
        End Property

        Friend Event Field_Delete As IDAO.IFields.Field_DeleteEventHandler
        Public Sub Delete(ByVal pvsName As String) Implements IDAO.IFields.Delete
            Try
                _Fields.Delete(pvsName)
            Catch ex As Exception
                Throw New Exception("Error in Delete(): " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Exists(ByVal pvsFieldName As String) As Boolean
            Get
                Throw New NotImplementedException("Exists() get")
            End Get
        End Property

        ''' <summary>
        ''' The index is passed unchanged to the wrapped collection's default member, so whatever
        ''' key types that member accepts apply here. Each get builds a new JetField around the
        ''' DField it returns.
        ''' </summary>
        Public ReadOnly Property Item(ByVal pvoIndex As Object) As IDAO.IField Implements IDAO.IFields.Item
            Get
                Dim pField As belleLia8d.DField
                Dim pJetField As JetField

                Try
                    pField = _Fields(pvoIndex)
                    pJetField = New JetField(pField)
                    Item = pJetField
                Catch ex As Exception
                    Throw New Exception("Error in Item() get: " & ex.Message)
                End Try
            End Get
        End Property

        Friend Event Field_Property_Append As IDAO.IFields.Field_Property_AppendEventHandler
        Friend Event Field_Property_Delete As IDAO.IFields.Field_Property_DeleteEventHandler
        Friend Event Field_Rename As IDAO.IFields.Field_RenameEventHandler


        Public Property Items() As VBA.Collection Implements IDAO.IFields.Items
            Get
                Throw New NotImplementedException("Items() get")
            End Get
            Set(ByVal Value As VBA.Collection)
                Throw New NotImplementedException("Items() set")
            End Set
        End Property

        Public Sub Refresh() Implements IDAO.IFields.Refresh
            Try
                _Fields.Refresh()
            Catch ex As Exception
                Throw New Exception("Error in Refresh(): " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' DispId -4 is the COM DISPID_NEWENUM slot. The EnumeratorToEnumVariantMarshaler turns the
        ''' returned IEnumerator into an IEnumVARIANT, so COM clients can iterate the collection
        ''' with For Each.
        ''' </summary>
        <DispId(-4)> _
        Public Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler,CustomMarshalers,Version=2.0.0.0, Culture=Neutral, PublicKeyToken=b03f5f7f11d50a3a")> System.Collections.IEnumerator Implements IDAO.IFields.GetEnumerator
            Try
                GetEnumerator = New JetFieldsEnumerator(_Fields)
            Catch ex As Exception
                Throw New Exception("Error in GetEnumerator(): " & ex.Message)
            End Try
        End Function

        Public Sub New()
            _Fields = Nothing
        End Sub
        ''' <summary>
        ''' Stores a reference to the given collection. The chained Me.New() runs first and sets the
        ''' field to Nothing before the assignment.
        ''' </summary>
        Public Sub New(ByRef pFields As belleLia8d.DFields)
            Me.New()
            Try
                _Fields = pFields
            Catch ex As Exception
                Throw New Exception("Error in New(field): " & ex.Message)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Cursor over a DFields collection that yields a fresh JetField for the current position. It
    ''' takes no snapshot, so the collection's live Count decides where iteration stops.
    ''' </summary>
    <ClassInterfaceAttribute(ClassInterfaceType.AutoDual)> _
    Class JetFieldsEnumerator
        Implements System.Collections.IEnumerator, System.IDisposable
        ''' <summary>
        ''' Starts before the first item, so MoveNext must be called before Current is read. Reading
        ''' Current first passes -1 to the collection's Item, and whatever error that raises comes
        ''' back wrapped as "Error in Current() get: ".
        ''' </summary>
        Private _Position As Integer = -1
        Private _Items As DFields

        Public Sub New(ByVal poFieldsCollection As belleLia8d.DFields)
            Try
                _Items = poFieldsCollection
            Catch ex As Exception
                Throw New Exception("Error in New(): " & ex.Message)
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Finalize()

        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                Dim pField As DField
                Dim pJetField As JetField

                Try
                    pField = _Items.Item(_Position)
                    pJetField = New JetField(pField)
                    Current = pJetField
                Catch ex As Exception
                    Throw New Exception("Error in Current() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Try
                ' Advances first and then compares with the current Count. With 3 fields the calls
                ' return True at positions 0, 1 and 2 and False at 3, and an empty collection
                ' returns False on the first call.
                _Position = _Position + 1
                MoveNext = (_Position < _Items.Count)
            Catch ex As Exception
                Throw New Exception("Error in MoveNext(): " & ex.Message)
            End Try
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            Try
                ' Moves back before the first item so the next MoveNext lands on position 0.
                _Position = -1
            Catch ex As Exception
                Throw New Exception("Error in Reset(): " & ex.Message)
            End Try
        End Sub
    End Class
End Namespace
