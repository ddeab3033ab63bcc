Option Strict Off
Option Explicit On

''' <summary>
''' The site features of a document gathered in one place: the surfaces' boundaries, breaklines,
''' contours and data points, and the CG points.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GSiteMap

    Private _Boundaries As New GBoundaries
    Private _Breaklines As New GBreakLines
    Private _CGPoints As New GCGPoints
    Private _Contours As New GContours
    Private _DataPoints As New GDataPoints

    Public Sub New()
    End Sub

    Public ReadOnly Property Boundaries() As GBoundaries
        Get
            Return Me._Boundaries
        End Get
    End Property

    Public ReadOnly Property Breaklines() As GBreakLines
        Get
            Return Me._Breaklines
        End Get
    End Property

    Public ReadOnly Property CGPoints() As GCGPoints
        Get
            Return Me._CGPoints
        End Get
    End Property

    Public ReadOnly Property Contours() As GContours
        Get
            Return Me._Contours
        End Get
    End Property

    Public ReadOnly Property DataPoints() As GDataPoints
        Get
            Return Me._DataPoints
        End Get
    End Property
End Class
