Imports dalnoNex.IDAO
Imports T = dalnoNex.IDAO.IDAO_Constants.DataTypeEnum

' Does the host's part: makes a project database and a drawing library through DatabaseManager,
' then writes the project as GXL and reads the library into a gIGL document.
Public Module Program

    ''' <summary>
    ''' Returns 2 on wrong usage and 0 on success. The first argument picks between exporting a
    ''' newly built project database as GXL and reading a newly built drawing library into a gIGL
    ''' document.
    ''' </summary>
    Public Function Main(ByVal args As String()) As Integer
        ' Exactly three arguments are needed: the mode, the database file to create, and the
        ' output file.
        If args.Length <> 3 OrElse (args(0) <> "gxl" AndAlso args(0) <> "gigl") Then
            Console.WriteLine("usage: gxl <new project database> <out.gxl> | gigl <new library database> <out.xml>")
            Return 2
        End If
        ' One CGXL serves both modes.
        Dim loGxl As New dalnoNex.Xml.GXL.CGXL
        If args(0) = "gxl" Then
            Dim loDb As IDatabase = MakeProject(args(1))
            ' Closed only after the export has written the file; the output is then reloaded to
            ' print what it holds.
            loGxl.DatabaseToGxl(loDb, args(2))
            loDb.Close()
            Dim loXml As New XmlDocument
            loXml.Load(args(2))
            ' The root element's name attribute holds the database name.
            Console.WriteLine("{0}: database {1}", args(2), loXml.DocumentElement.GetAttribute("name"))
            For Each loNode As XmlElement In loXml.SelectNodes("//Schema/TableDefinitions/TableDefinition")
                ' Rows sit in a separate Data section, so they are counted by matching the table
                ' name rather than under the TableDefinition.
                Console.WriteLine("  table {0}: {1} columns, {2} indexes, {3} rows", loNode.GetAttribute("name"),
                    loNode.SelectNodes("Columns/Column").Count, loNode.SelectNodes("Indexes/Index").Count,
                    loXml.SelectNodes("//Data/Tables/Table[@name='" & loNode.GetAttribute("name") & "']/Rows/row").Count)
            Next
            For Each loNode As XmlElement In loXml.SelectNodes("//Schema/Relations/Relation")
                Console.WriteLine("  relation {0}: {1} -> {2}", loNode.GetAttribute("name"), loNode("Table").InnerText, loNode("ForeignTable").InnerText)
            Next
            ' Only gINTProjectName is expected here; ProjectClient is left out of the export, as
            ' the tests assert.
            For Each loNode As XmlElement In loXml.DocumentElement.SelectNodes("Properties/*")
                Console.WriteLine("  property {0} = {1}", loNode.Name, loNode.InnerText)
            Next
        Else
            ' The library is closed before LibraryToGiGL opens the same file by path.
            MakeLibrary(args(1)).Close()
            Dim loDoc As dalnoNex.Xml.gIGL.GDocument = loGxl.LibraryToGiGL(args(1))
            For Each loPage As dalnoNex.Xml.gIGL.GPage In loDoc.Pages
                ' Properties and Coor are byte arrays, so only their lengths are printed.
                Console.WriteLine("page {0} {1} (type {2}, {3} property bytes)", loPage.ID, loPage.Name, loPage.Type, loPage.Properties.Length)
                For Each loLayer As dalnoNex.Xml.gIGL.GLayer In loPage.Layers
                    Console.WriteLine("  layer {0} {1} color {2} hidden {3} locked {4}", loLayer.ID, loLayer.Name, loLayer.Color, loLayer.Hidden, loLayer.Locked)
                    For Each loEntity As dalnoNex.Xml.gIGL.GEntity In loLayer.Entities
                        Console.WriteLine("    entity {0} type {1}, {2} coordinate bytes", loEntity.ID, loEntity.Type, loEntity.Coor.Length)
                    Next
                Next
            Next
            ' The writer for args(2) is attached before ToKml. The file is then loaded to count
            ' its Page, Layer and Entity elements.
            loDoc.oXmlTextWriter = New dalnoNex.Xml.TextWriter.CXmlTextWriter(args(2))
            loDoc.ToKml()
            Dim loXml As New XmlDocument
            loXml.Load(args(2))
            Console.WriteLine("{0}: {1} pages, {2} layers, {3} entities", args(2), loXml.GetElementsByTagName("Page").Count,
                loXml.GetElementsByTagName("Layer").Count, loXml.GetElementsByTagName("Entity").Count)
        End If
        Return 0
    End Function

    ''' <summary>A small project database: boreholes and their samples, related by PointID; a gint and another property.</summary>
    Public Function MakeProject(ByVal pvsFile As String) As IDatabase
        ' Removes a file left by an earlier run so that the database is created new each time.
        If File.Exists(pvsFile) Then File.Delete(pvsFile)
        Dim loDb As IDatabase = New DatabaseManager().CreateDatabase(pvsFile, LanguageConstants.ABX_DB_LANGUAGE_ENUM.dbLangGeneral)
        ' One gINT-named property and one other, so the GXL test can check that only the first is
        ' written.
        loDb.Properties.Append(loDb.CreateProperty("gINTProjectName", T.dbText, "North Site"))
        loDb.Properties.Append(loDb.CreateProperty("ProjectClient", T.dbText, "County Roads"))

        Dim loPoint As ITabledef = loDb.CreateTableDef("POINT")
        loPoint.Fields.Append(loPoint.CreateField("PointID", T.dbText, 20))
        ' A name with a space and parentheses is not an XML name, so the export must give it an
        ' alias.
        loPoint.Fields.Append(loPoint.CreateField("Elevation (ft)", T.dbDouble))
        Dim loNotes As IField = loPoint.CreateField("Notes", T.dbMemo)
        ' Notes accepts empty text; B-2 stores blanks there, and the export leaves them out.
        loNotes.AllowZeroLength = True
        loPoint.Fields.Append(loNotes)
        loPoint.Fields.Append(loPoint.CreateField("Photo", T.dbLongBinary))
        ' Primary key over PointID. Its field is created through the index, not taken from the
        ' table.
        Dim loKey As IIndex = loPoint.CreateIndex("PrimaryKey")
        loKey.Primary = True
        loKey.Fields.Append(loKey.CreateField("PointID"))
        loPoint.Indexes.Append(loKey)
        loDb.TableDefs.Append(loPoint)

        Dim loSample As ITabledef = loDb.CreateTableDef("SAMPLE")
        Dim loId As IField = loSample.CreateField("SampleNo", T.dbLong)
        ' SampleNo counts up by itself, so AddRow never sets it.
        loId.Attributes = IDAO_Constants.FieldAttributeEnum.dbAutoIncrField
        loSample.Fields.Append(loId)
        loSample.Fields.Append(loSample.CreateField("PointID", T.dbText, 20))
        loSample.Fields.Append(loSample.CreateField("Depth", T.dbDouble))
        loSample.Fields.Append(loSample.CreateField("Sample Type", T.dbText, 10))
        ' A two-column index, which the GXL test expects to see with two Column entries.
        Dim loIndex As IIndex = loSample.CreateIndex("PointDepth")
        loIndex.Fields.Append(loIndex.CreateField("PointID"))
        loIndex.Fields.Append(loIndex.CreateField("Depth"))
        loSample.Indexes.Append(loIndex)
        loDb.TableDefs.Append(loSample)

        ' POINTSAMPLE maps POINT.PointID to SAMPLE.PointID; ForeignName names the column on the
        ' SAMPLE side.
        Dim loRelation As IRelation = loDb.CreateRelation("POINTSAMPLE")
        loRelation.Table = "POINT"
        loRelation.ForeignTable = "SAMPLE"
        Dim loMap As IField = loRelation.CreateField("PointID")
        loMap.ForeignName = "PointID"
        loRelation.Fields.Append(loMap)
        loDb.Relations.Append(loRelation)

        ' Values come as name/value pairs. B-1 fills every POINT column, including Photo with a
        ' byte array.
        AddRow(loDb, "POINT", "PointID", "B-1", "Elevation (ft)", 101.5, "Notes", "Drilled dry", "Photo", New Byte() {71, 73, 70, 56, 0, 255})
        ' B-2 has whitespace-only Notes and no Photo, so its exported row holds only PointID and
        ' the elevation.
        AddRow(loDb, "POINT", "PointID", "B-2", "Elevation (ft)", 98.25, "Notes", "  ")
        AddRow(loDb, "SAMPLE", "PointID", "B-1", "Depth", 1.5, "Sample Type", "SPT")
        AddRow(loDb, "SAMPLE", "PointID", "B-1", "Depth", 3.0, "Sample Type", "Shelby")
        AddRow(loDb, "SAMPLE", "PointID", "B-2", "Depth", 2.0, "Sample Type", "SPT")
        Return loDb
    End Function

    ''' <summary>A small drawing library: one page with one layer holding a line and a text.</summary>
    Public Function MakeLibrary(ByVal pvsFile As String) As IDatabase
        If File.Exists(pvsFile) Then File.Delete(pvsFile)
        Dim loDb As IDatabase = New DatabaseManager().CreateDatabase(pvsFile, LanguageConstants.ABX_DB_LANGUAGE_ENUM.dbLangGeneral)
        ' These are the ChrW(127)-prefixed tables from which LibraryToGiGL reads pages, layers and
        ' entities. MakeTable takes column name and type pairs.
        MakeTable(loDb, ChrW(127) & "GIDPAGE", "PageID", T.dbLong, "PageType", T.dbLong, "Name", T.dbText, "Description", T.dbText, "Properties", T.dbLongBinary)
        MakeTable(loDb, ChrW(127) & "GIDLAYER", "LayerID", T.dbLong, "PageID", T.dbLong, "Name", T.dbText, "Description", T.dbText,
                  "Color", T.dbLong, "Hidden", T.dbBoolean, "Locked", T.dbBoolean)
        MakeTable(loDb, ChrW(127) & "GIDENTITY", "EntityID", T.dbLong, "LayerID", T.dbLong, "Type", T.dbLong, "Coor", T.dbLongBinary, "Properties", T.dbLongBinary)
        ' Rows link by ID: page 1 holds layer 10, and layer 10 holds entities 100 and 101.
        AddRow(loDb, ChrW(127) & "GIDPAGE", "PageID", 1, "PageType", 2, "Name", "Log", "Description", "Borehole log form", "Properties", New Byte() {1, 0, 2})
        AddRow(loDb, ChrW(127) & "GIDLAYER", "LayerID", 10, "PageID", 1, "Name", "Frame", "Description", "Border lines", "Color", 255, "Hidden", False, "Locked", True)
        ' Coor holds raw doubles: entity 100 gets two concatenated doubles (16 bytes), entity 101
        ' below gets one (8 bytes).
        AddRow(loDb, ChrW(127) & "GIDENTITY", "EntityID", 100, "LayerID", 10, "Type", 1, "Coor", BitConverter.GetBytes(0.0).Concat(BitConverter.GetBytes(8.5)).ToArray, "Properties", New Byte() {7})
        AddRow(loDb, ChrW(127) & "GIDENTITY", "EntityID", 101, "LayerID", 10, "Type", 3, "Coor", BitConverter.GetBytes(1.25), "Properties", New Byte() {8, 9})
        Return loDb
    End Function

    ''' <summary>
    ''' Arguments must alternate column name and data type. An odd count would read past the end at
    ''' i + 1.
    ''' </summary>
    Private Sub MakeTable(ByVal proDb As IDatabase, ByVal pvsName As String, ByVal ParamArray pvaColumns As Object())
        Dim loTable As ITabledef = proDb.CreateTableDef(pvsName)
        For i As Integer = 0 To pvaColumns.Length - 1 Step 2
            loTable.Fields.Append(loTable.CreateField(CStr(pvaColumns(i)), CType(pvaColumns(i + 1), T)))
        Next
        proDb.TableDefs.Append(loTable)
    End Sub

    ''' <summary>
    ''' Opens the table directly, adds one row, assigns each name/value pair, and saves it with
    ''' Update. Columns that are not named are left unset.
    ''' </summary>
    Private Sub AddRow(ByVal proDb As IDatabase, ByVal pvsTable As String, ByVal ParamArray pvaValues As Object())
        Dim loRS As IRecordset = proDb.OpenRecordset(pvsTable, IDAO_Constants.RecordsetTypeEnum.dbOpenTable)
        loRS.AddNew()
        For i As Integer = 0 To pvaValues.Length - 1 Step 2
            loRS.Fields(pvaValues(i)).Value = pvaValues(i + 1)
        Next
        loRS.Update()
        ' Closed after each row; every call opens the table again.
        loRS.Close()
    End Sub

End Module
