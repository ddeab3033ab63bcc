Imports dalnoNex.Library
Imports dalnoNex.Library.KML
Imports dalnoNex.Library.LandXML
Imports dalnoNex.Xml.KML

<TestFixture>
Public Class LibraryTests

    ''' <summary>
    ''' Created fresh in SetUp with a GUID in its name, so each test writes into its own empty
    ''' folder and no test sees another's files.
    ''' </summary>
    Private msFolder As String

    <SetUp>
    Public Sub SetUp()
        msFolder = Path.Combine(Path.GetTempPath, "005-lib-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(msFolder)
    End Sub

    ' A host brackets names, walks tokens and reads back a file it wrote.
    <Test>
    Public Sub Helpers_BracketTokensAndFiles()
        Assert.AreEqual("[Tbl].[Depth]", CAx0.AddBracketsFnS("Tbl.Depth"))
        ' ParseStringFnS returns the token at liCursor and moves the cursor on; the loop ends once
        ' the cursor is 0 or less, after the last token.
        Dim liCursor As Integer = 1, lsList As String = "a,,bc", loTokens As New List(Of String)
        Do
            loTokens.Add(CAx0.ParseStringFnS(liCursor, lsList))
        Loop While liCursor > 0
        ' The empty field between the two commas is kept as its own token, so "a,,bc" gives three
        ' items, not two.
        Assert.AreEqual({"a", "", "bc"}, loTokens.ToArray)
        Dim lsFile As String = Path.Combine(msFolder, "bh.csv")
        Dim loText As New TextFile.CTextFile(lsFile)
        ' Sets the line ending on the exposed writer, so the file read back below does not depend
        ' on the platform default.
        loText.tw.NewLine = vbCrLf
        loText.Write("""BH1"",12.5")
        loText.Close()
        ' The first line holds a quoted field, and CsvToArray2 gives it back without the quotes:
        ' "BH1" and 12.5 become BH1 and 12.5.
        Assert.AreEqual({"BH1", "12.5"}, Global.dalnoNex.Library.File.MFile.CsvToArray2(Global.dalnoNex.Library.File.MFile.FileToStringV(lsFile)(0)))
        loText.Create(Path.Combine(msFolder, "a.txt"))
        loText.Write("A")
        loText.Create(Path.Combine(msFolder, "b.txt"))
        ' Creating b.txt while a.txt is open must flush and close a.txt first, or this read would
        ' find it empty or locked. TrimEnd drops any trailing line ending.
        Assert.AreEqual("A", IO.File.ReadAllText(Path.Combine(msFolder, "a.txt")).TrimEnd, "a new file closes the one before")
        loText.Close()
        ' System.Memory's file version has a part above 32767.
        Dim lsDll As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "System.Memory.dll")
        Dim loInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(lsDll)
        ' FileVersionCOM returns each part through a ByRef Short, so a part above 32767 arrives
        ' negative.
        Dim liParts(3) As Short
        Call New Global.dalnoNex.Library.File.CFileVersion().FileVersionCOM(lsDll, liParts(0), liParts(1), liParts(2), liParts(3))
        ' Masking with &HFFFF restores the unsigned value before comparing; for example, 65535
        ' arrives as -1, and -1 And &HFFFF is 65535.
        Assert.AreEqual({loInfo.FileMajorPart, loInfo.FileMinorPart, loInfo.FileBuildPart, loInfo.FilePrivatePart}, liParts.Select(Function(v) v And &HFFFF).ToArray)
        ' Both sides are lowercased because only the folder and prefix of the returned name are
        ' known in advance.
        StringAssert.StartsWith(Path.Combine(msFolder, "bh").ToLower, belleLia_Rules.UniqueFileName(msFolder, "bh", "csv"))
    End Sub

    <Test>
    Public Sub CAx0_NamesAndLists()
        ' Items are split on commas, and a leading space stays inside the brackets, so " B"
        ' becomes "[ B]".
        Assert.AreEqual("[A],[ B]", CAx0.AddBracketsToListFnS("A, B"))
        Assert.AreEqual("[A],B", CAx0.AddBracketsToListFnS("[A],B"))
        ' The match ignores case but needs the whole item: "cd" matches "CD", while "C" matches
        ' neither item.
        Assert.IsTrue(CAx0.StringInCommaListFnB("AB,CD", "cd"))
        Assert.IsFalse(CAx0.StringInCommaListFnB("AB,CD", "C"))
        ' Returns the 1-based position of the first character found from the set: the "?" at 3
        ' comes before the "*" at 5.
        Assert.AreEqual(3, CAx0.InstrTblFnL(1, "ab?c*", "*?"))
        Dim lsText As String = ",,a,b,, "
        ' TrimCommas changes its ByRef argument, removing the leading commas and the trailing
        ' commas and space.
        CAx0.TrimCommas(lsText)
        Assert.AreEqual("a,b", lsText)
    End Sub

    <Test>
    Public Sub CAx0_FileNamesAndPaths()
        Dim lsPath As String = ""
        ' With a trailing backslash, the last folder name is returned as the file name and the
        ' part before it goes into lsPath.
        Assert.AreEqual("bh", CAx0.FileNameExtractFnS("C:\data\bh\", lsPath))
        Assert.AreEqual("C:\data\", lsPath)
        Dim lsExtension As String = ""
        ' Returns the path without its extension, and passes back the extension without its dot.
        Assert.AreEqual("C:\data\bh1", CAx0.FileNameOnlyFnS("C:\data\bh1.csv", lsExtension))
        Assert.AreEqual("csv", lsExtension)
        ' A root keeps its backslash, while any other path loses its trailing one.
        Assert.AreEqual("C:\", CAx0.PathAppendBackslashFnS("C:\", True))
        Assert.AreEqual("C:\data", CAx0.PathAppendBackslashFnS("C:\data\", True))
        ' The CAx0 checks below are given backslash paths.
        Dim lsFolder As String = msFolder.Replace("/", "\")
        Assert.IsTrue(CAx0.FileNameValidFnB(lsFolder & "\new.csv"))
        ' Rejected in turn: an existing folder, a wildcard character and a doubled separator.
        Assert.IsFalse(CAx0.FileNameValidFnB(lsFolder), "an existing folder is no file name")
        Assert.IsFalse(CAx0.FileNameValidFnB(lsFolder & "\a*b.csv"))
        Assert.IsFalse(CAx0.FileNameValidFnB(lsFolder & "\\a.csv"))
        Dim lsDir As String = lsFolder
        ' PathValidFnB takes its argument ByRef and appends the backslash to a valid folder.
        Assert.IsTrue(CAx0.PathValidFnB(lsDir))
        Assert.AreEqual(lsFolder & "\", lsDir, "a valid folder comes back with its backslash")
    End Sub

    <Test>
    Public Sub UniqueFileName_PrefixLongerThanTheRandomNameGivesEmpty()
        Assert.AreEqual("", belleLia_Rules.UniqueFileName(msFolder, "prefix-longer-than-12"))
    End Sub

    ' KML through the streaming writer and through the document builder.
    <Test>
    Public Sub Kml_WriterAndDocument()
        Dim lsFile As String = Path.Combine(msFolder, "a.kml")
        ' The streaming writer takes the file and a folder name; PlacemarkAdd takes longitude
        ' before latitude, as the coordinates check below shows.
        Dim loKml As New CKML(lsFile, "Boreholes")
        loKml.LookAtAdd(4.9, 52.37, 0, 1500, 45, 0)
        loKml.PlacemarkAdd("BH1", 4.9001, 52.3701, 1.5, "Borehole 1")
        loKml.Close()
        Dim loXml As XDocument = XDocument.Load(lsFile)
        ' Every element is looked up in the KML 2.2 namespace that the writer declares.
        Dim loNs As XNamespace = "http://earth.google.com/kml/2.2"
        Assert.AreEqual("Boreholes", loXml.Root.Element(loNs + "Folder").Element(loNs + "name").Value)
        Assert.AreEqual("BH1", loXml.Descendants(loNs + "Placemark").Single.Element(loNs + "name").Value)
        StringAssert.StartsWith("4.9001,52.3701", loXml.Descendants(loNs + "coordinates").Single.Value.Trim)
        Assert.AreEqual(1, loXml.Descendants(loNs + "LookAt").Count)

        Dim lsFile2 As String = Path.Combine(msFolder, "b.kml")
        Dim loDoc As New KmlDocument
        loDoc.Start(lsFile2, "Site")
        ' AddPoint takes latitude first. The label color makes sn, snHL and sm styles, so the
        ' placemark's styleUrl points at a style map.
        loDoc.AddPoint(52.3701, 4.9001, 1.5, "BH1", &HFF00, "Borehole 1")
        loDoc.AddLine("A-A", "", &HFF, 3, {New CLatLongElev(52.37, 4.9), New CLatLongElev(52.371, 4.902)})
        loDoc.ToKml()
        Dim loXml2 As XDocument = XDocument.Load(lsFile2)
        ' Style and StyleMap ids are gathered with a # prefix, so they compare directly with the
        ' styleUrl values of the point and the line.
        Dim lsStyleIds = loXml2.Descendants.Where(Function(e) e.Name.LocalName = "Style" Or e.Name.LocalName = "StyleMap").Select(Function(e) "#" & e.Attribute("id").Value).ToList
        Dim lsUrls = loXml2.Descendants.Where(Function(e) e.Name.LocalName = "styleUrl").Select(Function(e) e.Value).ToList
        Assert.AreEqual(2, loXml2.Descendants.Count(Function(e) e.Name.LocalName = "Placemark"))
        Assert.IsTrue(lsUrls.All(Function(u) lsStyleIds.Contains(u)), "every styleUrl names a style of the document")

        Dim lsFile3 As String = Path.Combine(msFolder, "c.kml")
        Dim loDoc3 As New KmlDocument
        loDoc3.Start(lsFile3)
        ' The skipped arguments keep their defaults, so only the icon color &HFF causes styles to
        ' be made. The leading CRLF becomes <br>.
        loDoc3.AddPoint(52.37, 4.9, , "BH2", , vbCrLf & "Borehole 2", "bh.png", &HFF)
        loDoc3.ToKml()
        Dim loXml3 As XDocument = XDocument.Load(lsFile3)
        Assert.AreEqual("<br>Borehole 2", loXml3.Descendants.Single(Function(e) e.Name.LocalName = "description").Value, "a point without a folder name")
        ' The same icon is set on the normal and the highlight style, so the href appears twice.
        Assert.AreEqual(2, loXml3.Descendants.Count(Function(e) e.Name.LocalName = "href" AndAlso e.Value = "bh.png"), "normal and highlight icon")
    End Sub

    <Test>
    Public Sub KmlDocument_AddFolderUnderAMissingParentFails()
        Dim loDoc As New KmlDocument
        loDoc.Start(Path.Combine(msFolder, "c.kml"), "Site")
        ' "Site" exists but "Nowhere" does not, so the inner ArgumentException arrives as a plain
        ' Exception carrying the AddFolder prefix.
        Dim ex = Assert.Throws(Of Exception)(Sub() loDoc.AddFolder("Boreholes", "Nowhere"))
        StringAssert.StartsWith("Error in AddFolder :Feature Nowhere not found.", ex.Message)
    End Sub

    ' LandXML read through CLandXML.
    <Test>
    Public Sub LandXml_AlignmentsSurfacesAndSiteMap()
        Dim lsFile As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "road.xml")
        Dim loLandXml As New CLandXML
        Dim lsNames() As String = Nothing, lsDescriptions() As String = Nothing, liCount As Short
        loLandXml.ListAlignments(lsFile, lsNames, lsDescriptions, liCount)
        ' The array can be longer than the count, so only the first liCount names are compared.
        Assert.AreEqual({"Access", "Track"}, lsNames.Take(liCount).ToArray)
        ' 100 m north, then a 45-degree right turn of radius 100 m (78.54 m).
        Dim loPoints3D = loLandXml.GetAlignmentPolyline(lsFile, "Access").PointList3D.Items.Cast(Of dalnoNex.Xml.gIGL.GPoint3D).ToList
        ' Adds the flat XY lengths of the segments: 100 plus 100 times pi over 4 gives 178.54, and
        ' the 0.1 tolerance allows for chords along the arc.
        Dim ldLength As Double = Enumerable.Range(1, loPoints3D.Count - 1).Sum(Function(i) Math.Sqrt((loPoints3D(i).X - loPoints3D(i - 1).X) ^ 2 + (loPoints3D(i).Y - loPoints3D(i - 1).Y) ^ 2))
        Assert.AreEqual(178.54, ldLength, 0.1)
        ' An unknown name still returns an alignment object rather than Nothing.
        Assert.AreEqual("Error", loLandXml.GetAlignment(lsFile, "Nowhere").name, "an unknown alignment comes back named Error")
        Dim lsSurfaces() As String = Nothing, lsTypes() As String = Nothing
        ' With no type given, only TIN surfaces are listed.
        loLandXml.ListSurfaces(lsFile, lsSurfaces, lsTypes, liCount)
        Assert.AreEqual("Existing", lsSurfaces(0))
        Dim loPoints As dalnoNex.Xml.gIGL.GPoint3Ds = Nothing, loFaces As dalnoNex.Xml.gIGL.GFaces = Nothing
        loLandXml.GetSurfaceV(lsFile, "Existing", loPoints, loFaces)
        ' Four points and two triangular faces.
        Assert.AreEqual({4, 2}, {loPoints.Items.Count, loFaces.Items.Count})
        Dim loMap = loLandXml.GetSiteMap(lsFile)
        ' Boundaries and data points come from the surfaces; the two CG points come from the
        ' document itself.
        Assert.AreEqual({1, 1, 2}, {loMap.Boundaries.Items.Count, loMap.DataPoints.Items.Count, loMap.CGPoints.Items.Count})
    End Sub

    ' The lookups; Mono reads the first part of a path without a server ("DC=...") as a host name,
    ' so the directory lookups end on their own error paths.
    <Test>
    Public Sub ActiveDirectory_Lookups()
        Dim loAD As New AD.CActiveDirectory
        ' Property keys are given in mixed case here, and each one matches an environment value.
        Assert.AreEqual(Environment.UserName, loAD.UserProperty("USER"))
        Assert.AreEqual(Environment.UserDomainName, loAD.UserProperty("domain"))
        Assert.AreEqual(Environment.MachineName, loAD.UserProperty("computer"))
        Assert.AreEqual("", loAD.UserProperty("department"), "a failed directory lookup gives an empty text")
        ' The failure comes back wrapped, with the ComputerNames prefix in front.
        StringAssert.StartsWith("Error in ComputerNames:", Assert.Throws(Of Exception)(Sub() AD.MActiveDirectory.ComputerNames()).Message)
    End Sub

End Class
