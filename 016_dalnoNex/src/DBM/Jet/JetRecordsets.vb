' Exposes a gInt8d.DRecordsets collection as IDAO.IRecordsets, forwarding the count and indexed
' lookup and returning each element inside a new JetRecordset. GetEnumerator hands out a
' JetRecordsetsEnumerator over the same collection. Exists is computed here by scanning the
' collection by position. As elsewhere, failures are rethrown as a plain Exception with a
' member-named prefix.
Option Explicit On

Imports System.Runtime.InteropServices


Namespace DBM.Jet

    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Friend Class JetRecordsets
        Implements IDAO.IRecordsets

        Private _Recordsets As gInt8d.DRecordsets = Nothing

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal pRecordsets As gInt8d.DRecordsets)

            MyClass.New()

            Try
                _Recordsets = pRecordsets
            Catch ex As Exception
                Throw New Exception("Error in New(recordsets): " & ex.Message)
            End Try

        End Sub

        Public Sub Append(ByRef pvoRecordset As IDAO.IRecordset) Implements IDAO.IRecordsets.Append

            Throw New NotImplementedException("Append")

        End Sub

        Public ReadOnly Property Count() As Integer Implements IDAO.IRecordsets.Count
            Get
                Try
                    Count = _Recordsets.Count
                Catch ex As Exception
                    Throw New Exception("Error in Count() get: " & ex.Message)
                End Try
            End Get
        End Property


        Public Function Exists(ByVal pvsName As String) As Boolean Implements IDAO.IRecordsets.Exists


            Dim sName As String
            Dim iCounter As Integer

            Try

                ' Comparison is case-insensitive because both sides are upper-cased; for example
                ' "orders" matches a recordset named "Orders". An empty collection or no match
                ' leaves the function's default False. A Nothing name fails at ToUpper and is
                ' rethrown as an 'Error in Exists()' exception.
                sName = pvsName.ToUpper

                For iCounter = 0 To _Recordsets.Count - 1

                    ' Stops at the first match, so duplicate names make no difference to the
                    ' result.
                    If _Recordsets(iCounter).Name.ToUpper = sName Then
                        Exists = True
                        Exit Function

                    End If

                Next

            Catch ex As Exception
                Throw New Exception("Error in Exists(): " & ex.Message)
            End Try

        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IDAO.IRecordsets.GetEnumerator

            Try
                GetEnumerator = New JetRecordsetsEnumerator(_Recordsets)
            Catch ex As Exception
                Throw New Exception("Error in GetEnumerator(): " & ex.Message)
            End Try


        End Function

        Public ReadOnly Property Item(ByVal pvoIndex As Object) As IDAO.IRecordset Implements dalnoNex.IDAO.IRecordsets.Item
            Get

                Dim oRecordset As gInt8d.DRecordset
                Dim oRecSet As JetRecordset

                Try

                    ' Each read creates a new JetRecordset around the looked-up element, so two
                    ' reads of the same index return different wrapper objects.
                    oRecordset = _Recordsets.Item(pvoIndex)
                    oRecSet = New JetRecordset(oRecordset)
                    Item = oRecSet

                Catch ex As Exception
                    Throw New Exception("Error in Item() get: " & ex.Message)
                End Try

            End Get
        End Property

    End Class

End Namespace
