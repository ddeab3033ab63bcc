Imports System
Imports System.Runtime.InteropServices

Namespace KML
''' <summary>
''' A feature with one geometry: a KPoint, KLineString or KLinearRing.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KPlacemark
    Inherits KFeature
    ''' <summary>
    ''' Any KGeometry can be set, but ToKml writes only the three subtypes it tests for. Any other,
    ''' or Nothing, gives a Placemark with no geometry.
    ''' </summary>
    Public Property Geometry As KGeometry

    Public Sub New(ByVal pvoGeometry As KGeometry)
        MyBase.New()
        Geometry = pvoGeometry
    End Sub
    Public Sub New(ByVal pvsName As String, ByVal pvoGeometry As KGeometry, ByVal pvsDescription As String, ByVal pvsStyleUrl As String)
        ' Chains to the geometry constructor, then sets the feature fields.
        Me.New(pvoGeometry)
        name = pvsName
        description = pvsDescription
        styleUrl = pvsStyleUrl
    End Sub
    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Placemark")
            ' The feature fields come before the geometry inside Placemark.
            MyBase.ToKml(proXmlTextWriter)
            ' KPoint's ToKml is declared Overloads, not Overrides, so the call is made on the cast
            ' type to reach the subtype's writer.
            If TypeOf Geometry Is KPoint Then DirectCast(Geometry, KPoint).ToKml(proXmlTextWriter)
            If TypeOf Geometry Is KLineString Then DirectCast(Geometry, KLineString).ToKml(proXmlTextWriter)
            If TypeOf Geometry Is KLinearRing Then DirectCast(Geometry, KLinearRing).ToKml(proXmlTextWriter)
            proXmlTextWriter.ElementEnd() 'Placemark
        Catch axException As Exception
            Throw New Exception("Error in KPlacemark.ToKml():" & axException.Message)
        End Try
    End Sub
End Class
End Namespace
