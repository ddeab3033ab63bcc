' Compares two ListView rows by the text of one subitem column, for use as a ListView item sorter.
' Callers set SortColumn and Order, and the ListView then calls Compare on pairs of rows. Column 1
' is compared as dates and every other column as case-insensitive text.
Option Strict On
Option Explicit On
Namespace DbSelect8
    Friend Class clsListViewSorter
        Implements System.Collections.IComparer
        Private _SortColumn As Integer = 0
        Private _SortOrder As System.Windows.Forms.SortOrder = Windows.Forms.SortOrder.Ascending
        Private _SortComparer As New System.Collections.CaseInsensitiveComparer()

        ''' <summary>
        ''' Index into each row's SubItems. A value past the last subitem makes Compare throw.
        ''' </summary>
        Friend Property SortColumn As Integer
            Get
                Return _SortColumn
            End Get
            Set(ByVal value As Integer)
                _SortColumn = value
            End Set
        End Property

        Friend Property Order As System.Windows.Forms.SortOrder
            Get
                Return _SortOrder
            End Get
            Set(ByVal value As System.Windows.Forms.SortOrder)
                _SortOrder = value
            End Set
        End Property

        ''' <summary>
        ''' Both arguments must be ListViewItem, or the casts throw InvalidCastException.
        ''' </summary>
        Friend Overloads Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
            Implements System.Collections.IComparer.Compare
            Dim lvSort As ListViewItem = CType(x, ListViewItem)
            Dim rvSort As ListViewItem = CType(y, ListViewItem)
            Dim retVal As Integer


            ' What type of data are we comparing?                       


            Select Case SortColumn
                Case 1 ' Dates

                    ' Converts the subitem text to Date using the current culture. Text that does
                    ' not parse as a date throws InvalidCastException.
                    retVal = Date.Compare(CType(lvSort.SubItems(_SortColumn).Text, Date), CType(rvSort.SubItems(_SortColumn).Text, Date))
                    ' compare the two dates.                    

                Case Else ' Text

                    ' Compare the two items as a string.                
                    retVal = _SortComparer.Compare(lvSort.SubItems(_SortColumn).Text, rvSort.SubItems(_SortColumn).Text)
            End Select

            ' Determine whether the sort order is descending.           
            If (Order = Windows.Forms.SortOrder.Ascending) Then
                ' For example, "apple" against "Banana" gives a negative value, so apple sorts
                ' first. Descending negates that value, and SortOrder.None returns 0, so every
                ' pair counts as equal.
                Return retVal
            ElseIf (Order = Windows.Forms.SortOrder.Descending) Then
                ' Invert the value returned by Compare.               
                Return -retVal
            Else

                ' Return '0' to indicate they are equal.                
                Return 0
            End If
        End Function
    End Class
End Namespace
