' Holds the settings shared by KML geometries and writes them as child elements of the geometry
' element a subclass has opened. Each setting is written only when it differs from its default:
' altitudeMode when it is not clampToGround, and extrude or tessellate as 1 when True.
Imports System
Imports System.Runtime.InteropServices

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public MustInherit Class KGeometry
    Public Property altitudeMode As String = "clampToGround"
    Public Property extrude As Boolean = False
    Public Property tessellate As Boolean = False
    Public Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            If altitudeMode <> "clampToGround" Then
                proXmlTextWriter.ElementString("altitudeMode", altitudeMode)
            End If
            If extrude = True Then
                proXmlTextWriter.ElementString("extrude", "1")
            End If
            If tessellate = True Then
                proXmlTextWriter.ElementString("tessellate", "1")
            End If
        Catch axExcept As Exception
            Throw New Exception("Error in KGeometry.ToKml():" & axExcept.Message)
        End Try
    End Sub
End Class
End Namespace
