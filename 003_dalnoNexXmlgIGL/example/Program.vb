Imports dalnoNex.Xml.gIGL
Imports dalnoNex.Xml.LandXML

' Does a caller's part for part 003: given a job and a LandXML file, runs the job and prints or
' writes its result.
'   import    <file>
'   alignment <file> <name> [out.txt]
'   surface   <file> <name> <out.txt>
'   tree      <file>
'   landxml   <file> <out.xml>
'   kml       <file> <out.kml> [utm <zone> <N|S> | sp <zone> | bng] [meters|feet]
'   gigl      <file> <out.xml>   (and <out>.<alignment>.xml per alignment)
Module Program

    ''' <summary>
    ''' Exit codes are 2 for too few arguments or an unknown job, 1 when any job throws, and 0 on
    ''' success. One GImportLandXml instance serves every job, and args(1) is always the LandXML
    ''' path.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.WriteLine("usage: dalnoNexXmlgIGLExample import|alignment|surface|tree|landxml|kml|gigl <LandXML file> [...]")
            Return 2
        End If
        ' A job given too few arguments fails on an array index here. The catch prints only the
        ' exception message and returns 1, so no stack trace reaches the console.
        Try
            Dim loImport As New GImportLandXml
            Dim lsFile As String = args(1)
            Select Case args(0)
                Case "import"
                    Dim loDoc As GDocument = loImport.ToGiGL(lsFile)
                    Console.WriteLine("Units: linear " & loDoc.Units.linearUnit & ", area " & loDoc.Units.areaUnit & ", angular " & loDoc.Units.angularUnit)
                    Console.WriteLine("CG points: " & loDoc.CGPoints.Items.Count)
                    For Each loPoint As GCGPoint In loDoc.CGPoints.Items
                        Console.WriteLine("  " & loPoint.name & " " & loPoint.code & " N " & loPoint.North & " E " & loPoint.East & " Z " & loPoint.Z)
                    Next
                    For Each loAlign As GAlignment In loDoc.Alignments.Items
                        Console.WriteLine("Alignment " & loAlign.name & " (" & loAlign.desc & ") staStart " & loAlign.staStart & ", profiles " & loAlign.ProfAligns.Items.Count)
                        For Each loGeom As ICoordGeom In loAlign.CoordGeom.Items
                            Console.WriteLine("  " & loGeom.GetType.Name & " " & loGeom.Start.Station & " to " & loGeom.End.Station)
                        Next
                    Next
                    For Each loSurface As GSurface In loDoc.Surfaces.Items
                        Dim liPoints As Integer = 0, liFaces As Integer = 0
                        For Each loTIN As GTIN In loSurface.TINs.Items
                            liPoints += loTIN.Points.Items.Count : liFaces += loTIN.Faces.Items.Count
                        Next
                        Console.WriteLine("Surface " & loSurface.name & ": TIN points " & liPoints & ", faces " & liFaces & ", boundaries " & loSurface.Boundaries.Items.Count & _
                            ", breaklines " & loSurface.Breaklines.Items.Count & ", contours " & loSurface.Contours.Items.Count & ", data points " & loSurface.DataPoints.Items.Count)
                    Next
                    ' The same name and description arrays and the count are passed by reference
                    ' to both list calls. The ListSurfaces2 results therefore replace the
                    ' ListAlignments2 results before the second line is printed.
                    Dim lsNames() As String = Nothing, lsDescs() As String = Nothing, liCount As Short
                    loImport.ListAlignments2(lsFile, lsNames, lsDescs, liCount)
                    Console.WriteLine("ListAlignments2: " & liCount & " " & String.Join(", ", lsNames))
                    loImport.ListSurfaces2(lsFile, lsNames, lsDescs, liCount, "ALL")
                    Console.WriteLine("ListSurfaces2 (ALL): " & liCount & " " & String.Join(", ", lsNames) & " [" & String.Join(", ", lsDescs) & "]")
                Case "alignment"
                    ' As part 005's CLandXML does it: one polyline per profile, or one without.
                    Dim loAlign As GAlignment = loImport.GetAlignment(lsFile, args(2))
                    Dim loProfile As GProfAlign = Nothing
                    ' Only the first profile feeds the polyline. When the alignment has none,
                    ' loProfile stays Nothing and the polyline is built without elevations from a
                    ' profile.
                    If loAlign.ProfAligns.Items.Count > 0 Then loProfile = loAlign.ProfAligns.Items(0)
                    Dim loPolyline As New GAlignmentPolyline(loAlign, loProfile)
                    Dim loOut As IO.TextWriter = Console.Out
                    If args.Length > 3 Then loOut = New IO.StreamWriter(args(3))
                    loOut.WriteLine(loPolyline.name & " (" & loPolyline.desc & "): " & loPolyline.Items.Count & " points")
                    For Each loPoint As GPoint4D In loPolyline.Items
                        ' Each line holds station, X, Y and Z with three decimals. The numbers are
                        ' formatted with the current culture, so the decimal separator can vary by
                        ' machine.
                        loOut.WriteLine(loPoint.Station.ToString("0.000") & " " & loPoint.X.ToString("0.000") & " " & loPoint.Y.ToString("0.000") & " " & loPoint.Z.ToString("0.000"))
                    Next
                    If args.Length > 3 Then loOut.Close() : Console.WriteLine(loPolyline.Items.Count & " points written to " & args(3))
                Case "surface"
                    ' GetSurface2 takes the output path before the surface name, the reverse of
                    ' the command-line order. The surface is then read a second time, and
                    ' GetSurfaceV fills loPoints and loFaces by reference.
                    loImport.GetSurface2(lsFile, args(3), args(2))
                    Dim loPoints As GPoint3Ds = Nothing, loFaces As GFaces = Nothing
                    loImport.GetSurfaceV(lsFile, args(2), loPoints, loFaces)
                    Console.WriteLine("Surface " & args(2) & " written to " & args(3) & "; in memory " & loPoints.Items.Count & " points, " & loFaces.Items.Count & " faces")
                Case "tree"
                    ' XmlFile is assigned first, and the importer's XmlDoc is then handed to the
                    ' tree builder. The tree grows under a root node labelled with the file path.
                    loImport.XmlFile = lsFile
                    Dim loTree As New GTreeLandXml
                    loTree.XmlDoc = loImport.XmlDoc
                    ' The TreeNode serves only as a container, and PrintTree writes it to the
                    ' console.
                    Dim loRoot As New Windows.Forms.TreeNode(lsFile)
                    loTree.TreeLandXml(lsFile, loRoot)
                    PrintTree(loRoot, "")
                Case "landxml"
                    loImport.ToGiGL(lsFile).ToLandXml(args(2))
                    Console.WriteLine("LandXML written to " & args(2))
                Case "kml"
                    ' Defaults are UTM zone 18 with the default hemisphere. i indexes the optional
                    ' unit word. With "kml f out.kml utm 32 S feet", the zone is 32, the
                    ' hemisphere south, i is 6 and args(6) is "feet". With "kml f out.kml feet",
                    ' no case matches, so i stays 3 and feet still applies.
                    Dim loProperties As New GDocumentProperties
                    loProperties.CoordinateReferenceSystem = CGIGL.CoordinateReferenceSystemEnum.UniversalTransverseMercator
                    loProperties.Zone = 18
                    Dim i As Integer = 3
                    If args.Length > 3 Then
                        Select Case args(3)
                            Case "utm"
                                loProperties.Zone = CInt(args(4))
                                If args(5) = "S" Then loProperties.HemisphereNS = CGIGL.Hemisphere_NS_Enum.SOUTH
                                i = 6
                            Case "sp"
                                loProperties.CoordinateReferenceSystem = CGIGL.CoordinateReferenceSystemEnum.StatePlane
                                loProperties.Zone = CInt(args(4))
                                i = 5
                            Case "bng"
                                loProperties.CoordinateReferenceSystem = CGIGL.CoordinateReferenceSystemEnum.BritishNationalGrid
                                i = 4
                        End Select
                    End If
                    ' Only "feet" changes the units. "meters" or any other word leaves the
                    ' default.
                    If args.Length > i AndAlso args(i) = "feet" Then loProperties.Units = CGIGL.LinearUnitsEnum.feet
                    loImport.ToGiGL(lsFile).ToKml(loProperties).ToKml(args(2))
                    Console.WriteLine("KML written to " & args(2))
                Case "gigl"
                    Dim loDoc As GDocument = loImport.ToGiGL(lsFile)
                    ' The id is the input file name without its extension, so "road.xml" gives
                    ' "road".
                    loDoc.id = IO.Path.GetFileNameWithoutExtension(lsFile)
                    ' The document writes through the writer held in oXmlTextWriter, so the writer
                    ' must be assigned before the ToKml call on the next line.
                    loDoc.oXmlTextWriter = New dalnoNex.Xml.TextWriter.CXmlTextWriter(args(2))
                    loDoc.ToKml()
                    Console.WriteLine("gIGL XML written to " & args(2))
                    ' Each alignment's coordinate geometry goes beside it, in <out>.<alignment>.xml.
                    For Each loAlign As GAlignment In loDoc.Alignments.Items
                        ' ChangeExtension replaces the last extension. For out.xml and an
                        ' alignment named Main, it gives out.Main.xml.
                        loAlign.CoordGeom.ToXml(IO.Path.ChangeExtension(args(2), loAlign.name & ".xml"))
                        Console.WriteLine("Coordinate geometry of " & loAlign.name & " written to " & IO.Path.ChangeExtension(args(2), loAlign.name & ".xml"))
                    Next
                ' An unknown job returns the same exit code as the usage error.
                Case Else
                    Console.WriteLine("unknown job " & args(0))
                    Return 2
            End Select
            Return 0
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Walks the tree depth-first and prints each node before its children, indented two more
    ''' spaces per level.
    ''' </summary>
    Private Sub PrintTree(ByVal poNode As Windows.Forms.TreeNode, ByVal psIndent As String)
        Console.WriteLine(psIndent & poNode.Text)
        For Each loChild As Windows.Forms.TreeNode In poNode.Nodes
            PrintTree(loChild, psIndent & "  ")
        Next
    End Sub

End Module
