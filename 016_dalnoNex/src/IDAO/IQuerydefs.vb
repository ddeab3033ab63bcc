Namespace IDAO
' Collection of QueryDef objects.
Public Interface IQuerydefs

    ''' <summary>
    ''' Members are reached by name or 0-based position through the default Item, or by enumeration.
    ''' </summary>
    Sub Append(ByVal pvoQueryDef As IQuerydef)

    ReadOnly Property Count() As Integer

    Default ReadOnly Property Item(ByVal pvoIndex As Object) As IQuerydef

    Sub Delete(ByVal pvsObjectName As String)

    Function Exists(ByVal pvsName As String) As Boolean

    Function GetEnumerator() As IEnumerator

    Sub Refresh()

End Interface
End Namespace
