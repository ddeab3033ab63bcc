' GAlignmentPolylines collects GAlignmentPolyline objects under an optional name. Items is
' read-only as a property, but it returns the live ArrayList, so callers can add or remove entries
' directly. Add accepts only GAlignmentPolyline, while direct list access accepts any object.
Imports System.Reflection

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GAlignmentPolylines

#Region " Variables "
    Private _Items As New ArrayList
    Private _name As String
#End Region

#Region " Properties "
    Public ReadOnly Property Items() As ArrayList
        Get
            Return _Items
        End Get
    End Property
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property
#End Region 'Properties

#Region " Methods "

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The name is assigned after the parameterless constructor runs; the list already exists at
    ''' that point.
    ''' </summary>
    Public Sub New(ByVal pvsName As String)
        Me.New()
        _name = pvsName
    End Sub

    Public Sub Add(ByVal pvoAlignment As GAlignmentPolyline)
        Try
            _Items.Add(pvoAlignment)
        Catch ex As Exception
            Dim strMsg As String = "Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod().Name & ":" & ex.Message
            Throw New System.Exception(strMsg)
        End Try 'Add()
    End Sub 'Add()

#End Region 'Methods

End Class 'GAlignmentPolylines
