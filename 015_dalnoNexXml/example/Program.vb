Imports System.Windows.Forms
Imports dalnoNex.Xml.KML
Imports dalnoNex.Xml.Schema

' The caller's part for part 015: build and write a KML document, infer the schema of an XML file,
' geocode an address.
'   dalnoNexXmlExample kml <out.kml>
'   dalnoNexXmlExample schema <in.xml> <out.csv>
'   dalnoNexXmlExample geocode "<address>" [country]
Module Program

    ''' <summary>
    ''' Returns the process exit code: 0 when done, 2 for a missing or unknown command, and, for
    ''' geocode, 1 when the status is not SUCCESS.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        Select Case If(args.Length > 0, args(0), "")
            Case "kml" : WriteKml(args(1))
            Case "schema" : InferSchema(args(1), args(2))
            ' The country defaults to "USA" when it is not given.
            Case "geocode" : Return FindAddress(args(1), If(args.Length > 2, args(2), "USA"))
            Case Else
                Console.Error.WriteLine("usage: dalnoNexXmlExample kml <out.kml> | schema <in.xml> <out.csv> | geocode ""<address>"" [country]")
                Return 2
        End Select
        Return 0
    End Function

    Sub WriteKml(ByVal file As String)
        Dim doc As New KDocument
        doc.name = "Site survey"
        ' The LookAt arguments run longitude, latitude, altitude, range, tilt, heading, so this
        ' view has range 1500, tilt 45 and heading 10.
        doc.LookAt = New KLookAt(-75.62, 40.03, 0, 1500, 45, 10, IKML.AltitudeMode_relativeToGround)

        ' A line style, and a normal/highlight pair of point styles joined by a style map.
        doc.Styles.Add(New KLineStyle("road", IKML.KmlColorString(255, 0, 0), 3))
        ' The map "bhMap" points to "#bh" for normal and "#bhHL" for highlight, so placemarks that
        ' use "#bhMap" switch between these two styles.
        Dim normal As New KStyle("bh", New KIconStyle(&HFF00, 1))
        normal.LabelStyle = New KLabelStyle(&HFFFFFF, 1)
        doc.Styles.Add(normal)
        doc.Styles.Add(New KStyle("bhHL", New KIconStyle(&HFF00, 1.2)))
        doc.StyleMaps.Add(New KStyleMap("bhMap", "#bh", "#bhHL"))

        Dim boreholes As New KFolder("Boreholes")
        ' BH-1 gives unsigned numbers with an altitude and two letter arguments, while BH-2 gives
        ' only a signed longitude and latitude.
        boreholes.Features.Add(New KPlacemark("BH-1", New KPoint(New KCoordinates(75.621, 40.031, 120, "W", "N")), "Depth <b>12.5</b> m", "#bhMap"))
        boreholes.Features.Add(New KPlacemark("BH-2", New KPoint(New KCoordinates(-75.619, 40.029)), "Depth 9 m", "#bhMap"))
        doc.Features.Add(boreholes)

        Dim road As New KLineString
        ' Tessellate is set so that the line follows the ground between its two points.
        road.tessellate = True
        road.Add(New KPoint(New KCoordinates(-75.625, 40.028)))
        road.Add(New KPoint(New KCoordinates(-75.615, 40.032)))
        Dim roads As New KFolder("ROADS", "Roads")
        roads.Features.Add(New KPlacemark("Site road", road, "", "#road"))
        doc.Features.Add(roads)

        ' The box spans latitudes 40.025 to 40.035 and longitudes -75.63 to -75.61, which takes in
        ' both boreholes and the road.
        doc.Features.Add(New KGroundOverlay("Site plan", "", New KIcon("siteplan.png"), New KLatLonBox(40.035, 40.025, -75.61, -75.63)))
        ' In KML terms, the image's top-left corner (x 0, y 1 as fractions) is pinned 10 pixels
        ' from the screen's left edge and 10 pixels down from its top.
        doc.Features.Add(New KScreenOverlay("Legend", "", New KIcon("legend.png"), New KVec2(0, "fraction", 1, "fraction"),
                                            New KVec2(10, "pixels", 10, "insetPixels"), New KVec2(0, "fraction", 0, "fraction"), New KVec2(0, "pixels", 0, "pixels")))
        ' Writes the whole document, styles and features included, to the named file.
        doc.ToKml(file)
        Console.WriteLine("wrote " & file)
    End Sub

    Sub InferSchema(ByVal xmlFile As String, ByVal csvFile As String)
        ' The same XML file is read three ways: as a DataSet, as a tree of CTable nodes, and as a
        ' CSV of flattened headers.
        Dim data As DataSet = CXSD.ToDataSet(xmlFile)
        Console.WriteLine("DataSet:")
        For Each table As DataTable In data.Tables
            Console.WriteLine("  " & table.TableName & ": " & String.Join(", ", table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
        Next

        Dim schemas = CXSD.InferSchemaFromDocument(xmlFile)
        Dim tree As New TreeNode("tables")
        ' TreeTable hangs its nodes under the "tables" root. Printing starts at the root's first
        ' child, so TreeTable must have added one.
        CXSD.TreeTable(CXSD.ToTable(schemas), tree)
        Console.WriteLine("CTable tree:")
        PrintTree(tree.Nodes(0), "  ")

        CXSD.ToCsv(schemas, csvFile)
        Console.WriteLine("CSV of flattened headers, " & csvFile & ":")
        ' The CSV is read back and echoed exactly as written.
        Console.Write(IO.File.ReadAllText(csvFile))
    End Sub

    ''' <summary>
    ''' Prints the tree depth-first, adding two spaces of indent per level.
    ''' </summary>
    Sub PrintTree(ByVal node As TreeNode, ByVal indent As String)
        Console.WriteLine(indent & node.Text)
        For Each child As TreeNode In node.Nodes
            PrintTree(child, indent & "  ")
        Next
    End Sub

    Function FindAddress(ByVal address As String, ByVal country As String) As Integer
        Dim where As KCoordinates = Nothing
        Dim status As GeoCode.StatusEnum = GeoCode.GetCoordinates(address, country, where)
        ' Prints the status name and its number, then the accuracy and coordinates that
        ' GetCoordinates filled in.
        Console.WriteLine(status.ToString & " (" & CInt(status) & "): " & GeoCode.AccuracyToString(where.Accuracy) &
                          ", latitude " & where.Latitude & ", longitude " & where.Longitude)
        Return If(status = GeoCode.StatusEnum.SUCCESS, 0, 1)
    End Function

End Module
