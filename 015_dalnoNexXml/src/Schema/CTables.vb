' Wraps a list of CTable schema tables. The list starts empty, and the Items setter replaces it as
' a whole.
Namespace Schema
Public Class CTables

#Region "Properties"
    Private _items As New List(Of CTable)
    Public Property Items() As List(Of CTable)
        Get
            Return _items
        End Get
        Set(ByVal value As List(Of CTable))
            _items = value
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub
#End Region
End Class

End Namespace
