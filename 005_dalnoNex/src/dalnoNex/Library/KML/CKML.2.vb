Option Explicit On

Imports dalnoNex.Xml.KML


Namespace dalnoNex.Library.KML

''' <summary>
''' Builds one KML document in steps. Start sets the document and altitude mode, AddFolder picks the
''' folder that later overlays, lines and points go into, and ToKml passes the result to
''' KDocument.ToKml. Every method rethrows a failure as a plain Exception that carries only the
''' original message behind a method prefix.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class KmlDocument


    Private _AltitudeMode As CKML.AltitudeModeEnum
    Private _Document As KDocument
    ''' <summary>
    ''' _Folder is the current target for AddGroundOverlay, AddLine and AddPoint. The folder made in
    ''' the constructor is never added to _Document here; only AddFolder attaches a folder.
    ''' </summary>
    Private _Folder As KFolder
    Private _MCP As Utilities.MCP.CProcess
    Private _StyleIndex As Integer


    Public ReadOnly Property IsGoogleEarthInstalled() As Boolean
        Get
            Return (True)
        End Get
    End Property

    Public ReadOnly Property IsGoogleEarthRunning() As Boolean
        Get
            ' This checks only for a process named googleearth.
            Return _MCP.IsRunning("googleearth")
        End Get
    End Property

    Private ReadOnly Property StyleIndex() As Integer
        Get
            ' Each read advances the counter, so read it only once per point. The first AddPoint
            ' gets 1 and uses sn1, sn1HL and sm1; a second read would split those names across two
            ' numbers.
            _StyleIndex += 1
            Return (_StyleIndex)
        End Get
    End Property


    Public Sub New()

        Try
            _Document = New KDocument
            _Folder = New KFolder
            _MCP = New Utilities.MCP.CProcess
            _StyleIndex = 0
        Catch theException As Exception
            Throw New Exception("Error in KmlDocument constructor() :" & theException.Message)
        End Try

    End Sub


    Public Sub Start(pvsXmlFileName As String, Optional ByVal pvsFolderName As String = "", Optional ByVal pveAltitudeMode As CKML.AltitudeModeEnum = CKML.AltitudeModeEnum.clampToGround)

        Try
            ' Only AddPoint uses _AltitudeMode; AddLine takes its own altitude mode argument.
            _AltitudeMode = pveAltitudeMode
            ' Replaces the whole document, so styles, folders and features added before Start are
            ' dropped. When pvsFolderName is empty, _Folder is not reset and still points at the
            ' previous folder.
            _Document = New KDocument(pvsXmlFileName)
            If pvsFolderName <> "" Then AddFolder(pvsFolderName, "")
        Catch theException As Exception
            Throw New Exception("Error in Start :" & theException.Message)
        End Try

    End Sub

    Public Sub AddFolder(pvsFolderName As String, Optional ByVal pvsParentName As String = "")

        Dim loFeature As Object

        Try
            ' The new folder becomes the current target before the parent checks run, so if they
            ' throw, _Folder has already been replaced.
            _Folder = New KFolder(pvsFolderName)
            If pvsParentName = "" Then
                _Document.Features.Add(_Folder)
            Else
                If _Document.Features.Exists(pvsParentName) Then
                    loFeature = _Document.Features(pvsParentName)
                    If TypeOf loFeature Is KFolder Then
                        CType(loFeature, KContainer).Features.Add(_Folder)
                    Else
                        Throw New ArgumentException("Feature " & pvsParentName & " must be a folder.", "pvsParentName")
                    End If
                Else
                    Throw New ArgumentException("Feature " & pvsParentName & " not found.", "pvsParentName")
                End If
            End If
        Catch theException As Exception
            ' The ArgumentExceptions above reach the caller as a plain Exception with this prefix,
            ' so callers cannot catch them by type.
            Throw New Exception("Error in AddFolder :" & theException.Message)
        End Try

    End Sub

    Public Sub AddGroundOverlay(pvsName As String, pvsDescription As String, pvsHref As String, pvdNorth As Double, pvdSouth As Double, pvdEast As Double, pvdWest As Double, Optional ByVal pvdRotation As Double = 0.0)

        Dim loKGroundOverlay As KGroundOverlay

        Try
            Dim loIcon As KIcon = New KIcon(pvsHref)
            ' Bounds are given as north, south, east, west, not in the longitude-first order used
            ' for coordinates.
            Dim loLatLonBox As KLatLonBox = New KLatLonBox(pvdNorth, pvdSouth, pvdEast, pvdWest, pvdRotation)
            loKGroundOverlay = New KGroundOverlay(pvsName, pvsDescription, loIcon, loLatLonBox)
            ' The overlay goes into the current folder, unlike AddScreenOverlay.
            _Folder.Features.Add(loKGroundOverlay)
        Catch theException As Exception
            Throw New Exception("Error in AddGroundOverlay :" & theException.Message)
        End Try

    End Sub

    Public Sub AddLine(pvsName As String, pvsDescription As String, pvlColor As Integer, pviWidth As Short, ByRef pvtLatLongElevV() As CLatLongElev, Optional ByVal pveAltitudeMode As CKML.AltitudeModeEnum = CKML.AltitudeModeEnum.clampToGround)

        Try
            ' The GUID name gives every line its own style, independent of the StyleIndex counter
            ' used by AddPoint. Lines with the same color and width still each add a separate
            ' style.
            Dim lsStyleName As String = "LineStyle_" & UUID.cGUID.GetGUID
            Dim loLineStyle As New KLineStyle(lsStyleName, IKML.KmlColorString(pvlColor), pviWidth)
            _Document.Styles.Add(loLineStyle)

            Dim loLineString As New KLineString
            loLineString.altitudeMode = CKML.AltitudeModeToString(pveAltitudeMode)
            Dim loLatLongElev As CLatLongElev
            Dim loCoords As KCoordinates
            Dim loPoint As KPoint
            For Each loLatLongElev In pvtLatLongElevV
                ' KML coordinates are written longitude first, then latitude, then altitude.
                If loLatLongElev.Elevation = -909090 Then
                    loCoords = New KCoordinates(loLatLongElev.Longitude, loLatLongElev.Latitude, -909090, "E", "N")
                Else
                    loCoords = New KCoordinates(loLatLongElev.Longitude, loLatLongElev.Latitude, loLatLongElev.Elevation, "E", "N")
                End If
                loPoint = New KPoint(loCoords)
                loLineString.Add(loPoint)
            Next
            ' The # prefix makes the style URL refer to the style by its id within this document.
            Dim loPlacemark = New KPlacemark(pvsName, loLineString, pvsDescription, "#" & lsStyleName)
            _Folder.Features.Add(loPlacemark)
        Catch theException As Exception
            Throw New Exception("Error in AddLine :" & theException.Message)
        End Try

    End Sub

    Public Sub AddPoint(pvdLatitude As Double, pvdLongitude As Double, Optional ByVal pvdElevation As Double = -909090, Optional ByVal pvsLabelName As String = "Point", Optional ByVal pviLabelColor As Integer = -1, Optional ByVal pvsLabelDescription As String = "", Optional ByVal pvsIconUri As String = "", Optional ByVal pviIconColor As Integer = -1, Optional ByVal pvdHeading As Double = 0)

        Try

            'Coordinates.
            Dim loCoords As KCoordinates
            If pvdElevation = -909090 Then
                loCoords = New KCoordinates(pvdLongitude, pvdLatitude, -909090, "E", "N")
            Else
                loCoords = New KCoordinates(pvdLongitude, pvdLatitude, pvdElevation, "E", "N")
            End If
            Dim loPoint As New KPoint(loCoords)
            ' Points take the altitude mode given to Start, not a per-call argument.
            loPoint.altitudeMode = CKML.AltitudeModeToString(_AltitudeMode)

            'Label name and description.
            If pvsLabelDescription.IndexOf(ControlChars.CrLf, StringComparison.InvariantCulture) > 0 Then
                ' Only CRLF pairs become <br>; a bare LF is kept. The test is > 0, so when the
                ' first CRLF is at position 0 nothing in the description is replaced, including
                ' later CRLFs.
                Dim ls As String = pvsLabelDescription.Replace(ControlChars.CrLf, "<br>")
                pvsLabelDescription = ls
            End If
            Dim loMark As KPlacemark
            loMark = New KPlacemark(pvsLabelName, loPoint, pvsLabelDescription, "")

            ' StyleIndex is read once here so all three names share one number; for example, 3
            ' gives sn3, sn3HL and sm3. The number is used up even when no style is added, so the
            ' numbers in the document can have gaps.
            Dim lsIndex As String = StyleIndex.ToString
            Dim lsStyleName As String = "sn" & lsIndex
            Dim lsStyleNameHighlight As String = "sn" & lsIndex & "HL"
            Dim lsStyleNameMap As String = "sm" & lsIndex
            Dim loLabelStyle As KLabelStyle
            Dim loLabelStyleHighlight As KLabelStyle
            Dim loKStyle As KStyle
            Dim loKStyleHighlight As KStyle
            ' A label color of -1 means no label style is made.
            If pviLabelColor <> -1 Then
                'Label Styles for Highlights.
                loLabelStyle = New KLabelStyle(pviLabelColor, 1)
                ' The highlight label is drawn at 1.2 times the normal scale.
                loLabelStyleHighlight = New KLabelStyle(pviLabelColor, 1.2)
                loKStyle = New KStyle(lsStyleName, loLabelStyle)
                loKStyleHighlight = New KStyle(lsStyleNameHighlight, loLabelStyleHighlight)
            Else
                loLabelStyle = Nothing
                loLabelStyleHighlight = Nothing
                loKStyle = Nothing
                loKStyleHighlight = Nothing
            End If

            'Icon style.
            Dim loIconStyle As KIconStyle
            Dim loIconStyleHighlight As KIconStyle
            ' An icon color of -1 means no colored icon style. A point with an icon URI but no
            ' color is handled in the ElseIf branch below.
            If pviIconColor <> -1 Then
                loIconStyle = New KIconStyle(pviIconColor, 1)
                loIconStyleHighlight = New KIconStyle(pviIconColor, 1.2) 'Enlarge 20% for highlight.

                'Heading.
                If (pvdHeading <> 0) Then
                    ' A heading of 0 is not written, so the styles keep whatever heading
                    ' KIconStyle starts with.
                    loIconStyle.heading = pvdHeading
                    loIconStyleHighlight.heading = pvdHeading
                End If

                'Icon.
                If pvsIconUri <> "" Then
                    Dim loIcon As New KIcon
                    loIcon.href = pvsIconUri
                    loIconStyle.Icon = loIcon
                    loIconStyleHighlight.Icon = loIcon

                End If

                ' A label style may already exist from above. If so, the icon style is added to it
                ' rather than creating a second style with the same name.
                If loKStyle Is Nothing Then
                    loKStyle = New KStyle(lsStyleName, loIconStyle)
                Else
                    loKStyle.IconStyle = loIconStyle
                End If
                If loKStyleHighlight Is Nothing Then
                    loKStyleHighlight = New KStyle(lsStyleNameHighlight, loIconStyleHighlight)
                Else
                    loKStyleHighlight.IconStyle = loIconStyleHighlight
                End If

            ElseIf pvsIconUri <> "" Then

                loIconStyle = New KIconStyle   'Don't use color because it doesn't show up
                loIconStyleHighlight = New KIconStyle(pviIconColor, 1.2) 'Enlarge 20% for highlight.
                Dim loIcon As New KIcon
                loIcon.href = pvsIconUri
                loIconStyle.Icon = loIcon
                If loKStyle Is Nothing Then
                    loKStyle = New KStyle(lsStyleName, loIconStyle)
                Else
                    loKStyle.IconStyle = loIconStyle
                End If
                If loKStyleHighlight Is Nothing Then
                    loKStyleHighlight = New KStyle(lsStyleNameHighlight, loIconStyleHighlight)
                Else
                    loKStyleHighlight.IconStyle = loIconStyleHighlight
                End If
            End If

            ' Styles are added only when a label color, an icon color or an icon URI was given;
            ' otherwise the placemark keeps the empty style URL. Both styles are always created
            ' together, so the style map is added whenever the normal style is.
            If loKStyle IsNot Nothing Then
                'Add styles.
                _Document.Styles.Add(loKStyle)
                If loKStyleHighlight IsNot Nothing Then
                    _Document.Styles.Add(loKStyleHighlight)

                    'Add stylemap.
                    Dim loKStyleMap As KStyleMap
                    ' The style map pairs the normal style with the highlight style, which Google
                    ' Earth shows while the pointer is over the point.
                    loKStyleMap = New KStyleMap(lsStyleNameMap, "#" & lsStyleName, "#" & lsStyleNameHighlight)
                    _Document.StyleMaps.Add(loKStyleMap)
                    loMark.styleUrl = "#" & lsStyleNameMap
                End If
            End If

            'Add the placemark to the Folder.
            _Folder.Features.Add(loMark)
        Catch theException As Exception
            Throw New Exception("Error in AddPoint :" & theException.Message)
        End Try

    End Sub

    Public Sub AddScreenOverlay(pvsName As String, pvsDescription As String, pvsHref As String, pvdOverlayX As Double, pvsOverlayXUnits As String, pvdOverlayY As Double, pvsOverlayYUnits As String, pvdScreenX As Double, pvsScreenXUnits As String, pvdScreenY As Double, pvsScreenYUnits As String, Optional ByVal pvdRotationX As Double = 0, Optional ByVal pvsRotationXUnits As String = "pixels", Optional ByVal pvdRotationY As Double = 0, Optional ByVal pvsRotationYUnits As String = "pixels", Optional ByVal pvdSizeX As Double = 0, Optional ByVal pvsSizeXUnits As String = "pixels", Optional ByVal pvdSizeY As Double = 0, Optional ByVal pvsSizeYUnits As String = "pixels", Optional ByVal pvdRotation As Double = 0)

        Try
            Dim loIcon As KIcon = New KIcon(pvsHref)
            Dim loOverlayXY As New KVec2(pvdOverlayX, pvsOverlayXUnits, pvdOverlayY, pvsOverlayYUnits)
            Dim loScreenXY As New KVec2(pvdScreenX, pvsScreenXUnits, pvdScreenY, pvsScreenYUnits)
            Dim loRotationXY As New KVec2(pvdRotationX, pvsRotationXUnits, pvdRotationY, pvsRotationYUnits)
            Dim loSizeXY As New KVec2(pvdSizeX, pvsSizeXUnits, pvdSizeY, pvsSizeYUnits)
            Dim loKScreenOverlay As KScreenOverlay
            loKScreenOverlay = New KScreenOverlay(pvsName, pvsDescription, loIcon, loOverlayXY, loScreenXY, loRotationXY, loSizeXY)
            ' Screen overlays are added at document level, not to the current folder.
            _Document.Features.Add(loKScreenOverlay)
        Catch theException As Exception
            Throw New Exception("Error in AddScreenOverlay :" & theException.Message)
        End Try

    End Sub

    Public Sub ToKml()

        Try
            _Document.ToKml()
        Catch theException As Exception
            Throw New Exception("Error in KmlDocument.ToKml :" & theException.Message)
        End Try

    End Sub

End Class

End Namespace


Namespace dalnoNex.Xml.KML

''' <summary>
''' Holds a latitude, longitude and elevation. Elevation starts at -909090, and AddPoint and AddLine
''' compare against that exact value.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class CLatLongElev

    Public Property Elevation() As Double

    Public Property Latitude() As Double

    Public Property Longitude() As Double

    Public Sub New()
        MyBase.New()

        Elevation = -909090
        _Longitude = 0.0
        _Latitude = 0.0

    End Sub

    Public Sub New(pvdLatitude As Double, pvdLongitude As Double, Optional ByVal pvdElevation As Double = -909090)

        ' Me.New runs first, so elevation starts at -909090 and is overwritten only by a different
        ' value.
        Me.New()

        Try
            _Longitude = pvdLongitude
            _Latitude = pvdLatitude
            If pvdElevation <> -909090 Then
                _Elevation = pvdElevation
            End If
        Catch theException As Exception
            Throw New Exception("Error in CLatLongElev constructor(Lat,Long,Elev) :" & theException.Message)
        End Try

    End Sub

    Public Sub New(pviLatitudeDegrees As Short, pviLatitudeMinutes As Short, pvdLatitudeSeconds As Double, pviLongitudeDegrees As Short, pviLongitudeMinutes As Short, pvdLongitudeSeconds As Double)

        ' This form takes no elevation, so it keeps the -909090 set by Me.New.
        Me.New()

        Try
            _Latitude = Utilities.Conversion.Convert.LatLongFromComponents(pviLatitudeDegrees, pviLatitudeMinutes, pvdLatitudeSeconds)
            _Longitude = Utilities.Conversion.Convert.LatLongFromComponents(pviLongitudeDegrees, pviLongitudeMinutes, pvdLongitudeSeconds)
        Catch theException As Exception
            Throw New Exception("Error in CLatLongElev constructor(LaD,LaM,LaS,LoD,LoM,LoS) :" & theException.Message)
        End Try

    End Sub

