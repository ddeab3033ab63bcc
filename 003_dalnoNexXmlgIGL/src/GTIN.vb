' Represents a triangulated irregular network as a list of 3D points plus a list of triangular
' faces that refer to those points, and exports it in two formats. ToKml turns each face into an
' outline placemark inside a new folder titled after the network. ToLandXml writes all points
' under Pnts and then lets each face write itself under Faces. Both wrap any failure in a new
' exception whose message is prefixed with the declaring type and method name.
Imports System.IO
Imports System.Xml
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GTIN
    Inherits dalnoNex.Xml.gIGL.GBase

    Private _Faces As GFaces
    Public Property Faces() As GFaces
        Get
            Return _Faces
        End Get
        Set(ByVal Value As GFaces)
            _Faces = Value
        End Set
    End Property

    Private _Points As GPoint3Ds
    Public Property Points() As GPoint3Ds
        Get
            Return _Points
        End Get
        Set(ByVal Value As GPoint3Ds)
            _Points = Value
        End Set
    End Property

    ''' <summary>
    ''' Both collections start empty, so exporting a new instance writes no faces rather than
    ''' failing on a missing list.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _Faces = New GFaces
        _Points = New GPoint3Ds
    End Sub

    ''' <summary>
    ''' The given name is what ToKml puts in the folder title, e.g. "TIN Ground" for pvsName
    ''' "Ground".
    ''' </summary>
    Public Sub New(ByVal pvsName As String)
        Me.New()
        name = pvsName
    End Sub

    Public Sub ToKml(ByRef proFolder As dalnoNex.Xml.KML.KFolder, _
                      ByVal pvoDocumentProperties As GDocumentProperties)
        Try
            ' With no faces, nothing is added to proFolder, not even an empty folder.
            If Faces.Items.Count > 0 Then
                Dim voPoint1 As dalnoNex.Xml.KML.KCoordinates
                Dim voPoint2 As dalnoNex.Xml.KML.KCoordinates
                Dim voPoint3 As dalnoNex.Xml.KML.KCoordinates

                Dim voFolder As New dalnoNex.Xml.KML.KFolder("TIN " & name)
                For Each voFace As GFace In Faces.Items
                    Dim voGPoint3D As GPoint3D
                    ' Each face vertex is found by its position in Points through IndexOf, so a
                    ' face's three points are expected to be members of this network's point list.
                    voGPoint3D = Points.Items.Item(Points.IndexOf(voFace.Point1))
                    voPoint1 = voGPoint3D.ToKml(pvoDocumentProperties)
                    voGPoint3D = Points.Items.Item(Points.IndexOf(voFace.Point2))
                    voPoint2 = voGPoint3D.ToKml(pvoDocumentProperties)
                    voGPoint3D = Points.Items.Item(Points.IndexOf(voFace.Point3))
                    voPoint3 = voGPoint3D.ToKml(pvoDocumentProperties)
                    Dim voLinearRing As New dalnoNex.Xml.KML.KLinearRing(voPoint1, voPoint2, voPoint3)
                    Dim voPlacemark As New dalnoNex.Xml.KML.KPlacemark(voLinearRing)
                    ' The style is referenced by id, so the KML document must define a style with
                    ' id LineStyle_TIN for the edges to render with it.
                    voPlacemark.styleUrl = "#LineStyle_TIN"
                    voFolder.Features.Add(voPlacemark)
                Next
                proFolder.Features.Add(voFolder)
            End If
        Catch ex As Exception
            Throw New Exception("Error in " _
                                & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                                & "." _
                                & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                                & ":" & ex.Message)
        End Try
    End Sub

    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' Points are written before faces; each P element carries the point's id as an
            ' attribute and its ToString text as content.
            proXmlTextWriter.ElementStart("Pnts")
            For Each voObject As GPoint3D In Points.Items
                proXmlTextWriter.ElementStart("P")
                proXmlTextWriter.AttributeString("id", voObject.id.ToString)
                proXmlTextWriter.AttributeValue(voObject.ToString)
                proXmlTextWriter.ElementEnd()
            Next
            proXmlTextWriter.ElementEnd()
            proXmlTextWriter.ElementStart("Faces")
            For Each voObject As GFace In Faces.Items
                voObject.ToLandXml(proXmlTextWriter)
            Next
            proXmlTextWriter.ElementEnd()

        Catch ex As Exception
            Throw New Exception("Error in " _
                                & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                                & "." _
                                & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                                & ":" & ex.Message)
        End Try
    End Sub

End Class
