Imports dalnoNex.Xml.KML

Public Class KmlTests

    ''' <summary>
    ''' Writes the document through ToKml to a temporary file and loads it back. It deletes the file
    ''' and hands back the parsed XML. Through the ByRef ns it also returns a namespace manager that
    ''' binds the prefix "k" to the KML namespace. Every XPath in these tests needs that prefix,
    ''' because the written elements sit in that namespace and an unprefixed path would match
    ''' nothing.
    ''' </summary>
    Private Shared Function Written(ByVal doc As KDocument, ByRef ns As XmlNamespaceManager) As XmlDocument
        Dim file As String = IO.Path.GetTempFileName()
        doc.ToKml(file)
        Dim xml As New XmlDocument
        xml.Load(file)
        ' Load has already read the whole file into memory, so it can be deleted before any
        ' assertion runs.
        IO.File.Delete(file)
        ns = New XmlNamespaceManager(xml.NameTable)
        ns.AddNamespace("k", IKML.xml_ns_Google_Earth)
        Return xml
    End Function

    <Test>
    Public Sub DocumentWithFoldersStylesAndOverlaysIsWrittenAsKml()
        Dim doc As New KDocument
        doc.LookAt = New KLookAt(-75.62, 40.03, 0, 1500, 45, 0, IKML.AltitudeMode_clampToGround)
        ' KmlColorString(255, 0, 0) is red. The test below shows it gives "ff0000ff" in KML's
        ' alpha-blue-green-red order.
        doc.Styles.Add(New KLineStyle("road", IKML.KmlColorString(255, 0, 0), 3))
        doc.Styles.Add(New KStyle("bh", New KIconStyle(&HFF00, 1)))
        doc.Styles.Add(New KStyle("bhHL", New KIconStyle(&HFF00, 1.2)))
        ' The "#" in "#bh" and "#bhHL" makes each one a reference to a style id in this same
        ' document. The assertion below reads the first one back as the "normal" pair of the map.
        doc.StyleMaps.Add(New KStyleMap("bhMap", "#bh", "#bhHL"))
        doc.Styles.Add(New KStyle("bhIcon", New KIconStyle(&HFF00, 1) With {.Icon = New KIcon("bh.png")}))
        Dim folder As New KFolder("Boreholes")
        ' The placemark points at the style map "#bhMap", not at a style directly. The assertion
        ' on this placemark selects it by that styleUrl.
        folder.Features.Add(New KPlacemark("BH-1", New KPoint(New KCoordinates(-75.621, 40.031)), "", "#bhMap"))
        Dim road As New KLineString
        road.Add(New KPoint(New KCoordinates(-75.625, 40.028)))
        road.Add(New KPoint(New KCoordinates(-75.615, 40.032)))
        folder.Features.Add(New KPlacemark("Road", road, "", "#road"))
        doc.Features.Add(folder)
        doc.Features.Add(New KGroundOverlay("Plan", "", New KIcon("plan.png"), New KLatLonBox(40.035, 40.025, -75.61, -75.63)))
        ' Both units strings of the second KVec2 are written as attributes of screenXY. The
        ' assertion below reads "insetPixels" back as yunits. The two Nothing arguments produce no
        ' size element at all, rather than an empty one.
        doc.Features.Add(New KScreenOverlay("Legend", "", New KIcon("legend.png"), New KVec2(0, "fraction", 1, "fraction"),
                                            New KVec2(10, "pixels", 10, "insetPixels"), Nothing, Nothing))

        Dim ns As XmlNamespaceManager = Nothing
        Dim xml As XmlDocument = Written(doc, ns)
        Dim d As XmlNode = xml.SelectSingleNode("/k:kml/k:Document", ns)
        Assert.AreEqual("1500", d.SelectSingleNode("k:LookAt/k:range", ns).InnerText)
        Assert.AreEqual("#bh", d.SelectSingleNode("k:StyleMap[@id='bhMap']/k:Pair[k:key='normal']/k:styleUrl", ns).InnerText)
        Assert.AreEqual("1.2", d.SelectSingleNode("k:Style[@id='bhHL']/k:IconStyle/k:scale", ns).InnerText)
        Assert.AreEqual("bh.png", d.SelectSingleNode("k:Style[@id='bhIcon']/k:IconStyle/k:Icon/k:href", ns).InnerText)
        Assert.AreEqual("3", d.SelectSingleNode("k:Style[@id='road']/k:LineStyle/k:width", ns).InnerText)
        Dim marks As XmlNode = d.SelectSingleNode("k:Folder[k:name='Boreholes']", ns)
        Assert.AreEqual("-75.621,40.031", marks.SelectSingleNode("k:Placemark[k:styleUrl='#bhMap']/k:Point/k:coordinates", ns).InnerText)
        ' A LineString writes a space before every point, so two points give " -75.625,40.028
        ' -75.615,40.032" with a leading space. A single Point above is written with no space.
        Assert.AreEqual(" -75.625,40.028 -75.615,40.032", marks.SelectSingleNode("k:Placemark[k:name='Road']/k:LineString/k:coordinates", ns).InnerText)
        Assert.AreEqual("plan.png", d.SelectSingleNode("k:GroundOverlay/k:Icon/k:href", ns).InnerText)
        Assert.AreEqual("40.035", d.SelectSingleNode("k:GroundOverlay/k:LatLonBox/k:north", ns).InnerText)
        Assert.AreEqual("insetPixels", d.SelectSingleNode("k:ScreenOverlay/k:screenXY/@yunits", ns).Value)
        Assert.IsNull(d.SelectSingleNode("k:ScreenOverlay/k:size", ns))
        ' A document among the features is written as a Document with its styles and features.
        Dim inner As New KDocument With {.name = "Inner"}
        inner.Styles.Add(New KStyle("innerStyle", New KIconStyle(&HFF00, 1)))
        inner.Features.Add(New KFolder("Inner folder"))
        Dim outer As New KDocument
        outer.Features.Add(inner)
        ' The inner KDocument is nested as a Document element under the outer one. Its own styles
        ' and features go inside it, not into the outer document.
        Dim n As XmlNode = Written(outer, ns).SelectSingleNode("/k:kml/k:Document/k:Document[k:name='Inner']", ns)
        Assert.IsNotNull(n.SelectSingleNode("k:Style[@id='innerStyle']", ns))
        Assert.IsNotNull(n.SelectSingleNode("k:Folder[k:name='Inner folder']", ns))

        ' A document made for a file can be written to that file by name.
        Dim file As String = IO.Path.GetTempFileName()
        ' The KDocument(file) constructor names the document after the path. The name element is
        ' expected to hold exactly the same full path string.
        Dim named As New KDocument(file)
        named.ToKml(file)
        xml.Load(file)
        IO.File.Delete(file)
        Assert.AreEqual(file, xml.SelectSingleNode("/k:kml/k:Document/k:name", ns).InnerText)
    End Sub

    <Test>
    Public Sub WriterInitializedAgainOnTheSameFileWritesIt()
        Dim file As String = IO.Path.GetTempFileName()
        Dim writer As New Global.dalnoNex.Xml.TextWriter.CXmlTextWriter
        ' Initialize is called twice on the same path. The element written after the second call
        ' must still reach a file that loads as XML.
        writer.Initialize(file, 2)
        writer.Initialize(file, 2)
        writer.DocumentStart()
        writer.ElementString("a", "b")
        writer.DocumentEnd()
        writer.Close()
        Dim xml As New XmlDocument
        xml.Load(file)
        IO.File.Delete(file)
        Assert.AreEqual("b", xml.DocumentElement.InnerText)
    End Sub

    <Test>
    Public Sub ColourStringsAreAlphaBlueGreenRed()
        ' The output has two hex digits each for alpha, blue, green and red. Red 255 with full
        ' alpha gives ff, 00, 00, ff.
        Assert.AreEqual("ff0000ff", IKML.KmlColorString(255, 0, 0))
        ' FromArgb(1, 2, 3) has red 1, green 2 and blue 3. With alpha 128 (hex 80), the result is
        ' 80, then 03, 02, 01.
        Assert.AreEqual("80030201", IKML.KmlColorString(System.Drawing.Color.FromArgb(1, 2, 3), 128))
        ' A VB6 colour is &HBBGGRR, so &HFF0000 is blue.
        Assert.AreEqual("ffff0000", IKML.KmlColorString(&HFF0000))
        ' A component above 255 raises a plain Exception. NUnit's Assert.Throws matches the exact
        ' type, so a derived exception type would fail this test.
        Assert.Throws(Of Exception)(Sub() IKML.KmlColorString(256, 0, 0))
    End Sub

    <Test>
    Public Sub DescriptionWithMarkupIsWrittenAsCDataAndOtherTextEscaped()
        Dim doc As New KDocument
        ' Text that contains markup is written as a CDATA section. Its InnerText then comes back
        ' exactly as given, tags included.
        doc.Features.Add(New KPlacemark("a", New KPoint(New KCoordinates(1, 2)), "Depth <b>12</b>", ""))
        ' Text without markup is written as an ordinary text node. The ampersand is escaped on
        ' write and read back as "&".
        doc.Features.Add(New KPlacemark("b", New KPoint(New KCoordinates(1, 2)), "Sand & gravel", ""))
        Dim ns As XmlNamespaceManager = Nothing
        Dim xml As XmlDocument = Written(doc, ns)
        Dim a As XmlNode = xml.SelectSingleNode("//k:Placemark[k:name='a']/k:description", ns)
        Assert.IsInstanceOf(Of XmlCDataSection)(a.FirstChild)
        Assert.AreEqual("Depth <b>12</b>", a.InnerText)
        Dim b As XmlNode = xml.SelectSingleNode("//k:Placemark[k:name='b']/k:description", ns)
        Assert.IsInstanceOf(Of XmlText)(b.FirstChild)
        Assert.AreEqual("Sand & gravel", b.InnerText)
    End Sub

    <Test>
    Public Sub BooleansAreWrittenAsOneAndZeroAndDefaultsLeftOut()
        Dim doc As New KDocument
        Dim hidden As New KFolder("hidden")
        ' Setting visibility and open to False writes each as "0". The "shown" folder, left at its
        ' defaults, writes neither element.
        hidden.visibility = False
        hidden.open = False
        Dim line As New KLineString
        ' True for extrude and tessellate is written as "1", and the altitude mode is written by
        ' its name.
        line.extrude = True
        line.tessellate = True
        line.altitudeMode = IKML.AltitudeMode_absolute
        hidden.Features.Add(New KPlacemark(line))
        doc.Features.Add(hidden)
        doc.Features.Add(New KFolder("shown"))
        Dim ns As XmlNamespaceManager = Nothing
        Dim xml As XmlDocument = Written(doc, ns)
        Assert.AreEqual("0", xml.SelectSingleNode("//k:Folder[k:name='hidden']/k:visibility", ns).InnerText)
        Assert.AreEqual("0", xml.SelectSingleNode("//k:Folder[k:name='hidden']/k:open", ns).InnerText)
        Assert.AreEqual("1", xml.SelectSingleNode("//k:LineString/k:extrude", ns).InnerText)
        Assert.AreEqual("1", xml.SelectSingleNode("//k:LineString/k:tessellate", ns).InnerText)
        Assert.AreEqual("absolute", xml.SelectSingleNode("//k:LineString/k:altitudeMode", ns).InnerText)
        Assert.IsNull(xml.SelectSingleNode("//k:Folder[k:name='shown']/k:visibility", ns))
        Assert.IsNull(xml.SelectSingleNode("//k:Folder[k:name='shown']/k:open", ns))
    End Sub

    <Test>
    Public Sub CoordinatesAreLongitudeLatitudeAndAltitudeOnlyWhenGiven()
        ' The hemisphere letters negate the values, so 75 W and 45 S become -75 and -45.
        ' IKML.NoElevation leaves out the third part of the coordinate.
        Assert.AreEqual("-75,-45", New KCoordinates(75, 45, IKML.NoElevation, "W", "S").ToString)
        ' A value that is already negative stays -75 with "W". The altitude of 120 is written as a
        ' third part.
        Assert.AreEqual("-75,45,120", New KCoordinates(-75, 45, 120, "W").ToString)
        Dim doc As New KDocument
        doc.Features.Add(New KPlacemark(New KLinearRing(New KCoordinates(1, 2), New KCoordinates(3, 4), New KCoordinates(5, 6, 300))))
        Dim ns As XmlNamespaceManager = Nothing
        ' The ring is closed by repeating its first corner.
        Assert.AreEqual(" 1,2 3,4 5,6,300 1,2", Written(doc, ns).SelectSingleNode("//k:LinearRing/k:coordinates", ns).InnerText)

        ' In a culture with decimal commas the numbers still have decimal points.
        Dim lsCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The de-DE culture formats decimals with a comma. The assertions check that every
        ' coordinate writer, and LatLonBox, still produce points. The Finally block restores the
        ' thread's culture so later tests are not affected.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            doc = New KDocument
            doc.Features.Add(New KPlacemark("p", New KPoint(New KCoordinates(-75.5, 45.25, 120.5)), "", ""))
            Dim line As New KLineString
            line.Add(New KPoint(New KCoordinates(1.5, 2.5)))
            doc.Features.Add(New KPlacemark("l", line, "", ""))
            doc.Features.Add(New KPlacemark(New KLinearRing(New KCoordinates(1.5, 2), New KCoordinates(3, 4), New KCoordinates(5, 6.5))))
            doc.Features.Add(New KGroundOverlay("Plan", "", New KIcon("plan.png"), New KLatLonBox(40.035, 40.025, -75.61, -75.63)))
            Dim xml As XmlDocument = Written(doc, ns)
            Assert.AreEqual("40.035", xml.SelectSingleNode("//k:LatLonBox/k:north", ns).InnerText)
            Assert.AreEqual("-75.5,45.25,120.5", xml.SelectSingleNode("//k:Point/k:coordinates", ns).InnerText)
            Assert.AreEqual(" 1.5,2.5", xml.SelectSingleNode("//k:LineString/k:coordinates", ns).InnerText)
            ' The ring is closed here too. "1.5,2" repeats at the end, and the fractional parts
            ' keep their points.
            Assert.AreEqual(" 1.5,2 3,4 5,6.5 1.5,2", xml.SelectSingleNode("//k:LinearRing/k:coordinates", ns).InnerText)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = lsCulture
        End Try
    End Sub

End Class
