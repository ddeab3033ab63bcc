' Builds a KML document in memory from folder, point, line and overlay calls, then passes it to
' the document's own KML output. Start replaces the document and stores the altitude mode that
' AddPoint uses. AddFolder switches the current folder that AddGroundOverlay, AddLine and AddPoint
' fill, while AddScreenOverlay adds straight to the document. Each line gets a style named with a
' GUID, and each styled point gets a numbered pair of styles joined by a style map. Every public
' method rewraps any failure as a plain Exception whose message starts with the method's name.
Option Explicit On

Imports dalnoNex.Xml.KML


Namespace dalnoNex.Library.KML

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class KmlDocument


    ''' <summary>
    ''' Set only by Start and read only by AddPoint; AddLine takes its own mode on each call.
    ''' </summary>
    Private _AltitudeMode As CKML.AltitudeModeEnum
    Private _Document As KDocument
    ''' <summary>
    ''' _Folder is the current target for AddGroundOverlay, AddLine and AddPoint. The folder made in
    ''' the constructor is never added to _Document here; only AddFolder and Start attach a folder.
    ''' </summary>
    Private _Folder As KFolder
    ''' <summary>
    ''' Used only by IsGoogleEarthRunning, which asks it whether a process named googleearth is
    ''' running.
    ''' </summary>
    Private _MCP As Utilities.MCP.CProcess
    ''' <summary>
    ''' Counter behind StyleIndex; Start doesn't reset it, so style numbers keep rising across
    ''' documents built by one instance.
    ''' </summary>
    Private _StyleIndex As Integer


    Public ReadOnly Property IsGoogleEarthInstalled() As Boolean
        Get
            Return (True)
        End Get
    End Property

    Public ReadOnly Property IsGoogleEarthRunning() As Boolean
        Get
            Return _MCP.IsRunning("googleearth")
        End Get
    End Property

    ''' <summary>
    ''' Each read increments the counter before returning it, giving 1, 2, 3 and so on, so AddPoint
    ''' reads it once and builds all of a point's style names from that one value.
    ''' </summary>
    Private ReadOnly Property StyleIndex() As Integer
        Get
            _StyleIndex += 1
            Return (_StyleIndex)
        End Get
    End Property


    ''' <summary>
    ''' Leaves _AltitudeMode at its default value until Start sets it.
    ''' </summary>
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


    ''' <summary>
    ''' pvsXmlFileName goes to the KDocument constructor, and a non-empty pvsFolderName is added at
    ''' the top level through AddFolder, which also makes it the current folder.
    ''' </summary>
    Public Sub Start(pvsXmlFileName As String, Optional ByVal pvsFolderName As String = "", Optional ByVal pveAltitudeMode As CKML.AltitudeModeEnum = CKML.AltitudeModeEnum.clampToGround)

        Try
            _AltitudeMode = pveAltitudeMode
            ' Replaces the whole document, so styles, folders and features added before Start are
            ' dropped. When pvsFolderName is empty, a new unnamed folder is attached to the
            ' document and becomes the current target.
            _Document = New KDocument(pvsXmlFileName)
            If pvsFolderName <> "" Then
                AddFolder(pvsFolderName, "")
            Else
                _Folder = New KFolder
                _Document.Features.Add(_Folder)
            End If
        Catch theException As Exception
            Throw New Exception("Error in Start :" & theException.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a folder at the document's top level or inside a named parent, and makes it the current
    ''' folder for later adds.
    ''' </summary>
    Public Sub AddFolder(pvsFolderName As String, Optional ByVal pvsParentName As String = "")

        Dim loFeature As Object

        Try
            ' _Folder is replaced before the parent is checked, so if the parent lookup throws,
            ' later adds still go to this new folder, which is attached nowhere.
            _Folder = New KFolder(pvsFolderName)
            If pvsParentName = "" Then
                _Document.Features.Add(_Folder)
            Else
                ' The parent is found by name in the document's Features collection and must be a
                ' KFolder; any other kind of feature is rejected.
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
            ' The ArgumentException is rewrapped, so callers get a plain Exception whose message
            ' carries both texts, such as "Error in AddFolder :Feature X not found.".
            Throw New Exception("Error in AddFolder :" & theException.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The href becomes the overlay's image, and the north, south, east and west bounds with
    ''' rotation become its box; the overlay goes into the current folder.
    ''' </summary>
    Public Sub AddGroundOverlay(pvsName As String, pvsDescription As String, pvsHref As String, pvdNorth As Double, pvdSouth As Double, pvdEast As Double, pvdWest As Double, Optional ByVal pvdRotation As Double = 0.0)

        Dim loKGroundOverlay As KGroundOverlay

        Try
            Dim loIcon As KIcon = New KIcon(pvsHref)
            Dim loLatLonBox As KLatLonBox = New KLatLonBox(pvdNorth, pvdSouth, pvdEast, pvdWest, pvdRotation)
            loKGroundOverlay = New KGroundOverlay(pvsName, pvsDescription, loIcon, loLatLonBox)
            _Folder.Features.Add(loKGroundOverlay)
        Catch theException As Exception
            Throw New Exception("Error in AddGroundOverlay :" & theException.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The array is passed ByRef but only read; each entry becomes one point of the line, in array
    ''' order.
    ''' </summary>
    Public Sub AddLine(pvsName As String, pvsDescription As String, pvlColor As Integer, pviWidth As Short, ByRef pvtLatLongElevV() As CLatLongElev, Optional ByVal pveAltitudeMode As CKML.AltitudeModeEnum = CKML.AltitudeModeEnum.clampToGround)

        Try
            ' A new GUID on each call keeps line style names unique, so every line has its own
            ' style even when colors and widths repeat.
            Dim lsStyleName As String = "LineStyle_" & UUID.cGUID.GetGUID
            Dim loLineStyle As New KLineStyle(lsStyleName, IKML.KmlColorString(pvlColor), pviWidth)
            _Document.Styles.Add(loLineStyle)

            Dim loLineString As New KLineString
            ' Uses the pveAltitudeMode given to this call, not the one set by Start.
            loLineString.altitudeMode = CKML.AltitudeModeToString(pveAltitudeMode)
            Dim loLatLongElev As CLatLongElev
            Dim loCoords As KCoordinates
            Dim loPoint As KPoint
            For Each loLatLongElev In pvtLatLongElevV
                If loLatLongElev.Elevation = -909090 Then
                    ' KCoordinates takes longitude before latitude, with the hemisphere letters E
                    ' and N.
                    loCoords = New KCoordinates(loLatLongElev.Longitude, loLatLongElev.Latitude, -909090, "E", "N")
                Else
                    loCoords = New KCoordinates(loLatLongElev.Longitude, loLatLongElev.Latitude, loLatLongElev.Elevation, "E", "N")
                End If
                loPoint = New KPoint(loCoords)
                loLineString.Add(loPoint)
            Next
            ' The placemark points to its style by "#" plus the style name, which is how KML links
            ' a feature to a style in the document.
            Dim loPlacemark = New KPlacemark(pvsName, loLineString, pvsDescription, "#" & lsStyleName)
            _Folder.Features.Add(loPlacemark)
        Catch theException As Exception
            Throw New Exception("Error in AddLine :" & theException.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one placemark with optional label and icon styling; -1 for either color means that
    ''' part gets no color style.
    ''' </summary>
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
            ' Unlike AddLine, the altitude mode comes from _AltitudeMode, which Start sets.
            loPoint.altitudeMode = CKML.AltitudeModeToString(_AltitudeMode)

            'Label name and description.
            If pvsLabelDescription.IndexOf(ControlChars.CrLf, StringComparison.InvariantCulture) >= 0 Then
                ' Only CRLF pairs become <br>; a bare LF is kept. Every CRLF is replaced,
                ' including one at position 0.
                Dim ls As String = pvsLabelDescription.Replace(ControlChars.CrLf, "<br>")
                pvsLabelDescription = ls
            End If
            Dim loMark As KPlacemark
            loMark = New KPlacemark(pvsLabelName, loPoint, pvsLabelDescription, "")

            ' One counter read per call gives matching names; the third AddPoint call on an
            ' instance uses sn3, sn3HL and sm3.
            Dim lsIndex As String = StyleIndex.ToString
            Dim lsStyleName As String = "sn" & lsIndex
            Dim lsStyleNameHighlight As String = "sn" & lsIndex & "HL"
            Dim lsStyleNameMap As String = "sm" & lsIndex
            Dim loLabelStyle As KLabelStyle
            Dim loLabelStyleHighlight As KLabelStyle
            Dim loKStyle As KStyle
            Dim loKStyleHighlight As KStyle
            ' With a label color, the normal label has scale 1 and the highlight label has scale
            ' 1.2, each in its own style.
            If pviLabelColor <> -1 Then
                'Label Styles for Highlights.
                loLabelStyle = New KLabelStyle(pviLabelColor, 1)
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
            ' With an icon color, the icon styles are merged into the label styles if those exist,
            ' or else they start new styles under the same names.
            If pviIconColor <> -1 Then
                loIconStyle = New KIconStyle(pviIconColor, 1)
                loIconStyleHighlight = New KIconStyle(pviIconColor, 1.2) 'Enlarge 20% for highlight.

                'Heading.
                If (pvdHeading <> 0) Then
                    loIconStyle.heading = pvdHeading
                    loIconStyleHighlight.heading = pvdHeading
                End If

                'Icon.
                If pvsIconUri <> "" Then
                    Dim loIcon As New KIcon
                    loIcon.href = pvsIconUri
                    loIconStyle.Icon = loIcon
                    ' Both styles share the same KIcon instance.
                    loIconStyleHighlight.Icon = loIcon

                End If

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

                ' In this branch pviIconColor is -1, so the highlight style is built with -1 and
                ' scale 1.2, while the normal style uses KIconStyle's defaults.
                loIconStyle = New KIconStyle   'Don't use color because it doesn't show up
                loIconStyleHighlight = New KIconStyle(pviIconColor, 1.2) 'Enlarge 20% for highlight.
                Dim loIcon As New KIcon
                loIcon.href = pvsIconUri
                loIconStyle.Icon = loIcon
                loIconStyleHighlight.Icon = loIcon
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

            ' The map is added only when both styles exist; in every branch above they are created
            ' together, so any label color, icon color or icon URI gives the placemark styleUrl
            ' #smN, and otherwise it keeps the empty style URL.
            If loKStyle IsNot Nothing Then
                'Add styles.
                _Document.Styles.Add(loKStyle)
                If loKStyleHighlight IsNot Nothing Then
                    _Document.Styles.Add(loKStyleHighlight)

                    'Add stylemap.
                    Dim loKStyleMap As KStyleMap
                    ' The style map pairs the normal and highlight styles by URL, so a KML viewer
                    ' shows the 1.2-scaled style when the point is highlighted.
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

    ''' <summary>
    ''' Screen overlays go straight into the document's Features, not into the current folder, so
    ''' AddFolder does not affect where they land.
    ''' </summary>
    Public Sub AddScreenOverlay(pvsName As String, pvsDescription As String, pvsHref As String, pvdOverlayX As Double, pvsOverlayXUnits As String, pvdOverlayY As Double, pvsOverlayYUnits As String, pvdScreenX As Double, pvsScreenXUnits As String, pvdScreenY As Double, pvsScreenYUnits As String, Optional ByVal pvdRotationX As Double = 0, Optional ByVal pvsRotationXUnits As String = "pixels", Optional ByVal pvdRotationY As Double = 0, Optional ByVal pvsRotationYUnits As String = "pixels", Optional ByVal pvdSizeX As Double = 0, Optional ByVal pvsSizeXUnits As String = "pixels", Optional ByVal pvdSizeY As Double = 0, Optional ByVal pvsSizeYUnits As String = "pixels", Optional ByVal pvdRotation As Double = 0)

        Try
            Dim loIcon As KIcon = New KIcon(pvsHref)
            ' Each KVec2 pairs an x value and unit with a y value and unit; rotation and size
            ' default to 0 pixels.
            Dim loOverlayXY As New KVec2(pvdOverlayX, pvsOverlayXUnits, pvdOverlayY, pvsOverlayYUnits)
            Dim loScreenXY As New KVec2(pvdScreenX, pvsScreenXUnits, pvdScreenY, pvsScreenYUnits)
            Dim loRotationXY As New KVec2(pvdRotationX, pvsRotationXUnits, pvdRotationY, pvsRotationYUnits)
            Dim loSizeXY As New KVec2(pvdSizeX, pvsSizeXUnits, pvdSizeY, pvsSizeYUnits)
            Dim loKScreenOverlay As KScreenOverlay
            loKScreenOverlay = New KScreenOverlay(pvsName, pvsDescription, loIcon, loOverlayXY, loScreenXY, loRotationXY, loSizeXY)
            _Document.Features.Add(loKScreenOverlay)
        Catch theException As Exception
            Throw New Exception("Error in AddScreenOverlay :" & theException.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Hands output to KDocument.ToKml, whose document was created with the file name given to
    ''' Start, so call it after all Add calls.
    ''' </summary>
    Public Sub ToKml()

        Try
            _Document.ToKml()
        Catch theException As Exception
            Throw New Exception("Error in KmlDocument.ToKml :" & theException.Message)
        End Try

    End Sub

End Class

End Namespace
