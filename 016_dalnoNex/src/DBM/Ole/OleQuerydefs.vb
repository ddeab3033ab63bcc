' Keeps query definitions in a VBA.Collection keyed by each query's Name and exposes it through
' the IQuerydefs interface. Append, Delete and string Item lookups use the collection key, while
' Exists scans the items and compares names ignoring case. Integer indexes are 0-based and are
' shifted by one to fit the 1-based collection. GetEnumerator hands the same collection to
' OleQueryDefsEnumerator, which walks it by position for For Each.
Imports System.Reflection

Namespace DBM.Ole

    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
    Friend Class OleQueryDefs
        Implements IDAO.IQuerydefs
        Implements System.Collections.IEnumerable

#Region "Data Members"
        Private _Items As VBA.Collection
#End Region

#Region "Methods"
        Public Sub Append(pvoQueryDef As IDAO.IQuerydef) Implements IDAO.IQuerydefs.Append
            ' Only OleQuerydef instances are accepted, and any other IQuerydef fails the cast. The
            ' key is the name at the time of the append. A duplicate name makes the collection
            ' raise an error, which is not wrapped here.
            Me._Items.Add(CType(pvoQueryDef, OleQuerydef), pvoQueryDef.Name)
        End Sub

        Public ReadOnly Property Count As Integer Implements IDAO.IQuerydefs.Count
            Get
                Return Me._Items.Count()
            End Get
        End Property

        Public Sub Delete(ByVal pvsObjectName As String) Implements IDAO.IQuerydefs.Delete
            Try
                Me._Items.Remove(pvsObjectName)
            Catch ex As Exception
                ' Removing a name that is not a key fails here. Because of GetCurrentMethod, the
                ' message starts with "Error in Delete".
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub

        Public Function Exists(ByVal pvsName As String) As Boolean Implements IDAO.IQuerydefs.Exists
            Try
                Dim var As OleQuerydef
                ' Each item is cast to OleQuerydef during the loop. An empty collection returns
                ' False without any comparison.
                For Each var In Me._Items
                    If String.Equals(var.Name, pvsName, StringComparison.OrdinalIgnoreCase) Then
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Index 0 based.
        ''' </summary>
        ''' <param name="pvoIndex"></param>
        ''' <returns></returns>
        Public ReadOnly Property Item(pvoIndex As Object) As IDAO.IQuerydef Implements dalnoNex.IDAO.IQuerydefs.Item
            Get
                Try
                    ' Example: Item("Orders") looks up that key, and Item(0) returns the first
                    ' query through collection index 1. Any other index type, such as Long or
                    ' Byte, returns Nothing instead of failing.
                    If TypeOf (pvoIndex) Is String Then
                        Return Me._Items.Item(pvoIndex)
                    ElseIf TypeOf (pvoIndex) Is Int16 _
                        Or TypeOf (pvoIndex) Is Int32 Then
                        Return Me._Items.Item(pvoIndex + 1)
                    End If
                    Return Nothing
                Catch ex As Exception
                    ' Inside the getter, GetCurrentMethod gives get_Item, so an out-of-range index
                    ' reports "Error in get_Item : ...".
                    Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Sub Refresh() Implements IDAO.IQuerydefs.Refresh
            Throw New NotImplementedException(MethodBase.GetCurrentMethod.Name)
        End Sub
#End Region

#Region "Enumerator"
        ''' <summary>
        ''' Reference: http://msdn.microsoft.com/en-us/library/04k8xxs3%28v=vs.80%29.aspx
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IDAO.IQuerydefs.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
            Try
                ' The enumerator gets a reference to this collection, not a snapshot. Appends or
                ' deletes made during a For Each change which items it visits.
                Return New OleQueryDefsEnumerator(Me._Items)
            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function
#End Region


#Region "Constructors"
        Public Sub New()
            Me._Items = New VBACollectionFactory.CollectionFactoryClass().NewVBACollection
        End Sub
#End Region
    End Class

#Region "Enumerator"
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
    Friend Class OleQueryDefsEnumerator
        Implements System.Collections.IEnumerator
        Implements IDisposable

#Region "Data Members"
        ''' <summary>
        ''' Starts one before the first item, so MoveNext must be called before Current reads
        ''' anything.
        ''' </summary>
        Private _Position As Int32 = -1
        Private _Items As VBA.Collection

#End Region

#Region "Constructors"
        Public Sub New(ByVal pvoIndexesCollection As VBA.Collection)
            Me._Items = pvoIndexesCollection
        End Sub
#End Region

#Region "Public Methods"
        Public Sub Dispose() Implements IDisposable.Dispose
            ' After Dispose the enumerator has no collection, so MoveNext and Current fail with a
            ' wrapped error.
            Me._Items = Nothing
            System.GC.Collect()
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Try
                    ' Converts the 0-based position to the collection's 1-based index. Before the
                    ' first MoveNext this asks for item 0, which the collection rejects.
                    Return CType(Me._Items.Item(Me._Position + 1), OleQuerydef)
                Catch ex As Exception
                    Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
                End Try
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Try
                Me._Position += 1
                ' Trace with two items: positions 0 and 1 return True, and Current reads items 1
                ' and 2. The third call reaches position 2 and returns False.
                Return (Me._Position < Me._Items.Count)
            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Try
                Me._Position = -1
            Catch ex As Exception
                Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
            End Try
        End Sub
#End Region

    End Class
#End Region

End Namespace
