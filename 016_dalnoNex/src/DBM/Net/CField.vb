Namespace DBM.Net
    ''' <summary>
    ''' Field helpers for the T-SQL that NetDatabase writes.
    ''' </summary>
    Friend Class CField

        ''' <summary>
        ''' The sort order of an index field for T-SQL: " DESC" when bit 1 of its Attributes
        ''' (dbDescending) is set, else " ASC", as NetDatabase writes the primary key.
        ''' </summary>
        Friend Shared Function SortOrder(ByVal pviAttributes As Integer) As String
            If (pviAttributes And 1) > 0 Then
                Return " DESC"
            Else
                Return " ASC"
            End If
        End Function

    End Class
End Namespace