End Class

End Namespace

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


Namespace My.Resources

''' <summary>
'''   Een sterk getypte resourceklasse voor het opzoeken van gelokaliseerde tekenreeksen, enzovoort.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module Resources

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''   Retourneert de in de cache opgeslagen ResourceManager die door deze klasse wordt gebruikt.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                ' Created on first use and cached afterwards. The base name passed is Resources,
                ' looked up in this assembly.
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '''<summary>
    '''   Overschrijft de CurrentUICulture-eigenschap van de huidige thread voor alle
    '''   resourcetoewijzingen die gebruikmaken van deze sterk getypte resourceklasse.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property
End Module

End Namespace

Namespace My

<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Synchronized wraps the settings so that one shared instance can be used from several
    ''' threads.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save-functionaliteit"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        ' Settings are saved at shutdown only when the application's save-on-exit option is on.
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region

    Public Shared ReadOnly Property [Default]() As MySettings
        Get

#If _MyType = "WindowsForms" Then
                   ' Checked again inside the lock so the shutdown handler is added only once,
                   ' even when several threads read Default at the same time.
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
            Return defaultInstance
        End Get
    End Property
End Class
End Namespace

Namespace My

  <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
   Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
   Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
  Friend Module MySettingsProperty
    
    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
    Friend ReadOnly Property Settings() As Global.My.MySettings
      Get
        Return Global.My.MySettings.Default
      End Get
    End Property
  End Module
End Namespace
