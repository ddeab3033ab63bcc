' Exposes a gInt8d.DQuerydefs collection through the IDAO.IQuerydefs interface. Count, Delete,
' Refresh and indexed lookup are forwarded to the wrapped collection, and each element comes back
' wrapped in a new JetQuerydef. JetQuerydefsEnumerator walks the same wrapped collection by
' integer position so callers can loop over it with For Each. Every forwarding member catches any
' exception and rethrows a plain Exception whose message is prefixed with the member name, so only
' the original message survives, not its type.
Option Explicit On

Imports System.Runtime.InteropServices

Namespace DBM.Jet

    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Friend Class JetQuerydefs

        Implements IDAO.IQuerydefs

        ''' <summary>
        ''' Stays Nothing when the parameterless constructor is used; every forwarding member then
        ''' fails on first use and reports through its own wrapped error message.
        ''' </summary>
        Private _Querydefs As gInt8d.DQuerydefs = Nothing

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal pQuerydefs As gInt8d.DQuerydefs)

            MyClass.New()

            Try
                _Querydefs = pQuerydefs
            Catch ex As Exception
                Throw New Exception("Error in New(querydefs): " & ex.Message)
            End Try

        End Sub

        Public Sub Append(ByVal pvoQueryDef As IDAO.IQuerydef) Implements IDAO.IQuerydefs.Append

            Throw New NotImplementedException("Append")

        End Sub

        Public ReadOnly Property Count() As Integer Implements IDAO.IQuerydefs.Count
            Get
                Try
                    Count = _Querydefs.Count
                Catch ex As Exception
                    Throw New Exception("Error in Count() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public Sub Delete(ByVal pvsObjectName As String) Implements IDAO.IQuerydefs.Delete
            Try
                _Querydefs.Delete(pvsObjectName)
            Catch ex As Exception
                Throw New Exception("Error in Delete(): " & ex.Message)
            End Try
        End Sub

        Public Function Exists(ByVal pvsName As String) As Boolean Implements IDAO.IQuerydefs.Exists

            Throw New NotImplementedException("Exists")

        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IDAO.IQuerydefs.GetEnumerator

            Try
                ' Each call builds a fresh enumerator positioned before the first element, so
                ' separate loops never share a position.
                GetEnumerator = New JetQuerydefsEnumerator(_Querydefs)
            Catch ex As Exception
                Throw New Exception("Error in GetEnumerator(): " & ex.Message)
            End Try

        End Function

        Public ReadOnly Property Item(ByVal pvoIndex As Object) As IDAO.IQuerydef Implements dalnoNex.IDAO.IQuerydefs.Item
            Get

                Dim oQuerydef As gInt8d.DQuerydef

                Try
                    ' The index object is handed over unchanged, so what it may hold is decided by
                    ' the wrapped collection; a new JetQuerydef wrapper is built on every access.
                    oQuerydef = _Querydefs.Item(pvoIndex)
                    Item = New JetQuerydef(oQuerydef)

                Catch ex As Exception
                    Throw New Exception("Error in Item() get: " & ex.Message)
                End Try

            End Get
        End Property

        Public Sub Refresh() Implements IDAO.IQuerydefs.Refresh

            Try
                _Querydefs.Refresh()
            Catch ex As Exception
                Throw New Exception("Error in Refresh(): " & ex.Message)
            End Try

        End Sub

    End Class

    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Friend Class JetQuerydefsEnumerator
        Implements System.Collections.IEnumerator, IDisposable

        ''' <summary>
        ''' Starts at -1 so the first MoveNext lands on element 0; Current is only valid after
        ''' MoveNext has returned True, otherwise it asks the collection for position -1 or one past
        ''' the end.
        ''' </summary>
        Private _Position As Integer = -1
        Private _Items As gInt8d.DQuerydefs

        Public Sub New(ByVal poFieldsCollection As gInt8d.DQuerydefs)

            Try
                _Items = poFieldsCollection
            Catch ex As Exception
                Throw New Exception("Error in New(): " & ex.Message)
            End Try

        End Sub

        Sub Dispose() Implements IDisposable.Dispose

            Finalize()

        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Try
                    Dim oQuerydef As gInt8d.DQuerydef
                    oQuerydef = _Items.Item(_Position)
                    Current = New JetQuerydef(oQuerydef)
                Catch ex As Exception
                    Throw New Exception("Error in Current() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Try
                _Position += 1
                ' Count is read again on every step, so the bound follows the collection's current
                ' size; with 3 items MoveNext returns True for positions 0, 1 and 2 and False once
                ' the position reaches 3.
                MoveNext = _Position < _Items.Count()
            Catch ex As Exception
                Throw New Exception("Error in MoveNext(): " & ex.Message)
            End Try
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Try
                ' Returning to -1 restores exactly the state of a newly built enumerator.
                _Position = -1
            Catch ex As Exception
                Throw New Exception("Error in Reset(): " & ex.Message)
            End Try
        End Sub

    End Class

End Namespace
