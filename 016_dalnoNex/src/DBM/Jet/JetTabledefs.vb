' Wraps a gInt8d.DTabledefs collection behind the IDAO.ITabledefs interface and passes each call
' straight to the wrapped object. Any failure is rethrown as a plain Exception whose message names
' the member, so callers do not get the original exception type. Entries read through Item or the
' enumerator come back as new JetTabledef wrappers, while Append unwraps a JetTabledef to hand its
' inner object back to the collection. JetTabledefsEnumerator walks the same collection by
' position, so an instance built with New(pTabledefs) is needed before any member is useful.
Option Explicit On
Imports System.Runtime.InteropServices

Namespace DBM.Jet
<ClassInterface(ClassInterfaceType.AutoDual)> _
Friend Class JetTabledefs
    Implements IDAO.ITabledefs
    ''' <summary>
    ''' The wrapped collection, which every member reads; it stays Nothing when only the
    ''' parameterless constructor runs, so later calls fail inside their Try and come back as
    ''' wrapped exceptions.
    ''' </summary>
    Private _Tabledefs As gInt8d.DTabledefs = Nothing
    Public Sub New()
    End Sub
    Public Sub New(ByVal pTabledefs As gInt8d.DTabledefs)
        Me.New()
        Try
            _Tabledefs = pTabledefs
        Catch ex As Exception
            Throw New Exception("Error in New(tabledefs): " & ex.Message)
        End Try
    End Sub

    Friend Event Table_Append As IDAO.ITabledefs.Table_AppendEventHandler Implements IDAO.ITabledefs.Table_Append
    Friend Event Table_Rename As IDAO.ITabledefs.Table_RenameEventHandler Implements IDAO.ITabledefs.Table_Rename

    ''' <summary>
    ''' The argument must really be a JetTabledef, because CType to that class throws
    ''' InvalidCastException for any other ITabledef implementation, which is then rethrown with the
    ''' Append prefix.
    ''' </summary>
    Public Sub Append(ByVal proTableDef As IDAO.ITabledef) Implements IDAO.ITabledefs.Append
        Try
            _Tabledefs.Append(CType(proTableDef, JetTabledef)._Tabledef)
        Catch ex As Exception
            Throw New Exception("Error in Append(): " & ex.Message)
        End Try
    End Sub
    Public ReadOnly Property Count() As Integer Implements IDAO.ITabledefs.Count
        Get
            Try
                Return _Tabledefs.Count
            Catch ex As Exception
                Throw New Exception("Error in Count() get: " & ex.Message)
            End Try
        End Get
    End Property
    Friend Event Table_Delete As IDAO.ITabledefs.Table_DeleteEventHandler Implements IDAO.ITabledefs.Table_Delete
    Public Sub Delete(ByVal pvsName As String) Implements IDAO.ITabledefs.Delete
        Try
            _Tabledefs.Delete(pvsName)
        Catch ex As Exception
            Throw New Exception("Error in Delete(): " & ex.Message)
        End Try
    End Sub
    Public Function Exists(ByVal pvsTableDefName As String) As Boolean Implements IDAO.ITabledefs.Exists
        Throw New NotImplementedException("Exists")
    End Function
    ''' <summary>
    ''' Each call builds a fresh enumerator positioned before the first entry, so separate For Each
    ''' loops never share a position.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IDAO.ITabledefs.GetEnumerator
        Try
            Return New JetTabledefsEnumerator(_Tabledefs)
        Catch ex As Exception
            Throw New Exception("Error in GetEnumerator(): " & ex.Message)
        End Try
    End Function
    Public ReadOnly Property Item(ByVal pvoIndex As Object) As IDAO.ITabledef Implements dalnoNex.IDAO.ITabledefs.Item
        Get
            Try
                ' The index object is forwarded unchanged to the underlying Item, and every read
                ' creates a new JetTabledef, so two reads of the same entry return different
                ' wrapper instances.
                Return New JetTabledef(_Tabledefs.Item(pvoIndex))
            Catch ex As Exception
                Throw New Exception("Error in Item() get: " & ex.Message)
            End Try
        End Get
    End Property

    Friend Event Table_Field_Append As IDAO.ITabledefs.Table_Field_AppendEventHandler Implements IDAO.ITabledefs.Table_Field_Append
    Friend Event Table_Field_Delete As IDAO.ITabledefs.Table_Field_DeleteEventHandler Implements IDAO.ITabledefs.Table_Field_Delete
    Friend Event Table_Field_Rename As IDAO.ITabledefs.Table_Field_RenameEventHandler Implements IDAO.ITabledefs.Table_Field_Rename
    Friend Event Table_Field_Property_Append As IDAO.ITabledefs.Table_Field_Property_AppendEventHandler Implements IDAO.ITabledefs.Table_Field_Property_Append
    Friend Event Table_Field_Property_Delete As IDAO.ITabledefs.Table_Field_Property_DeleteEventHandler Implements IDAO.ITabledefs.Table_Field_Property_Delete
    Friend Event Table_Index_Append As IDAO.ITabledefs.Table_Index_AppendEventHandler Implements IDAO.ITabledefs.Table_Index_Append
    Friend Event Table_Index_Delete As IDAO.ITabledefs.Table_Index_DeleteEventHandler Implements IDAO.ITabledefs.Table_Index_Delete
    Friend Event Table_Index_Field_Append As IDAO.ITabledefs.Table_Index_Field_AppendEventHandler Implements IDAO.ITabledefs.Table_Index_Field_Append
    Friend Event Table_Index_Field_Delete As IDAO.ITabledefs.Table_Index_Field_DeleteEventHandler Implements IDAO.ITabledefs.Table_Index_Field_Delete
    Friend Event Table_Index_Field_Rename As IDAO.ITabledefs.Table_Index_Field_RenameEventHandler Implements IDAO.ITabledefs.Table_Index_Field_Rename
    Friend Event Table_Index_Rename As IDAO.ITabledefs.Table_Index_RenameEventHandler Implements IDAO.ITabledefs.Table_Index_Rename
    Friend Event Table_Property_Append As IDAO.ITabledefs.Table_Property_AppendEventHandler Implements IDAO.ITabledefs.Table_Property_Append
    Friend Event Table_Property_Delete As IDAO.ITabledefs.Table_Property_DeleteEventHandler Implements IDAO.ITabledefs.Table_Property_Delete
    Public Sub Refresh() Implements IDAO.ITabledefs.Refresh
        Try
            _Tabledefs.Refresh()
        Catch ex As Exception
            Throw New Exception("Error in Refresh(): " & ex.Message)
        End Try
    End Sub
End Class
''' <summary>
''' Positional enumerator created by JetTabledefs.GetEnumerator; it keeps no snapshot of the
''' collection and reads the live collection on each call.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Friend Class JetTabledefsEnumerator
    Implements System.Collections.IEnumerator, IDisposable
    ''' <summary>
    ''' -1 means before the first entry, so MoveNext must run once before Current refers to entry 0.
    ''' </summary>
    Private _Position As Integer = -1
    Private _Items As gInt8d.DTabledefs
    Public Sub New(ByVal poTabledefs As gInt8d.DTabledefs)
        MyBase.New()
        Try
            _Items = poTabledefs
        Catch ex As Exception
            Throw New Exception("Error in New(tabledefs): " & ex.Message)
        End Try
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Finalize()
    End Sub
    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                ' The current position is used directly as the index, and a new JetTabledef is
                ' built on every read of Current.
                Return New JetTabledef(_Items.Item(_Position))
            Catch ex As Exception
                Throw New Exception("Error in Current() get: " & ex.Message)
            End Try
        End Get
    End Property
    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Try
            ' The position advances first and is then checked against Count, which is read live on
            ' each call. With three tabledefs, successive calls return True at positions 0, 1 and
            ' 2 and False at 3, and further calls keep raising the position.
            _Position = _Position + 1
            Return _Position < _Items.Count
        Catch ex As Exception
            Throw New Exception("Error in MoveNext(): " & ex.Message)
        End Try
    End Function
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        Try
            ' Only the position is rewound; the collection is not read again until the next
            ' MoveNext.
            _Position = -1
        Catch ex As Exception
            Throw New Exception("Error in Reset(): " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
