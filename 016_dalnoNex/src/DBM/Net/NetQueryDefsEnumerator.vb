' Walks a VBA collection of query definitions for For Each, reading the same collection object the
' owner passed in, so additions or removals made mid-walk affect later steps.
Imports System.Collections
Imports dalnoNex.IDAO
Imports dalnoNex.IDAO.IDAOErrors
Imports System.Runtime.InteropServices

Namespace DBM.Net
<ClassInterface(ClassInterfaceType.AutoDual)> _
Friend Class NetQueryDefsEnumerator
	Implements IEnumerator, IDisposable

	Public Sub New(ByVal pvoIndexesCollection As VBA.Collection)
		_Items = pvoIndexesCollection
	End Sub

	''' <summary>
	''' Starts one before the first item, so MoveNext has to run before Current is read.
	''' </summary>
	Private _Position As Integer = -1

	Private _Items As VBA.Collection
	Public Sub Dispose() Implements IDisposable.Dispose
		Finalize()
	End Sub

	Public ReadOnly Property Current() As Object Implements IEnumerator.Current
		Get
			Try
				' The position is zero-based and the collection one-based, so position 0 reads
				' item 1.
				Return CType(_Items.Item(_Position + 1), IQuerydef)
			Catch ex As System.Exception
				Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
			End Try
		End Get
	End Property

	Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
		Try
			_Position = _Position + 1
			Return _Position < _Items.Count()
		Catch ex As System.Exception
			Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
		End Try
	End Function

	Public Sub Reset() Implements IEnumerator.Reset
		Try
			_Position = -1
		Catch ex As System.Exception
			Throw New System.Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
		End Try
	End Sub
End Class
End Namespace
