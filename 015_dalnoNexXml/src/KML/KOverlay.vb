Imports System
Imports System.Runtime.InteropServices

Namespace KML
''' <summary>
''' Base of the overlays: the feature fields, then the Icon (left out when Nothing). The caller
''' opens the overlay element.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> Public MustInherit Class KOverlay
    Inherits KFeature
    Public Property Icon As KIcon

    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            MyBase.ToKml(proXmlTextWriter)
            If Not Icon Is Nothing Then Icon.ToKml(proXmlTextWriter)
        Catch axExcept As Exception
            Throw New Exception("Error in KOverlay.ToKml():" & axExcept.Message)
        End Try
    End Sub
End Class
End Namespace
