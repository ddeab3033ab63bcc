' Builds a closed KML ring from KCoordinates and writes it as a LinearRing element: the inherited
' geometry settings, then one space-separated coordinates element. The three-point constructor
' repeats the first point at the end, so the stored list closes back on its start.
Imports System
Imports System.Runtime.InteropServices

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KLinearRing
    Inherits KGeometry
    Public Const MIN_POINTS As Integer = 3
    Private _points As New ArrayList

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal pvoPoint1 As KCoordinates, ByVal pvoPoint2 As KCoordinates, ByVal pvoPoint3 As KCoordinates)
        MyBase.New()
        Try
            _points.Add(pvoPoint1)
            _points.Add(pvoPoint2)
            _points.Add(pvoPoint3)
            ' Adding the first point again closes the ring: points A, B and C are stored as A, B,
            ' C, A, four entries in all.
            _points.Add(pvoPoint1)
        Catch axException As Exception
            Throw New Exception("Error in KLinearRing.new():" & axException.Message)
        End Try
    End Sub
    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)

        Dim lsCoordinates As String
        Dim lsCoordinateList As String

        Try
            lsCoordinates = ""
            lsCoordinateList = ""

            proXmlTextWriter.ElementStart("LinearRing")
            ' The geometry settings must come after the element start and before the coordinates.
            MyBase.ToKml(proXmlTextWriter)
            For Each loCoordinate As KCoordinates In _points
                ' Longitude comes before latitude, with altitude appended only when given and non-zero. For
                ' example, lon 10.5, lat 47.2, alt 0 gives "10.5,47.2"; with alt 300 it gives
                ' "10.5,47.2,300".
                lsCoordinates = loCoordinate.Longitude.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & loCoordinate.Latitude.ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' Altitude is dropped when it is absent or zero, so a point at ground level writes
                ' only two values.
                If loCoordinate.HasAltitude AndAlso loCoordinate.AltitudeMeters <> 0 Then
                    lsCoordinates = lsCoordinates & "," & loCoordinate.AltitudeMeters.ToString(System.Globalization.CultureInfo.InvariantCulture)
                End If
                ' Each entry is preceded by a space, so the finished list begins with one.
                lsCoordinateList = lsCoordinateList & " " & lsCoordinates
            Next
            proXmlTextWriter.ElementString("coordinates", lsCoordinateList)

            proXmlTextWriter.ElementEnd() 'LinearRing
        Catch axException As Exception
            Throw New Exception("Error in KLinearRing.ToKml():" & axException.Message)
        End Try
    End Sub
End Class
End Namespace
