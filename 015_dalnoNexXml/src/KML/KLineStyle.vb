Imports System
Imports System.Runtime.InteropServices

Namespace KML
''' <summary>
''' A line colour and width, written as a Style of its own (Style id, then LineStyle) so that a
''' styleUrl "#id" finds it. Width 1 is the default and is left out.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KLineStyle
    Inherits KColorStyle
    Public Property width As Double = IKML.DV_width

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal pvsID As String, ByVal pvsKmlColor As String, ByVal pvdWidth As Double)
        MyBase.New()
        id = pvsID
        color = pvsKmlColor
        width = pvdWidth
    End Sub
    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Style")
            If id <> "" Then proXmlTextWriter.AttributeString("id", id)
            proXmlTextWriter.ElementStart("LineStyle")
            MyBase.ToKml(proXmlTextWriter)
            If width <> IKML.DV_width Then proXmlTextWriter.ElementString("width", width.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.ElementEnd() 'LineStyle
            proXmlTextWriter.ElementEnd() 'Style
        Catch axExcept As Exception
            Throw New Exception("Error in KLineStyle.ToKml():" & axExcept.Message)
        End Try
    End Sub
End Class
End Namespace
