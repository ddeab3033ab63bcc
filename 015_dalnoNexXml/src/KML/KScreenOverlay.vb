Imports System
Imports System.Runtime.InteropServices

Namespace KML
''' <summary>
''' An image fixed to the screen. Each of the four vectors is written under its KML name and left
''' out when Nothing.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KScreenOverlay
    Inherits KOverlay
    Public Property overlayXY As KVec2
    Public Property screenXY As KVec2
    Public Property rotationXY As KVec2
    Public Property size As KVec2

    ''' <summary>
    ''' The four vectors come in KML order: overlayXY, screenXY, rotationXY, size.
    ''' </summary>
    Public Sub New(ByVal pvsName As String, ByVal pvsDescription As String, ByVal proIcon As KIcon,
                   ByVal proOverlayXY As KVec2, ByVal proScreenXY As KVec2, ByVal proRotationXY As KVec2, ByVal proSize As KVec2)
        MyBase.New()
        name = pvsName
        description = pvsDescription
        ' Icon is the KOverlay property that the base ToKml writes.
        Icon = proIcon
        overlayXY = proOverlayXY
        screenXY = proScreenXY
        rotationXY = proRotationXY
        size = proSize
    End Sub
    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("ScreenOverlay")
            ' The base writes the feature fields and then Icon, so the icon comes before the
            ' vectors inside ScreenOverlay.
            MyBase.ToKml(proXmlTextWriter)
            ' KVec2 is one type for all four vectors, so the element name is passed in here.
            If Not overlayXY Is Nothing Then overlayXY.ToKml(proXmlTextWriter, "overlayXY")
            If Not screenXY Is Nothing Then screenXY.ToKml(proXmlTextWriter, "screenXY")
            If Not rotationXY Is Nothing Then rotationXY.ToKml(proXmlTextWriter, "rotationXY")
            If Not size Is Nothing Then size.ToKml(proXmlTextWriter, "size")
            proXmlTextWriter.ElementEnd() 'ScreenOverlay
        Catch axException As Exception
            Throw New Exception("Error in KScreenOverlay.ToKml():" & axException.Message)
        End Try
    End Sub
End Class
End Namespace
