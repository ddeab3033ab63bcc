Imports System
Imports System.Runtime.InteropServices

Namespace KML
''' <summary>
''' A Point geometry at one KCoordinates. The coordinates object is kept, not copied.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KPoint
    Inherits KGeometry
    ''' <summary>
    ''' This must be set before ToKml runs, because ToKml writes it without a Nothing check.
    ''' </summary>
    Public Property coordinates As KCoordinates

    Public Sub New(ByVal pvoCoordinates As KCoordinates)
        MyBase.New()
        coordinates = pvoCoordinates
    End Sub
    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Point")
            ' The base geometry fields are written inside Point, before the coordinates.
            MyBase.ToKml(proXmlTextWriter)
            coordinates.ToKml(proXmlTextWriter)
            proXmlTextWriter.ElementEnd() 'Point
        Catch axException As Exception
            Throw New Exception("Error in KPoint.ToKml():" & axException.Message)
        End Try
    End Sub
End Class
End Namespace
