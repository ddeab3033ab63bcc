Namespace IDAO
' Collection of QueryDef objects.
Public Interface IQuerydefs

    ''' <summary>
    ''' No Item member is declared, so members are reached by enumeration.
    ''' </summary>
    Sub Append(ByVal pvoQueryDef As IQuerydef)

    ReadOnly Property Count() As Integer

    Sub Delete(ByVal pvsObjectName As String)

    Function Exists(ByVal pvsName As String) As Boolean

    Function GetEnumerator() As IEnumerator

    Sub Refresh()

End Interface
End Namespace
