' Keeps a set of query definitions in a VBA collection, keyed by name, behind the IQuerydefs
' interface and .NET enumeration. Append files each definition under its current Name, lookups go
' by name or by zero-based position, and GetEnumerator hands the same collection to
' NetQueryDefsEnumerator. Each failure from the collection is rethrown as a plain exception whose
' message starts with the member's name.
Imports dalnoNex.IDAO
Imports System.Collections
Imports System.Runtime.InteropServices
Imports VBACollectionFactory

Namespace DBM.Net
<ClassInterface(ClassInterfaceType.AutoDual)> _
Friend Class NetQueryDefs
	Implements IQuerydefs, IEnumerable

	Private _Items As VBA.Collection

	'Methods
	Public Sub Append(ByVal pvoQueryDef As IQuerydef) Implements IQuerydefs.Append
		Try
			' The cast rejects any IQuerydef that is not a NetQuerydef, and a name already used as
			' a key makes the collection raise; both surface as the wrapped exception. The key is
			' fixed at this moment, so renaming the definition later does not change it.
			_Items.Add(CType(pvoQueryDef, NetQuerydef), pvoQueryDef.Name)
		Catch ex As System.Exception
			Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
		End Try
	End Sub

	Public ReadOnly Property Count() As Integer Implements IQuerydefs.Count
		Get
			Return _Items.Count
		End Get
	End Property

	Public Sub Delete(ByVal pvsObjectName As String) Implements IQuerydefs.Delete
		Try
			_Items.Remove(pvsObjectName)
		Catch ex As System.Exception
			Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
		End Try
	End Sub

	Public Function Exists(ByVal pvsName As String) As Boolean Implements IQuerydefs.Exists
		Dim nvoQueryDef As NetQuerydef
		Try
			For Each nvoQueryDef In _Items
				' Checks each definition's current Name, ignoring case, instead of the stored key,
				' so a renamed definition can be found here but missed by Item or Delete.
				If String.Equals(nvoQueryDef.Name, pvsName, StringComparison.OrdinalIgnoreCase) Then
					Return True
				End If
			Next
			Return False
		Catch ex As System.Exception
			Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
		End Try
	End Function

	Public Sub Refresh() Implements IQuerydefs.Refresh
		Throw New NotImplementedException("CNetQueryDefs.Refresh")
	End Sub

	'Gets QueryDef by index or by name specified in the argument
	Public ReadOnly Property Item(ByVal pvoIndex As Object) As IQuerydef Implements dalnoNex.IDAO.IQuerydefs.Item
		Get
			Try
				If TypeOf pvoIndex Is String Then
					Return CType(_Items.Item(CStr(pvoIndex)), IQuerydef)
				ElseIf TypeOf pvoIndex Is Short Or TypeOf pvoIndex Is Integer Then
					' Callers give zero-based positions while the VBA collection counts from one,
					' so index 0 reads the first item; Long or any other type returns Nothing.
					Return CType(_Items.Item(CInt(pvoIndex) + 1), IQuerydef)
				Else
					Return Nothing
				End If
			Catch ex As System.Exception
				Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
			End Try
		End Get
	End Property

	Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator, IQuerydefs.GetEnumerator
		Try
			Return New NetQueryDefsEnumerator(_Items)
		Catch ex As System.Exception
			Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
		End Try
	End Function

	Public Sub New()
		Dim nvcfFactory As New CollectionFactory
		_Items = nvcfFactory.NewVBACollection()
	End Sub
End Class
End Namespace
