Option Strict On
Option Explicit On
Namespace Schema

''' <summary>
''' Holds one column name. CTable.ToCsv writes these names joined by commas with no quoting, so a
''' comma inside a name adds an extra field.
''' </summary>
Public Class CColumn

#Region "Properties"
    Private _name As String = ""
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' new instance of CColumn class with name = ""
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' new instance of CColumn class with name = pvsName
    ''' </summary>
    ''' <param name="pvsName"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pvsName As String)
        Me.New()
        _name = pvsName
    End Sub
#End Region

End Class
End Namespace
