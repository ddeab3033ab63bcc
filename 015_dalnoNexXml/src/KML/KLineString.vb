' Builds a KML LineString from an ordered list of KPoint objects and writes it as a LineString
' element: the inherited geometry settings first, then one coordinates element.
Imports System
Imports System.Runtime.InteropServices

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KLineString
    Inherits KGeometry
    Public Const MIN_POINTS As Integer = 2
    Private _points As New ArrayList
    Public ReadOnly Property Points() As ArrayList
        Get
            Return _points
        End Get
    End Property
#Region "Constructors, initalize and dispose"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub Add(ByVal pvoPoint As KPoint)
        Try
            ' Points are kept in insertion order, which is the order in which they are written.
            Points.Add(pvoPoint)
        Catch axException As Exception
            Throw New Exception("Error in KLineString.Add():" & axException.Message)
        End Try
    End Sub
#End Region
    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Dim lsCoordinates As String = ""
        Dim lsCoordinateList As String = ""
        Try
            proXmlTextWriter.ElementStart("LineString")
            MyBase.ToKml(proXmlTextWriter)
            For Each lo As KPoint In _points
                ' Each point adds the ToString text of its coordinates, preceded by a space, so
                ' two points a and b give " a b" with a leading space.
                lsCoordinates = lo.coordinates.ToString
                lsCoordinateList = lsCoordinateList & " " & lsCoordinates
            Next
            proXmlTextWriter.ElementString("coordinates", lsCoordinateList)
            proXmlTextWriter.ElementEnd()
        Catch axException As Exception
            Throw New Exception("Error in KLineString.ToKml():" & axException.Message)
        End Try
    End Sub
End Class
End Namespace
