Imports System
Imports System.Runtime.InteropServices

Namespace KML
''' <summary>
''' A shared Style with an id, holding an icon style and/or a label style.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KStyle
    ''' <summary>
    ''' An empty id writes no id attribute, so no styleUrl can find the style.
    ''' </summary>
    Public Property id As String = ""
    Public Property IconStyle As KIconStyle = Nothing
    Public Property LabelStyle As KLabelStyle = Nothing

    ''' <summary>
    ''' Each constructor sets one sub-style and leaves the other Nothing. To have both, set the
    ''' other property afterwards.
    ''' </summary>
    Public Sub New(ByVal pvsID As String, ByVal pvoLabelStyle As KLabelStyle)
        MyBase.New()
        id = pvsID
        LabelStyle = pvoLabelStyle
    End Sub
    Public Sub New(ByVal pvsID As String, ByVal pvoIconStyle As KIconStyle)
        MyBase.New()
        id = pvsID
        IconStyle = pvoIconStyle
    End Sub
    Public Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Style")
            ' The id attribute is written before any child element.
            If id <> "" Then proXmlTextWriter.AttributeString("id", id)
            ' The icon style comes before the label style, and a missing one is left out.
            If Not IconStyle Is Nothing Then IconStyle.ToKml(proXmlTextWriter)
            If Not LabelStyle Is Nothing Then LabelStyle.ToKml(proXmlTextWriter)
            proXmlTextWriter.ElementEnd() 'Style
        Catch axExcept As Exception
            Throw New Exception("Error in KStyle.ToKml():" & axExcept.Message)
        End Try
    End Sub
End Class
End Namespace
