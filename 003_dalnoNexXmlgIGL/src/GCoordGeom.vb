' GCoordGeom keeps an ordered list of GLine, GCurve and GSpiral elements and converts it into KML
' placemarks, a LandXML CoordGeom element, a standalone XML file, and 3D or 4D polylines. The
' polylines are built by joining each element's own points in list order. The 4D path carries a
' running station from one element to the next and tells each element whether it overlaps a grade
' or parabolic curve of the vertical profile. GCurve implements the element contract for circular
' arcs, cutting each arc into chords computed from centre, start, end, radius and rotation.
' GDataPoint writes a point set as a LandXML DataPoints element.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports dalnoNex.Xml.KML
Imports dalnoNex.Xml.TextWriter

''' <summary>Summary description for GCoordGeom.</summary>
<Guid("1A1ACFC1-C60B-4a6c-BF99-16B4528A44E1"), ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GCoordGeom
    '''<summary>
    ''' Initializes a new instance of the <see cref="GCoordGeom"/> class.
    '''</summary>
    Public Sub New()
        ' The list starts empty so that a new instance passes every Count check.
        ' CoordGeomAtStation, ToLandXml, ToPolyLine3D and ToPolyLine4D cast each entry to
        ' ICoordGeom, so an entry that does not implement it makes them fail.
        _Items = New ArrayList
    End Sub

    Private _Items As ArrayList
    ''' <summary>
    ''' The setter accepts Nothing. After that, every method that reads Count or enumerates the list
    ''' fails with a wrapped exception.
    ''' </summary>
    Public Property Items() As System.Collections.ArrayList
        Get
            Return _Items
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _Items = Value
        End Set
    End Property

    ''' <summary>
    ''' Scans the list in order and returns the first element whose start and end stations enclose
    ''' Station, both ends inclusive. The list is not sorted or indexed, so the cost grows linearly
    ''' with its length.
    ''' </summary>
    Public Function CoordGeomAtStation(ByVal Station As Double) As ICoordGeom
        Try
            Dim cg As ICoordGeom
            For Each cg In Items
                ' A station on a shared joint matches two elements, and the one earlier in Items
                ' wins. For example, with a line from 0 to 50 and a curve from 50 to 80, station
                ' 50 returns the line.
                If cg.Start.Station <= Station And cg.End.Station >= Station Then Return cg
            Next
            ' A station before the first element, after the last one, or in a gap between elements
            ' gives Nothing rather than an error.
            Return Nothing
        Catch Ex As Exception
            ' Each method rethrows as a plain Exception whose text is the declaring type, the
            ' method name and the inner message. Nested failures therefore read as a chain, such
            ' as "Error in …GCoordGeom.ToKml:Error in …GCurve.ToKml:…". The original exception is
            ' not attached as InnerException.
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Each element builds its own line string, and this method wraps it in a placemark and adds it
    ''' to proFolder. Items that are not GLine, GCurve or GSpiral are passed over without error.
    ''' </summary>
    Public Sub ToKml(ByRef proFolder As dalnoNex.Xml.KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties)
        Try
            If Items.Count > 0 Then
                For Each cg As Object In Items
                    If TypeOf cg Is GLine Then
                        Dim LandXMLLineString As KLineString = CType(cg, GLine).ToKml(proFolder, pvoDocumentProperties)
                        Dim feat As New KPlacemark(CType(LandXMLLineString, KGeometry))
                        ' All three element kinds share one style reference, so they all render
                        ' the same in KML no matter their geometry type.
                        feat.styleUrl = "#LineStyle_Alignment"
                        proFolder.Features.Add(feat)
                    End If
                    If TypeOf cg Is GCurve Then
                        Dim LandXMLLineString As KLineString = CType(cg, GCurve).ToKml(proFolder, pvoDocumentProperties)
                        Dim feat As New KPlacemark(CType(LandXMLLineString, KGeometry))
                        feat.styleUrl = "#LineStyle_Alignment"
                        proFolder.Features.Add(feat)
                    End If
                    If TypeOf cg Is GSpiral Then
                        Dim LandXMLLineString As KLineString = CType(cg, GSpiral).ToKml(proFolder, pvoDocumentProperties)
                        Dim feat As New KPlacemark(CType(LandXMLLineString, KGeometry))
                        feat.styleUrl = "#LineStyle_Alignment"
                        proFolder.Features.Add(feat)
                    End If
                Next
            End If
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Sub

    Public Sub ToLandXml(ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            If Items.Count > 0 Then
                ' An empty list writes nothing at all, not an empty CoordGeom element. Each
                ' element writes its own child element between this start and the matching
                ' ElementEnd.
                proXmlTextWriter.ElementStart("CoordGeom")
                Dim cg As ICoordGeom
                For Each cg In Items
                    cg.ToLandXml(proXmlTextWriter)
                Next
                proXmlTextWriter.ElementEnd()
            End If
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty list. Otherwise it returns one polyline made of every element's
    ''' points, appended in list order. A list whose elements all yield no points gives an empty
    ''' polyline, not Nothing.
    ''' </summary>
    Public Function ToPolyLine3D() As GPolyLine3D
        Try
            Dim polyline3d As New GPolyLine3D
            If Items.Count > 0 Then
                Dim cg As ICoordGeom
                Dim pl As GPolyLine3D
                For Each cg In Items
                    pl = cg.ToPolyLine3D
                    ' Points are copied in the order each element returns them. Nothing is removed
                    ' at the joints between elements.
                    For Each p3d As GPoint3D In pl.PointList3D.Items
                        polyline3d.Add(p3d)
                    Next
                Next
            Else
                polyline3d = Nothing
            End If
            Return polyline3d
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds a station-tagged polyline across all elements. staStart is ByVal, so the caller's
    ''' value stays as passed, and only the local copy tmpStart advances.
    ''' </summary>
    Public Function ToPolyLine4D(ByVal staStart As Double, ByRef VerticalProfile As GVerticalProfile) As GPolyLine4D
        Try
            Dim tmpStart As Double = staStart
            Dim inVertProf As Boolean
            Dim PolyLine4D As New GPolyLine4D
            Dim pl As GPolyLine4D
            Dim hasVertProf As Boolean = False

            ' A profile that is Nothing and one with no items are treated alike: no element is
            ' reported as inside the profile.
            If Not VerticalProfile Is Nothing Then
                If VerticalProfile.Items.Count > 0 Then hasVertProf = True
            End If

            If Items.Count > 0 Then
                For Each c As ICoordGeom In Items
                    inVertProf = False

                    pl = New GPolyLine4D

                    'Determine whether c is inside vertical profile (if there is one) 
                    If hasVertProf Then
                        ' The check is computed separately for each element from its own start and
                        ' end stations.
                        inVertProf = InProfile(c.Start.Station, c.End.Station, VerticalProfile)
                    Else
                        inVertProf = False
                    End If

                    ' tmpStart is passed ByRef, so each element moves it forward by its own length
                    ' and the next element starts where the last one ended. For example, a start
                    ' of 1000 and a curve of length 50 hand 1050 to the following element.
                    pl = c.ToPolyLine4D(tmpStart, inVertProf)

                    For Each p4d As GPoint4D In pl.PointList4D.Items
                        PolyLine4D.Add(p4d)
                    Next
                Next
            Else
                PolyLine4D = Nothing
            End If

            Return PolyLine4D
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reports whether the closed station range overlaps any GGrade or GParaCurve in the profile.
    ''' Other item types in VerticalProfile.Items are ignored.
    ''' </summary>
    Private Function InProfile(ByVal StartStation As Double, ByVal EndStation As Double, ByRef VerticalProfile As GVerticalProfile) As Boolean

        Try

            Dim obj As Object
            For Each obj In VerticalProfile.Items
                If TypeOf obj Is GGrade Then
                    Dim gr As GGrade = CType(obj, GGrade)
                    ' The four tests together detect any overlap of two closed ranges, touching
                    ' ends included. For example, take an element from 100 to 200. A grade from
                    ' 150 to 300 matches the first test, a grade from 50 to 300 matches the third,
                    ' and a grade from 200 to 300 matches on the shared 200.
                    If gr.StationStart >= StartStation And gr.StationStart <= EndStation Then Return True
                    If gr.StationEnd >= StartStation And gr.StationEnd <= EndStation Then Return True
                    If StartStation >= gr.StationStart And StartStation <= gr.StationEnd Then Return True
                    If EndStation >= gr.StationStart And EndStation <= gr.StationEnd Then Return True
                End If


                ' These are the same four overlap tests, applied to parabolic curve items.
                If TypeOf obj Is GParaCurve Then
                    Dim pc As GParaCurve = CType(obj, GParaCurve)
                    If pc.StationStart >= StartStation And pc.StationStart <= EndStation Then Return True
                    If pc.StationEnd >= StartStation And pc.StationEnd <= EndStation Then Return True
                    If StartStation >= pc.StationStart And StartStation <= pc.StationEnd Then Return True
                    If EndStation >= pc.StationStart And EndStation <= pc.StationEnd Then Return True
                End If
            Next

            Return False

        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try

    End Function

    Public Sub ToFile(ByVal pvsFilename As String)
        Try
            Throw New NotImplementedException("ToFile")
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the elements to FileName in a simple custom XML layout, one element per item with
    ''' every value as a child element, unlike the attribute-based LandXML output.
    ''' </summary>
    Public Sub ToXml(ByVal FileName As String)
        Try
            ' ComputedStation counts from zero and is the sum of the lengths of the elements
            ' written before the current one. It does not depend on StationStart. For example, a
            ' line of 50 then a curve of 30 are written with 0 and 50. All numbers are written
            ' with the invariant culture, so the decimal separator is always a point.
            Dim ComputedStaion As Double = 0
            Dim xmlTextWriter As New CXmlTextWriter(FileName)
            With xmlTextWriter
                .DocumentStart()
                .ElementStart("CoordinateGeometry")
                Dim obj As Object
                For Each obj In Items
                    ' Each item is tested against all three types separately. An item of any other
                    ' type writes nothing and does not advance ComputedStation.
                    If TypeOf obj Is GLine Then
                        Dim Line As GLine
                        ' This narrowing assignment from Object compiles only because Option
                        ' Strict is Off. It fails at run time only if the type test above is
                        ' wrong.
                        Line = obj
                        .ElementStart("Line")
                        .ElementString("ComputedStation", ComputedStaion.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        ' The total is increased after the current value is written, so each
                        ' element reports the length of the elements before it and not its own.
                        ComputedStaion = ComputedStaion + Line.Length
                        .ElementString("StationStart", Line.Start.Station.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("Length", Line.Length.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("StationEnd", Line.End.Station.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("StartNorth", Line.Start.North.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("StartEast", Line.Start.East.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("EndNorth", Line.End.North.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("EndEast", Line.End.East.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementEnd()
                    End If
                    If TypeOf obj Is GCurve Then
                        Dim Curve As GCurve
                        Curve = obj
                        .ElementStart("Curve")
                        .ElementString("ComputedStation", ComputedStaion.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        ComputedStaion = ComputedStaion + Curve.Length
                        .ElementString("StationStart", Curve.Start.Station.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("Length", Curve.Length.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("StationEnd", Curve.End.Station.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("StartNorth", Curve.Start.North.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("StartEast", Curve.Start.East.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("CenterNorth", Curve.Center.North.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("CenterEast", Curve.Center.East.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("EndNorth", Curve.End.North.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("EndEast", Curve.End.East.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        ' Rotation is written with the enum's ToString, which gives the member
                        ' name, not the LandXML text that GCurve.ToLandXml gets from
                        ' RotationToString.
                        .ElementString("rot", Curve.rotation.ToString)
                        .ElementString("chord", Curve.chord.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        ' crvType is written exactly as stored, with no check against a fixed set
                        ' of values.
                        .ElementString("crvType", Curve.crvType)
                        .ElementString("radius", Curve.radius.ToString(System.Globalization.CultureInfo.InvariantCulture))

                        .ElementEnd()
                    End If
                    If TypeOf obj Is GSpiral Then
                        Dim Spiral As GSpiral
                        Spiral = obj
                        .ElementStart("Spiral")
                        .ElementString("ComputedStation", ComputedStaion.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        ComputedStaion = ComputedStaion + Spiral.Length
                        .ElementString("StationStart", Spiral.Start.Station.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("Length", Spiral.Length.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("StationEnd", Spiral.End.Station.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("StartNorth", Spiral.Start.North.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("StartEast", Spiral.Start.East.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("PiNorth", Spiral.PI.North.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("PiEast", Spiral.PI.East.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("EndNorth", Spiral.End.North.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementString("EndEast", Spiral.End.East.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        ' A stored radius of exactly -1 is written as the text INF. Any other
                        ' value, including 0, is written as a number.
                        If Spiral.radiusStart = -1 Then
                            .ElementString("radiusStart", "INF")
                        Else
                            .ElementString("radiusStart", Spiral.radiusStart.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        End If
                        If Spiral.radiusEnd = -1 Then
                            .ElementString("radiusEnd", "INF")
                        Else
                            .ElementString("radiusEnd", Spiral.radiusEnd.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        End If
                        .ElementString("rot", Spiral.rotation.ToString)
                        .ElementString("spiType", Spiral.spiType)
                        .ElementString("chord", Spiral.chord.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        .ElementEnd()
                    End If
                Next
                ' This closes CoordinateGeometry. The element pairs must balance before
                ' DocumentEnd and Close finish the file.
                .ElementEnd()
                .DocumentEnd()
                .Close()
            End With
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
        End Try
    End Sub

End Class

''' <summary>
''' A circular arc element. Its geometry depends on Start, Center, End, radius and rotation. Length,
''' chord and crvType are stored values that no method here derives from the geometry. AutoDual
''' exposes a COM dual interface, with no fixed Guid on this class.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GCurve
    Implements ICoordGeom
    '''<summary>
    ''' Initializes a new instance of the <see cref="GCurve"/> class.
    '''</summary>
    Public Sub New()
        ' Start, Center and End start as Nothing and must be set before any geometry, KML or
        ' LandXML method is called. Otherwise those calls fail with a wrapped exception.
        MyBase.New()
        _Start = Nothing
        _Center = Nothing
        _End = Nothing
    End Sub
    Private _Center As GPoint4D
    Public Property Center() As GPoint4D
        Get
            Return (Me._Center)
        End Get
        Set(ByVal Value As GPoint4D)
            Me._Center = Value
        End Set
    End Property

    Private _chord As Double = 0
    Public Property chord() As Double
        Get
            Return Me._chord
        End Get
        Set(ByVal Value As Double)
            Me._chord = Value
        End Set
    End Property

    Private _crvType As String = ""
    Public Property crvType() As String
        Get
            Return Me._crvType
        End Get
        Set(ByVal Value As String)
            Me._crvType = Value
        End Set
    End Property

    ''' <summary>
    ''' Length is used for the running station in ToPolyLine4D and as a zero guard. It is not
    ''' checked against radius times InternalAngle.
    ''' </summary>
    Private _length As Double = 0
    Public Property Length() As Double
        Get
            Return Me._length
        End Get
        Set(ByVal Value As Double)
            Me._length = Value
        End Set
    End Property

    Private _radius As Double = 0
    Public Property radius() As Double
        Get
            Return Me._radius
        End Get
        Set(ByVal Value As Double)
            Me._radius = Value
        End Set
    End Property

    ''' <summary>
    ''' An arc whose rotation is never set is treated as clockwise, which flips the sign of the
    ''' angle step in every tessellation and point lookup.
    ''' </summary>
    Private _rotation As CGIGL.RotationDirectionEnum = CGIGL.RotationDirectionEnum.CLOCKWISE
    Public Property rotation() As CGIGL.RotationDirectionEnum
        Get
            Return Me._rotation
        End Get
        Set(ByVal Value As CGIGL.RotationDirectionEnum)
            Me._rotation = Value
        End Set
    End Property

    Private _Start As GPoint4D
    Public Property Start() As GPoint4D Implements ICoordGeom.Start
        Get
            Return Me._Start
        End Get
        Set(ByVal Value As GPoint4D)
            Me._Start = Value
        End Set
    End Property

    Private _End As GPoint4D
    Public Property [End]() As GPoint4D Implements ICoordGeom.End
        Get
            Return Me._End
        End Get
        Set(ByVal Value As GPoint4D)
            Me._End = Value
        End Set
    End Property
    ''' <summary>
    ''' Reports whether Start or End lies in the closed station window, and if so returns that
    ''' endpoint's station through the ByRef argument.
    ''' </summary>
    Public Function IncludesEndpoint(ByVal pvdStation As Double, ByVal pvdNextStation As Double, ByRef prdInflectionPointStation As Double) As Boolean Implements ICoordGeom.IncludesEndpoint
        Try
            Dim ldStaA As Double
            Dim ldStaB As Double
            ' The window is widened by 1e-9 on each side so that float rounding does not exclude
            ' an endpoint sitting on a window edge. For example, with a window of 100 to 120, a
            ' start at 99.9999999995 still counts.
            ldStaA = pvdStation - 0.000000001
            ldStaB = pvdNextStation + 0.000000001

            ' Start is checked first, so when both endpoints fall in the window the start station
            ' is reported.
            If Start.Station >= ldStaA And Start.Station <= ldStaB Then
                prdInflectionPointStation = Start.Station
                Return True
            End If
            If [End].Station >= ldStaA And [End].Station <= ldStaB Then
                prdInflectionPointStation = [End].Station
                Return True
            End If
            ' On False the ByRef station keeps whatever value the caller passed in.
            Return False
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The KML line string is derived from the tessellated 3D polyline, so it has the same chord
    ''' density as ToPolyLine3D. proFolder is not written to here; the caller adds the placemark.
    ''' </summary>
    Public Function ToKml(ByRef proFolder As dalnoNex.Xml.KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties) As KLineString Implements ICoordGeom.ToKml

        Try
            Dim MyPolyLine3D As GPolyLine3D
            MyPolyLine3D = New GPolyLine3D
            MyPolyLine3D = Me.ToPolyLine3D


            Dim kl1 As New KLineString
            kl1 = MyPolyLine3D.ToKml(pvoDocumentProperties)
            Return kl1
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try

    End Function

    Public Sub ToLandXml(ByRef proXmlTextWriter As CXmlTextWriter) Implements ICoordGeom.ToLandXml
        Try
            proXmlTextWriter.ElementStart("Curve")
            ' The attributes are written right after ElementStart, ahead of the Start, Center and
            ' End child elements. Rotation goes through the shared LandXML helper rather than the
            ' enum name.
            proXmlTextWriter.AttributeString("rot", dalnoNex.Xml.LandXML.ILandXML.RotationToString(rotation))
            proXmlTextWriter.AttributeString("chord", chord.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.AttributeString("crvType", CType(crvType, String))
            proXmlTextWriter.AttributeString("length", Length.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.AttributeString("radius", radius.ToString(System.Globalization.CultureInfo.InvariantCulture))
            ' Each point child holds the point's own ToString text, so the coordinate format and
            ' order come from GPoint4D.
            proXmlTextWriter.ElementString("Start", Start.ToString)
            proXmlTextWriter.ElementString("Center", Center.ToString)
            proXmlTextWriter.ElementString("End", CType([End].ToString, String))
            proXmlTextWriter.ElementEnd()
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the arc with chords whose count comes from a chord of the radius at 0.05, turned
    ''' into a central angle by 2·asin(c/2r). The result holds Start, then the points inside the
    ''' arc, then End: n+1 points for n segments.
    ''' </summary>
    Public Function ToPolyLine3D() As GPolyLine3D Implements ICoordGeom.ToPolyLine3D

        Try
            Dim polyline3d As New GPolyLine3D
            Dim pAngleIncrement As Double
            Dim la As Double
            Dim clMidOrdinate As Double
            Dim lnumOfSegments As Int32
            Dim lAngleInc As Double
            Dim lSegRadius As Double
            Dim lSegChord As Double
            Dim lAngle As Double
            Dim lX As Double
            Dim lY As Double
            Dim p3d As GPoint3D
            ' A zero length or zero radius returns an empty polyline with no points at all, not
            ' even Start and End.
            If Me.Length = 0 Or Me.radius = 0 Then Return polyline3d
            polyline3d.PointList3D.Add(Me.Start)
            pAngleIncrement = Me.InternalAngle
            clMidOrdinate = CGIGL.ComputeChord(Me.radius, 0.05)
            la = 2 * Math.Asin(clMidOrdinate / (2 * Me.radius))
            ' Dividing the sweep by the per-chord angle and converting to Int32 rounds to the
            ' nearest whole number, with halves going to even. For example, a sweep of 0.53 rad
            ' with la of 0.1 gives 1 + 5.3, which rounds to 6 segments. At least one segment
            ' always results, so even a tiny arc yields Start and End.
            lnumOfSegments = 1 + pAngleIncrement / la
            ' The step is made even over the whole sweep, so every chord spans the same angle. For
            ' example, 0.53 / 6 gives about 0.0883 rad per segment.
            lAngleInc = pAngleIncrement / lnumOfSegments
            lSegRadius = Me.radius
            lSegChord = 2 * lSegRadius * Math.Sin(lAngleInc / 2)
            ' Clockwise arcs step through decreasing angles, because Cos and Sin measure angles
            ' counterclockwise.
            If Me.rotation = CGIGL.RotationDirectionEnum.CLOCKWISE Then lAngleInc = -1 * lAngleInc
            lAngle = Me.InitialAngle + lAngleInc
            Dim piCounter As Int32
            ' The loop makes only the n-1 points inside the arc. The exact Start and End are added
            ' outside the loop so the polyline meets the neighbouring elements at their stored
            ' points.
            For piCounter = 1 To lnumOfSegments - 1
                lX = Me.Center.X + lSegRadius * Math.Cos(lAngle)
                lY = Me.Center.Y + lSegRadius * Math.Sin(lAngle)
                p3d = New GPoint3D(lX, lY)
                polyline3d.PointList3D.Add(p3d)
                lAngle += lAngleInc
            Next
            polyline3d.PointList3D.Add(Me.End)

            Return polyline3d

        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Does the same chord tessellation as ToPolyLine3D, but gives each point inside the arc a
    ''' station, starting from prdStation. When it succeeds, it moves prdStation forward by Length
    ''' for the next element.
    ''' </summary>
    Public Function ToPolyLine4D(ByRef prdStation As Double, ByVal InVerticalProfile As Boolean) As GPolyLine4D Implements ICoordGeom.ToPolyLine4D
        Try

            Dim pAngleIncrement As Double
            Dim la As Double
            Dim clMidOrdinate As Double
            Dim lnumOfSegments As Int32
            Dim lAngleInc As Double
            Dim lSegRadius As Double
            Dim lSegChord As Double
            Dim lAngle As Double
            Dim lX As Double
            Dim lY As Double
            Dim p4d As GPoint4D
            Dim ldPointStation As Double
            Dim polyline4d As New GPolyLine4D

            ' This early return leaves prdStation unchanged, so a degenerate curve adds nothing to
            ' the running station.
            If Me.Length = 0 Or Me.radius = 0 Then Return polyline4d

            ldPointStation = prdStation

            polyline4d.PointList4D.Add(Me.Start)
            pAngleIncrement = Me.InternalAngle
            clMidOrdinate = CGIGL.ComputeChord(Me.radius, 0.05)
            la = 2 * Math.Asin(clMidOrdinate / (2 * Me.radius))
            lnumOfSegments = 1 + pAngleIncrement / la
            lAngleInc = pAngleIncrement / lnumOfSegments
            lSegRadius = Me.radius
            lSegChord = 2 * lSegRadius * Math.Sin(lAngleInc / 2)
            If Me.rotation = CGIGL.RotationDirectionEnum.CLOCKWISE Then lAngleInc = -1 * lAngleInc
            lAngle = Me.InitialAngle + lAngleInc
            Dim piCounter As Int32
            For piCounter = 1 To lnumOfSegments - 1
                lX = Me.Center.X + lSegRadius * Math.Cos(lAngle)
                lY = Me.Center.Y + lSegRadius * Math.Sin(lAngle)
                p4d = New GPoint4D(lX, lY)
                ' The station advances by chord length, 2r·sin(step/2), which is slightly less
                ' than the arc length r·step. For example, r = 100 and a step of 0.1 give 9.9958
                ' per point instead of 10.
                ldPointStation = ldPointStation + lSegChord
                p4d.Station = ldPointStation
                polyline4d.PointList4D.Add(p4d)
                lAngle += lAngleInc
            Next
            ' End keeps its own stored station, not one computed from the running sum.
            polyline4d.PointList4D.Add(Me.End)

            prdStation = prdStation + Length
            Return polyline4d

        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finds the point on the circle at a given station. The arc distance from Start is turned into
    ''' an angle as distance divided by radius, measured from InitialAngle. For example, radius 100,
    ''' start station 500 and station 531.4159 give 0.314 rad.
    ''' </summary>
    Public Function ToPoint4D(ByVal Station As Double, ByRef VertProf As GVerticalProfile) As GPoint4D Implements ICoordGeom.ToPoint4D
        Try
            Dim StationOnCurve As Double
            Dim X As Double
            Dim Y As Double
            Dim Z As Double
            StationOnCurve = Station - Me.Start.Station
            Dim lAngleInc As Double
            ' Stations outside the range from Start to End are not clamped. The angle simply
            ' continues along the same circle.
            lAngleInc = StationOnCurve / Me.radius
            If Me.rotation = CGIGL.RotationDirectionEnum.CLOCKWISE Then lAngleInc = -1 * lAngleInc
            X = Me.Center.X + Me.radius * Math.Cos(Me.InitialAngle + lAngleInc)
            Y = Me.Center.Y + Me.radius * Math.Sin(Me.InitialAngle + lAngleInc)

            ' Z stays -909090 unless the profile reports an item containing the station.
            Z = -909090
            Dim i As Int32
            ' VertProf is used with no Nothing check. StationInProfile sets i, which selects the
            ' profile item that supplies the elevation.
            If VertProf.StationInProfile(Station, i) Then
                Z = CType(VertProf.Items.Item(i), IVertGeom).ElevationAtStation(Station)
            End If
            Return New GPoint4D(X, Y, Z, Station)
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The angle of Start as seen from Center. The trigonometry here uses it as radians, since it
    ''' is passed straight to Cos and Sin.
    ''' </summary>
    Public ReadOnly Property InitialAngle() As Double
        Get
            Try

                Dim Angle As Double = CGIGL.ComputeAngle(Me.Center.X, Me.Center.Y, Me.Start.X, Me.Start.Y)
                Return Angle


            Catch Ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The sweep from Start to End in the arc's rotation direction. When the raw difference has the
    ''' wrong sign, 2π is added to it.
    ''' </summary>
    Public ReadOnly Property InternalAngle() As Double
        Get
            Try
                Dim lInternalAngle As Double
                Dim lStartAngle As Double = Me.InitialAngle
                Dim lEndAngle As Double
                lEndAngle = CGIGL.ComputeAngle(Me.Center.X, Me.Center.Y, Me.End.X, Me.End.Y)
                ' For example, start 6.109 and end 0.1745 rad counterclockwise give 0.1745 + 2π −
                ' 6.109, about 0.349 rad (20°). Equal start and end angles give a full 2π.
                If Me.rotation = CGIGL.RotationDirectionEnum.COUNTER_CLOCKWISE Then
                    If lEndAngle > lStartAngle Then
                        lInternalAngle = lEndAngle - lStartAngle
                    Else
                        lInternalAngle = lEndAngle + (2 * Math.PI) - lStartAngle
                    End If
                Else
                    ' These are the same angles as the counterclockwise example, mirrored. A
                    ' clockwise arc from 6.109 to 0.1745 sweeps 6.109 − 0.1745, about 5.93 rad
                    ' (340°).
                    If lStartAngle > lEndAngle Then
                        lInternalAngle = lStartAngle - lEndAngle
                    Else
                        lInternalAngle = lStartAngle + (2 * Math.PI) - lEndAngle
                    End If
                End If
                Return lInternalAngle
            Catch Ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
            End Try
        End Get
    End Property
End Class

''' <summary>
''' A polyline written to LandXML as a DataPoints element that carries its point-geometry label.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GDataPoint
    Inherits GPolyLine
    Private _pointGeometry As String = ""
    Public Property pointGeometry() As String
        Get
            Return (Me._pointGeometry)
        End Get
        Set(ByVal Value As String)
            Me._pointGeometry = Value
        End Set
    End Property

    Public Sub ToLandXml(ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("DataPoints")
            ' The name and desc attributes are written only when they are not empty, while
            ' pointGeometry is always written, even when it is an empty string.
            If Me.name <> "" Then proXmlTextWriter.AttributeString("name", Me.name)
            If Me.desc <> "" Then proXmlTextWriter.AttributeString("desc", Me.desc)
            proXmlTextWriter.AttributeString("pointGeometry", Me.pointGeometry)
            ' Either point list may be Nothing, and each one that is present writes its own child
            ' content under DataPoints.
            If Not PointList2D Is Nothing Then
                PointList2D.ToLandXml(proXmlTextWriter)
            End If
            If Not PointList3D Is Nothing Then
                PointList3D.ToLandXml(proXmlTextWriter)
            End If
            proXmlTextWriter.ElementEnd()
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub
End Class
