Imports System.IO
Imports System.Xml
Imports dalnoNex.Xml.gIGL
Imports dalnoNex.Xml.LandXML

<TestFixture>
Public Class LandXmlTests

    ''' <summary>
    ''' Every test reads this sample. The assertions rely on its contents: three CG points, the
    ''' alignments CL-Main and Ramp-B, and one surface named Ground.
    ''' </summary>
    Private ReadOnly msSite As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "site.xml")

    ''' <summary>
    ''' A GUID name lets tests run side by side without clashing. Each caller deletes the file it
    ''' makes.
    ''' </summary>
    Private Function TempFile(ByVal psExtension As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & psExtension)
    End Function

    ''' <summary>
    ''' Settings for UTM zone 18 north in meters, shared by the KML projection tests.
    ''' </summary>
    Private Function UtmProperties() As GDocumentProperties
        Dim loProperties As New GDocumentProperties
        loProperties.CoordinateReferenceSystem = CGIGL.CoordinateReferenceSystemEnum.UniversalTransverseMercator
        loProperties.Zone = 18
        loProperties.HemisphereNS = CGIGL.Hemisphere_NS_Enum.NORTH
        loProperties.Units = CGIGL.LinearUnitsEnum.meters
        Return loProperties
    End Function

    ' --- one test per job ---

    <Test>
    Public Sub ImportReadsUnitsPointsAlignmentsAndSurfaces()
        Dim loImport As New GImportLandXml
        Dim loDoc As GDocument = loImport.ToGiGL(msSite)
        Assert.AreEqual("meter", loDoc.Units.linearUnit)
        Assert.AreEqual(3, loDoc.CGPoints.Items.Count)
        ' A point with both a code and a desc keeps its code.
        Dim lsDesc As String = TempFile(".xml")
        ' The altered copy adds a desc right after code="IRON", leaving site.xml unchanged. The
        ' assertion then shows that code wins over desc.
        File.WriteAllText(lsDesc, File.ReadAllText(msSite).Replace("code=""IRON""", "code=""IRON"" desc=""Iron pin"""))
        Assert.AreEqual("IRON", CType(loImport.ToGiGL(lsDesc).CGPoints.Items(0), GCGPoint).code)
        File.Delete(lsDesc)
        Assert.AreEqual(2, loDoc.Alignments.Items.Count)
        Dim loMain As GAlignment = loDoc.Alignments.Items(0)
        ' The element types of CL-Main's geometry, in file order: a line, a spiral, a curve, a
        ' spiral and a line.
        Assert.AreEqual({"GLine", "GSpiral", "GCurve", "GSpiral", "GLine"}, (From o As Object In loMain.CoordGeom.Items Select o.GetType.Name).ToArray())
        Assert.AreEqual(1, loMain.ProfAligns.Items.Count)
        Dim loGround As GSurface = loDoc.Surfaces.Items(0)
        Dim loTIN As GTIN = loGround.TINs.Items(0)
        ' Six counts compared in one array: 5 TIN points, 4 faces, and one each of boundary,
        ' breakline, contour and data point.
        Assert.AreEqual({5, 4, 1, 1, 1, 1}, {loTIN.Points.Items.Count, loTIN.Faces.Items.Count, loGround.Boundaries.Items.Count, loGround.Breaklines.Items.Count, loGround.Contours.Items.Count, loGround.DataPoints.Items.Count})
        Dim lsNames() As String = Nothing, lsOther() As String = Nothing, liCount As Short
        ' Fills the ByRef arrays with names and a second string per alignment. In the expected
        ' result, Ramp-B's second entry repeats its name while CL-Main's is its desc.
        loImport.ListAlignments2(msSite, lsNames, lsOther, liCount)
        Assert.AreEqual({"CL-Main", "Ramp-B"}, lsNames)
        Assert.AreEqual({"Main centreline", "Ramp-B"}, lsOther)
        loImport.ListSurfaces2(msSite, lsNames, lsOther, liCount)
        Assert.AreEqual({"Ground"}, lsNames)
        ' The numbers of a PVI or ParaCurve may be parted by several blanks.
        Assert.AreEqual(102.0, New GPVI(" 100  102 ").elevation)
        Assert.AreEqual(104.0, New GParaCurve(" 200  104 ", 40).Elevation)
    End Sub

    <Test>
    Public Sub AlignmentPolylineIsDensifiedAndCarriesTheProfile()
        Dim loAlign As GAlignment = New GImportLandXml().GetAlignment(msSite, "CL-Main")
        ' Builds the polyline from CL-Main and its first profile, so each point gets a Z from that
        ' profile.
        Dim loPolyline As New GAlignmentPolyline(loAlign, loAlign.ProfAligns.Items(0))
        Dim loFirst As GPoint4D = loPolyline.Items(0), loLast As GPoint4D = loPolyline.Items(loPolyline.Items.Count - 1)
        Assert.Greater(loPolyline.Items.Count, 100)
        ' The ends match the alignment's ends: station 1000 at elevation 100, and station 1470 at
        ' elevation 101.95.
        Assert.AreEqual({1000.0, 100.0, 1470.0, 101.95}, {loFirst.Station, loFirst.Z, loLast.Station, loLast.Z})
        ' Stations follow the distance along the line: no step of the polyline strays from it.
        For i As Integer = 1 To loPolyline.Items.Count - 1
            Dim a As GPoint4D = loPolyline.Items(i - 1), b As GPoint4D = loPolyline.Items(i)
            ' Each step's station change must equal its plan distance to within 0.01. This holds
            ' across lines, spirals and curves alike.
            Assert.AreEqual(b.Station - a.Station, Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2), 0.01, "at station " & b.Station)
            Assert.IsTrue(b.HasElevation)
        Next
        Dim loCurve As New GParaCurve("200 104", 40)
        loCurve.StartPVI(100, 102) : loCurve.EndPVI(300, 100)
        ' Grades 0.02 in and -0.04 out over 40: the radius is (1 + 0.01^2)^1.5 / 0.0015.
        Assert.AreEqual(666.8, loCurve.RadiusOfCurvature(), 0.1)
        ' A PVI before a curve gets its grade to the curve's start.
        Dim loProfAlign As New GProfAlign
        ' A profile of PVI, PVI, ParaCurve, PVI. Per the expected types, GVerticalProfile turns
        ' each plain PVI into a GGrade and keeps the ParaCurve.
        loProfAlign.Items.AddRange({New GPVI(0, 100), New GPVI(100, 102), New GParaCurve("200 104", 40), New GPVI(300, 100)})
        Assert.AreEqual({"GGrade", "GGrade", "GParaCurve", "GGrade"}, (From o As Object In New GVerticalProfile(loProfAlign).Items Select o.GetType.Name).ToArray())
    End Sub

    <Test>
    Public Sub UnknownAlignmentGivesTheErrorAlignment()
        Dim loAlign As GAlignment = New GImportLandXml().GetAlignment(msSite, "Nope")
        ' An unknown name does not throw. It returns an alignment named "Error" with the reason in
        ' desc.
        Assert.AreEqual({"Error", "Alignment not found"}, {loAlign.name, loAlign.desc})
        ' That alignment, with no profile, yields no polyline points.
        Assert.AreEqual(0, New GAlignmentPolyline(loAlign, Nothing).Items.Count)
    End Sub

    <Test>
    Public Sub SurfaceGoesToTextFileAndMemory()
        Dim lsOut As String = TempFile(".txt")
        Dim loImport As New GImportLandXml
        ' Writes the named surface as text: a **POINTS section with the point number followed by
        ' its coordinates, then a **FACES section of point-index triples. Skip(7) starts at the
        ' **FACES header.
        loImport.GetSurface2(msSite, lsOut, "Ground")
        Dim lsLines() As String = File.ReadAllLines(lsOut)
        File.Delete(lsOut)
        Assert.AreEqual({"**POINTS", "1,583000,4507000,100"}, lsLines.Take(2).ToArray())
        Assert.AreEqual({"**FACES", "1,2,5", "2,3,5", "3,4,5", "4,1,5"}, lsLines.Skip(7).ToArray())
        Dim loPoints As GPoint3Ds = Nothing, loFaces As GFaces = Nothing
        ' Fills the ByRef point and face collections in memory instead of writing a file. A face's
        ' ToString joins its indices with spaces.
        loImport.GetSurfaceV(msSite, "Ground", loPoints, loFaces)
        Assert.AreEqual(5, loPoints.Items.Count)
        Assert.AreEqual("2 3 5", loFaces.Items(1).ToString)
        ' A quad face keeps its fourth index in the F element.
        Assert.AreEqual("2 3 5 6", New GFace(2, 3, 5, 6).ToString)
    End Sub

    <Test>
    Public Sub TreeListsAlignmentsPointsAndSurfaces()
        ' The path constructor loads XmlDoc, which the tree builder then shares instead of
        ' reloading.
        Dim loImport As New GImportLandXml(msSite)
        Dim loTree As New GTreeLandXml With {.XmlDoc = loImport.XmlDoc}
        Dim loRoot As New Windows.Forms.TreeNode("site")
        ' Per the assertions, the top-level nodes are the three collections. Alignment nodes read
        ' as name and desc, and CG point nodes as name:code.
        loTree.TreeLandXml(msSite, loRoot)
        Assert.AreEqual({"Alignments", "CgPoints", "Surfaces"}, (From n As Windows.Forms.TreeNode In loRoot.Nodes Select n.Text).ToArray())
        Assert.AreEqual("CL-Main Main centreline", loRoot.Nodes(0).Nodes(0).Text)
        Assert.AreEqual({"CP1:IRON", "CP2:NAIL", "BM1:BENCH"}, (From n As Windows.Forms.TreeNode In loRoot.Nodes(1).Nodes Select n.Text).ToArray())
        Assert.AreEqual({"Definition", "SourceData"}, (From n As Windows.Forms.TreeNode In loRoot.Nodes(2).Nodes(0).Nodes Select n.Text).ToArray())
    End Sub

    <Test>
    Public Sub LandXmlWrittenOutReadsBackTheSame()
        Dim lsOut As String = TempFile(".xml")
        Dim loImport As New GImportLandXml
        ' A round trip: the file is written and then reimported through the same importer. The
        ' checks that follow compare the reimported document with the sample's known values.
        loImport.ToGiGL(msSite).ToLandXml(lsOut)
        Dim loDoc As GDocument = loImport.ToGiGL(lsOut)
        ' edgeTrim is an XML boolean, in lower case, and reads back.
        StringAssert.Contains("edgeTrim=""true""", File.ReadAllText(lsOut))
        Assert.IsTrue(CType(CType(loDoc.Surfaces.Items(0), GSurface).Boundaries.Items(0), GBoundary3D).edgeTrim)
        File.Delete(lsOut)
        Assert.AreEqual({"meter", "squareMeter"}, {loDoc.Units.linearUnit, loDoc.Units.areaUnit})
        Assert.AreEqual({"CP1", "CP2", "BM1"}, (From p As GCGPoint In loDoc.CGPoints.Items Select p.name).ToArray())
        ' Items(1) is the first spiral, which enters the curve from an infinite radius (-1) to 250
        ' over 60.
        Dim loSpiral As GSpiral = CType(loDoc.Alignments.Items(0), GAlignment).CoordGeom.Items(1)
        Assert.AreEqual({-1.0, 250.0, 60.0}, {loSpiral.radiusStart, loSpiral.radiusEnd, loSpiral.Length})
        Assert.AreEqual(CGIGL.RotationDirectionEnum.COUNTER_CLOCKWISE, loSpiral.rotation)
        Assert.AreEqual(4, CType(CType(loDoc.Surfaces.Items(0), GSurface).TINs.Items(0), GTIN).Faces.Items.Count)
    End Sub

    <Test>
    Public Sub LandXmlWrittenOutReadsBackTheSameWhereTheDecimalSeparatorIsAComma()
        ' The thread's culture is saved so the Finally block restores it, keeping other tests in
        ' their original culture.
        Dim loCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Dim lsOut As String = TempFile(".xml")
        Try
            ' de-DE uses a comma as its decimal separator. The write and read must still use
            ' points, or 79.6591 would not read back.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Dim loImport As New GImportLandXml
            loImport.ToGiGL(msSite).ToLandXml(lsOut)
            Dim loDoc As GDocument = loImport.ToGiGL(lsOut)
            Dim loMain As GAlignment = loDoc.Alignments.Items(0)
            Dim loCurve As GCurve = loMain.CoordGeom.Items(2)
            Dim loPoint As GCGPoint = loDoc.CGPoints.Items(0)
            Dim loPVI As GPVI = loMain.ProfAligns.Items(0).Items(2)
            Assert.AreEqual({79.6591, 4507182.9893, 99.5, 101.95}, {loCurve.chord, loCurve.Start.North, loPoint.Elevation, loPVI.elevation})
            ' The gigl job's coordinate geometry file and WKT write numbers with a point too.
            loMain.CoordGeom.ToXml(lsOut)
            StringAssert.Contains("<chord>79.6591</chord>", File.ReadAllText(lsOut))
            Assert.AreEqual("POINT (0.5 1.5)", New GPoint2D(0.5, 1.5).ToWKT)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = loCulture
            File.Delete(lsOut)
        End Try
    End Sub

    <Test>
    Public Sub KmlProjectsUtmToLatitudeLongitude()
        Dim lsOut As String = TempFile(".kml")
        ' Projects the document with the UTM settings and writes the resulting KML to lsOut.
        Call New GImportLandXml().ToGiGL(msSite).ToKml(UtmProperties()).ToKml(lsOut)
        Dim loKml As New XmlDocument
        loKml.Load(lsOut)
        File.Delete(lsOut)
        Dim loNs As New XmlNamespaceManager(loKml.NameTable)
        ' KML elements sit in a default namespace, so XPath needs the "k" prefix bound to it.
        loNs.AddNamespace("k", loKml.DocumentElement.NamespaceURI)
        Assert.AreEqual({"Alignments", "CGPoints", "Surfaces"}, (From n As XmlNode In loKml.SelectNodes("/k:kml/k:Document/k:Folder/k:name", loNs) Select n.InnerText).ToArray())
        ' CP1 lies at 582990 E, 4506980 N in UTM zone 18 north.
        Dim lsCoordinates() As String = loKml.SelectSingleNode("//k:Placemark[k:name='CP1']//k:coordinates", loNs).InnerText.Trim.Split(","c)
        Assert.AreEqual(-74.0175, Double.Parse(lsCoordinates(0), Globalization.CultureInfo.InvariantCulture), 0.0005)
        Assert.AreEqual(40.7096, Double.Parse(lsCoordinates(1), Globalization.CultureInfo.InvariantCulture), 0.0005)
        ' The Ground TIN folder holds one Placemark per face, four in all.
        Assert.AreEqual(4, loKml.SelectNodes("//k:Folder[k:name='TIN Ground']/k:Placemark", loNs).Count)
    End Sub

    <Test>
    Public Sub GiglXmlHoldsTheDocument()
        Dim lsOut As String = TempFile(".xml")
        Dim loDoc As GDocument = New GImportLandXml().ToGiGL(msSite)
        loDoc.id = "site"
        ' The writer is handed to the document before ToKml. The file is then loaded as XML and
        ' its Document element's ID is checked.
        loDoc.oXmlTextWriter = New dalnoNex.Xml.TextWriter.CXmlTextWriter(lsOut)
        loDoc.ToKml()
        Dim loXml As New XmlDocument
        loXml.Load(lsOut)
        File.Delete(lsOut)
        Assert.AreEqual("site", loXml.DocumentElement("Document").GetAttribute("ID"))
    End Sub

    ' --- rules the jobs rest on ---

    <Test>
    Public Sub CoordinatesAreReadNorthThenEast()
        Dim loPoint As GCGPoint = New GImportLandXml().ToGiGL(msSite).CGPoints.Items(0)
        ' LandXML lists north before east, so X (east) comes from the second number and Y (north)
        ' from the first.
        Assert.AreEqual({582990.0, 4506980.0, 99.5}, {loPoint.X, loPoint.Y, loPoint.Z})
        ' ToString writes the coordinates back in LandXML order: north, east, elevation.
        Assert.AreEqual("4506980 582990 99.5", loPoint.ToString)
    End Sub

    <Test>
    Public Sub StationsAccumulateAlongTheGeometryFromStaStart()
        Dim loDoc As GDocument = New GImportLandXml().ToGiGL(msSite)
        ' The End stations accumulate element lengths from the start station 1000: +150 = 1150,
        ' +60 = 1210, +80 = 1290, +60 = 1350 and +120 = 1470.
        Dim loStations = From o As ICoordGeom In CType(loDoc.Alignments.Items(0), GAlignment).CoordGeom.Items Select o.End.Station
        Assert.AreEqual({1150.0, 1210.0, 1290.0, 1350.0, 1470.0}, loStations.ToArray())
        ' The first element of Ramp-B starts at station 0.
        Assert.AreEqual(0.0, CType(CType(loDoc.Alignments.Items(1), GAlignment).CoordGeom.Items(0), GLine).Start.Station)
    End Sub

    <Test>
    Public Sub InfiniteRadiusIsMinusOneAndWrittenBackAsInf()
        ' Items(3) is the second spiral, which leaves the curve's radius 250 towards an infinite
        ' radius.
        Dim loSpiral As GSpiral = CType(New GImportLandXml().ToGiGL(msSite).Alignments.Items(0), GAlignment).CoordGeom.Items(3)
        ' radiusEnd="inf" in the file: the case does not matter.
        Assert.AreEqual({250.0, -1.0}, {loSpiral.radiusStart, loSpiral.radiusEnd})
        Dim lsOut As String = TempFile(".xml")
        Dim loWriter As New dalnoNex.Xml.TextWriter.CXmlTextWriter(lsOut)
        loSpiral.ToLandXml(loWriter)
        ' The writer is closed before the file is loaded, so the single Spiral element is complete
        ' and becomes the document element.
        loWriter.Close()
        Dim loXml As New XmlDocument
        loXml.Load(lsOut)
        File.Delete(lsOut)
        Assert.AreEqual({"250", "INF"}, {loXml.DocumentElement.GetAttribute("radiusStart"), loXml.DocumentElement.GetAttribute("radiusEnd")})
    End Sub

    <Test>
    Public Sub SpiralPolylineBendsTowardsItsRotationAndMeetsItsEnd()
        Dim loSpiral As GSpiral = CType(New GImportLandXml().ToGiGL(msSite).Alignments.Items(0), GAlignment).CoordGeom.Items(1)
        Dim loPoints As ArrayList = loSpiral.ToPolyLine3D().PointList3D.Items
        ' The last interior point. Interior points are spaced by Length divided by the number of
        ' segments, so its distance to End should be one step, within 0.001.
        Dim loBeforeEnd As GPoint3D = loPoints(loPoints.Count - 2)
        Dim ldStep As Double = loSpiral.Length / (loPoints.Count - 1)
        Assert.AreEqual(ldStep, Math.Sqrt((loSpiral.End.X - loBeforeEnd.X) ^ 2 + (loSpiral.End.Y - loBeforeEnd.Y) ^ 2), 0.001)
        ' Counter-clockwise, a left-hand bend: the middle point lies right of the chord from Start to End.
        Dim loMiddle As GPoint3D = loPoints(loPoints.Count \ 2)
        ' The z-component of the cross product of the Start-to-End chord with the Start-to-middle
        ' vector. A negative value puts the middle point right of the chord.
        Dim ldCross As Double = (loSpiral.End.X - loSpiral.Start.X) * (loMiddle.Y - loSpiral.Start.Y) - (loSpiral.End.Y - loSpiral.Start.Y) * (loMiddle.X - loSpiral.Start.X)
        Assert.Less(ldCross, 0)
    End Sub

    <Test>
    Public Sub TwoDimensionalPointsHonourTheHemisphere()
        Dim loPoint As New GPoint2D(582990, 4506980)
        ' A 2D point must project exactly as a 3D point with the same X and Y.
        Assert.AreEqual(New GPoint3D(582990, 4506980).ToKml(UtmProperties()).ToString, loPoint.ToKml(UtmProperties()).ToString)
    End Sub

    <Test>
    Public Sub TwoDimensionalPolylineTakesPointsAndDropsARepeat()
        Dim loLine As New GPolyLine2D
        ' The third point repeats the second, so Add keeps only two points.
        For Each loPoint As GPoint2D In {New GPoint2D(0, 0), New GPoint2D(1, 0), New GPoint2D(1, 0)}
            loLine.Add(loPoint)
        Next
        Assert.AreEqual(2, loLine.PointList2D.Items.Count)
    End Sub

    <Test>
    Public Sub StatePlaneAndBritishGridProjectToLatitudeLongitude()
        Dim loProperties As New GDocumentProperties With {.CoordinateReferenceSystem = CGIGL.CoordinateReferenceSystemEnum.BritishNationalGrid}
        ' Ordnance Survey's worked example: 651409.903 E, 313177.270 N lies near 52.658 N, 1.717 E.
        Dim lsCoordinates() As String = New GPoint3D(651409.903, 313177.27).ToKml(loProperties).ToString.Split(","c)
        Assert.AreEqual(1.716, Double.Parse(lsCoordinates(0), Globalization.CultureInfo.InvariantCulture), 0.005)
        Assert.AreEqual(52.658, Double.Parse(lsCoordinates(1), Globalization.CultureInfo.InvariantCulture), 0.005)
        ' New York Long Island (3104), in feet: its false origin, 984250 ft E, lies at 40.1667 N, 74 W.
        loProperties = New GDocumentProperties With {.CoordinateReferenceSystem = CGIGL.CoordinateReferenceSystemEnum.StatePlane, .Zone = 3104, .Units = CGIGL.LinearUnitsEnum.feet}
        ' A point at the zone's false easting and northing 0, given in feet.
        lsCoordinates = New GPoint3D(984250, 0).ToKml(loProperties).ToString.Split(","c)
        Assert.AreEqual(-74.0, Double.Parse(lsCoordinates(0), Globalization.CultureInfo.InvariantCulture), 0.001)
        Assert.AreEqual(40.1667, Double.Parse(lsCoordinates(1), Globalization.CultureInfo.InvariantCulture), 0.001)
    End Sub

    <Test>
    Public Sub ImportErrorsNameTheFaultyPart()
        Dim lsBad As String = TempFile(".xml")
        ' A Curve whose rot value is not a recognized LandXML rotation. The message must name both
        ' ProcessCurve and the bad value.
        File.WriteAllText(lsBad, "<LandXML><Alignments><Alignment name=""A""><CoordGeom><Curve rot=""left"" length=""1""/></CoordGeom></Alignment></Alignments></LandXML>")
        Dim loError As Exception = Assert.Throws(Of Exception)(Sub() Call New GImportLandXml().ToGiGL(lsBad))
        StringAssert.Contains("ProcessCurve", loError.Message)
        StringAssert.Contains("Invalid LandXML Rotation value (left)", loError.Message)
        ' A root element other than LandXML is rejected as a whole.
        File.WriteAllText(lsBad, "<Other/>")
        loError = Assert.Throws(Of Exception)(Sub() Call New GImportLandXml().ToGiGL(lsBad))
        StringAssert.Contains("is not a LandXML document", loError.Message)
        File.Delete(lsBad)
        ' The unknown surface name must appear in the error, and the second File.Delete does not
        ' throw even though the file is already gone.
        loError = Assert.Throws(Of Exception)(Sub() Call New GImportLandXml().GetSurface2(msSite, lsBad, "Nope"))
        StringAssert.Contains("No <Surface> Nope", loError.Message)
        File.Delete(lsBad)
    End Sub

End Class
