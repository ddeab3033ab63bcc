Namespace DaoShim
' Collection of QueryDef objects.
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
   Public Interface IDQuerydefs
    ''' <summary>
    ''' Append takes, and Item returns, the COM-facing IDQuerydef, not IQuerydef from dalnoNex.IDAO.
    ''' </summary>
    Sub Append(ByVal pvoQueryDef As IDQuerydef)

    ReadOnly Property Count() As Integer

    Sub Delete(ByVal pvsObjectName As String)

    Function Exists(ByVal pvsName As String) As Boolean

    Function GetEnumerator() As IEnumerator

    ReadOnly Property Item(ByVal pvoIndex As Object) As IDQuerydef

    Sub Refresh()

End Interface
End Namespace
