Option Explicit On

Imports dalnoNex.Xml.KML


Namespace dalnoNex.Library.LandXML

''' <summary>
''' Thin wrapper over GImportLandXml. Each call takes the file name afresh; only the importer is
''' kept between calls.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class CLandXML

    Private _ImportLandXml As Xml.LandXML.GImportLandXml

    Public Sub New()

        _ImportLandXml = New Xml.LandXML.GImportLandXml

    End Sub

    Public Function GetAlignment(pvsXmlFileName As String, pvsAlignmentName As String) As Global.dalnoNex.Xml.gIGL.GAlignment
        Try
            GetAlignment = _ImportLandXml.GetAlignment(pvsXmlFileName, pvsAlignmentName)

        Catch ex As Exception
            Throw New Exception("GetAlignment: Error :" & ex.Message)
        End Try
    End Function

    Public Function GetAlignmentPolyline(pvsXmlFileName As String, pvsAlignmentName As String) As Global.dalnoNex.Xml.gIGL.GPolyLine3D
        Try
            Dim loGAlign As New Global.dalnoNex.Xml.gIGL.GAlignment
            Dim loPolyLine As New Global.dalnoNex.Xml.gIGL.GPolyLine3D
            ' Returns Nothing when the importer finds no alignment with this name.
            loGAlign = _ImportLandXml.GetAlignment(pvsXmlFileName, pvsAlignmentName)
            If Not loGAlign Is Nothing Then
                loPolyLine = loGAlign.ToPolyline3D
            Else
                loPolyLine = Nothing
            End If
            Return loPolyLine

        Catch ex As Exception
            Throw New Exception("Error in GetAlignmentPolyline: " & ex.Message)
        End Try
    End Function

    Public Function GetAlignmentAsPolylines(pvsXmlFileName As String, pvsAlignmentName As String) As Global.dalnoNex.Xml.gIGL.GAlignmentPolyline()

        Try
            Dim loGAlign As New Global.dalnoNex.Xml.gIGL.GAlignment
            Dim larPolyline() As Global.dalnoNex.Xml.gIGL.GAlignmentPolyline
            loGAlign = _ImportLandXml.GetAlignment(pvsXmlFileName, pvsAlignmentName)
            If Not loGAlign Is Nothing Then
                Dim loGAlign2 As New Global.dalnoNex.Xml.gIGL.GAlignment
                ' Builds one polyline per profile alignment. With no profile, it builds a single
                ' polyline with a Nothing profile. An unknown alignment gives Nothing, not an
                ' empty array.
                If loGAlign.ProfAligns.Items.Count > 0 Then
                    ReDim larPolyline(0 To loGAlign.ProfAligns.Items.Count - 1)
                    Dim liProfAlign As Integer
                    For liProfAlign = 0 To loGAlign.ProfAligns.Items.Count - 1
                        ' The file is read again for every profile, so each polyline gets its own
                        ' GAlignment instance instead of sharing loGAlign.
                        loGAlign2 = _ImportLandXml.GetAlignment(pvsXmlFileName, pvsAlignmentName)
                        larPolyline(liProfAlign) = New Global.dalnoNex.Xml.gIGL.GAlignmentPolyline(loGAlign2, loGAlign2.ProfAligns.Items(liProfAlign))
                    Next
                Else
                    ReDim larPolyline(0 To 0)
                    larPolyline(0) = New Global.dalnoNex.Xml.gIGL.GAlignmentPolyline(loGAlign, Nothing)
                End If
            Else
                larPolyline = Nothing
            End If

            Return larPolyline

        Catch theException As Exception
            ' Builds a message such as "Error in <declaring
            ' type>.GetAlignmentAsPolylines:<message>". GetCurrentMethod runs inside this method,
            ' so the name is always this one.
            Dim lsMessage(0 To 5) As String
            lsMessage(0) = "Error in "
            lsMessage(1) = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString()
            lsMessage(2) = "."
            lsMessage(3) = System.Reflection.MethodBase.GetCurrentMethod().Name
            lsMessage(4) = ":"
            lsMessage(5) = theException.Message
            Throw New Exception(String.Concat(lsMessage))
        End Try

    End Function

    Public Function GetSiteMap(pvsXmlFileName As String) As Global.dalnoNex.Xml.gIGL.GSiteMap
        Try
            Dim loDocument As New Global.dalnoNex.Xml.gIGL.GDocument
            Dim loSiteMap As New Global.dalnoNex.Xml.gIGL.GSiteMap

            loDocument = _ImportLandXml.ToGiGL(pvsXmlFileName)
            ' Items from all surfaces are merged into one site map, and the surface each item came
            ' from is not kept. Empty collections add nothing.
            If loDocument.Surfaces.Items.Count > 0 Then
                Dim loSurface As Global.dalnoNex.Xml.gIGL.GSurface
                Dim loBoundary As Global.dalnoNex.Xml.gIGL.GBoundary3D
                Dim loBreakline As Global.dalnoNex.Xml.gIGL.GBreakLine3D
                Dim loContour As Global.dalnoNex.Xml.gIGL.GContour
                Dim loPoint As Global.dalnoNex.Xml.gIGL.GDataPoint
                For Each loSurface In loDocument.Surfaces.Items
                    If loSurface.Boundaries.Items.Count > 0 Then
                        For Each loBoundary In loSurface.Boundaries.Items
                            loSiteMap.Boundaries.Add(loBoundary)
                        Next
                    End If
                    If loSurface.Breaklines.Items.Count > 0 Then
                        For Each loBreakline In loSurface.Breaklines.Items
                            loSiteMap.Breaklines.Add(loBreakline)
                        Next
                    End If
                    If loSurface.Contours.Items.Count > 0 Then
                        For Each loContour In loSurface.Contours.Items
                            loSiteMap.Contours.Add(loContour)
                        Next
                    End If
                    If loSurface.DataPoints.Items.Count > 0 Then
                        For Each loPoint In loSurface.DataPoints.Items
                            loSiteMap.DataPoints.Add(loPoint)
                        Next
                    End If
                Next
            End If
            ' CG points are read from the document, not from a surface, so they are added even
            ' when there are no surfaces.
            If loDocument.CGPoints.Items.Count > 0 Then
                Dim loCGPoint As Global.dalnoNex.Xml.gIGL.GCGPoint
                For Each loCGPoint In loDocument.CGPoints.Items
                    loSiteMap.CGPoints.Items.Add(loCGPoint)
                Next
            End If

            Return loSiteMap

        Catch theException As Exception
            Throw New Exception("Error in GetSiteMap:" & theException.Message)
        End Try
    End Function

    Public Sub GetSurface(pvsXmlFileName As String, pvsOutputFileName As String, pvsSurfaceName As String)

        Try
            _ImportLandXml.GetSurface2(pvsXmlFileName, pvsOutputFileName, pvsSurfaceName)

        Catch theException As Exception
            Throw New Exception("Error in GetSurface:" & theException.Message)
        End Try

    End Sub

    Public Sub GetSurfaceV(pvsXmlFileName As String, pvsSurfaceName As String, ByRef proPoints As Global.dalnoNex.Xml.gIGL.GPoint3Ds, ByRef proFaces As Global.dalnoNex.Xml.gIGL.GFaces)

        Try
            _ImportLandXml.GetSurfaceV(pvsXmlFileName, pvsSurfaceName, proPoints, proFaces)

        Catch theException As Exception
            Throw New Exception("Error in GetSurfaceV:" & theException.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Surfaces are filtered by type, TIN unless another type is given. Names, types and the count
    ''' come back through the ByRef arguments.
    ''' </summary>
    Public Sub ListSurfaces(pvsXmlFileName As String, ByRef prsSurfaceNames() As String, ByRef prsSurfaceTypes() As String, ByRef priSurfaceCount As Short, Optional ByVal pvsSurfaceType As String = "TIN")

        Try
            _ImportLandXml.ListSurfaces2(pvsXmlFileName, prsSurfaceNames, prsSurfaceTypes, priSurfaceCount, pvsSurfaceType)

        Catch theException As Exception
            Throw New Exception("Error in ListSurfaces:" & theException.Message)
        End Try

    End Sub

    Public Sub ListAlignments(pvsXmlFileName As String, ByRef prsAlignmentNamesV() As String, ByRef prsAlignmentDescriptionsV() As String, ByRef priAlignmentCount As Short)

        Try
            _ImportLandXml.ListAlignments2(pvsXmlFileName, prsAlignmentNamesV, prsAlignmentDescriptionsV, priAlignmentCount)

        Catch theException As Exception
            Throw New Exception("Error in ListAlignments:" & theException.Message)
        End Try

    End Sub

End Class

End Namespace
