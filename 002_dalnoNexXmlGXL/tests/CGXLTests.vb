Imports dalnoNex.IDAO
Imports dalnoNex.Xml.GXL
Imports dalnoNex.Xml.gIGL
Imports dalnoNexXmlGXLExample.Program

''' <summary>
''' Databases come from the example's MakeProject and MakeLibrary. They are exported or read through
''' CGXL, and the resulting XML or gIGL objects are checked.
''' </summary>
<TestFixture>
Public Class CGXLTests

    Private Function TempFile(ByVal psExtension As String) As String
        ' A GUID name per call, so no test reuses another's file.
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & psExtension)
    End Function

    ''' <summary>Writes the database as GXL and loads the file.</summary>
    Private Function ToGxl(ByVal poDb As IDatabase) As XmlDocument
        Dim lsGxl As String = TempFile(".gxl")
        Call New CGXL().DatabaseToGxl(poDb, lsGxl)
        ' The database is closed here, so callers pass a database they no longer use.
        poDb.Close()
        Dim loXml As New XmlDocument
        loXml.Load(lsGxl)
        Return loXml
    End Function

    ' --- one test per job ---

    <Test>
    Public Sub DatabaseToGxlWritesSchemaAndData()
        Dim loXml As XmlDocument = ToGxl(MakeProject(TempFile(".db")))
        Dim loSchema As XmlNode = loXml.SelectSingleNode("/Database/Schema")
        Assert.AreEqual(2, loSchema.SelectNodes("TableDefinitions/TableDefinition").Count)
        ' The key index lists its column by name under Indexes/Index/Columns.
        Assert.AreEqual("PointID", loSchema.SelectSingleNode("TableDefinitions/TableDefinition[@name='POINT']/Indexes/Index[@name='PrimaryKey']/Columns/Column").InnerText)
        Assert.AreEqual(2, loSchema.SelectNodes("TableDefinitions/TableDefinition[@name='SAMPLE']/Indexes/Index[@name='PointDepth']/Columns/Column").Count)
        ' Column types are written as words, such as double for Depth.
        Assert.AreEqual("double", loSchema.SelectSingleNode("TableDefinitions/TableDefinition[@name='SAMPLE']/Columns/Column[@name='Depth']/type").InnerText)
        Dim loRelation As XmlNode = loSchema.SelectSingleNode("Relations/Relation[@name='POINTSAMPLE']")
        ' The relation holds its table, its foreign table and one column map pairing PointID on
        ' both sides.
        Assert.AreEqual({"POINT", "SAMPLE", "PointID", "PointID"}, {loRelation("Table").InnerText, loRelation("ForeignTable").InnerText,
                        loRelation.SelectSingleNode("ColumnMaps/ColumnMap/Column").InnerText, loRelation.SelectSingleNode("ColumnMaps/ColumnMap/ForeignColumn").InnerText})
        Dim loRows As XmlNodeList = loXml.SelectNodes("/Database/Data/Tables/Table[@name='POINT']/Rows/row")
        Assert.AreEqual(2, loRows.Count)
        Assert.AreEqual("B-1", loRows(0)("PointID").InnerText)
        ' Binary columns are written as the Base64 text of the stored bytes.
        Assert.AreEqual(Convert.ToBase64String(New Byte() {71, 73, 70, 56, 0, 255}), loRows(0)("Photo").InnerText)
        Assert.AreEqual(3, loXml.SelectNodes("/Database/Data/Tables/Table[@name='SAMPLE']/Rows/row").Count)
        ' of the database's properties only the gint* ones are written
        Assert.AreEqual("gINTProjectName=North Site", String.Join(" ", From n As XmlNode In loXml.SelectNodes("/Database/Properties/*") Select n.Name & "=" & n.InnerText))
    End Sub

    <Test>
    Public Sub LibraryToGiGLReadsPagesLayersAndEntities()
        Dim lsLibrary As String = TempFile(".db")
        MakeLibrary(lsLibrary).Close()
        Dim loDoc As GDocument = New CGXL().LibraryToGiGL(lsLibrary)
        Dim loPage As GPage = loDoc.Pages(0)
        Dim loLayer As GLayer = loPage.Layers(0)
        Assert.AreEqual({"1", "Log", "10", "Frame"}, {loPage.ID, loPage.Name, loLayer.ID, loLayer.Name})
        Assert.AreEqual({2, 255}, {loPage.Type, loLayer.Color})
        Assert.IsTrue(loLayer.Locked And Not loLayer.Hidden)
        Assert.AreEqual(2, loLayer.Entities.Count)
        Assert.AreEqual(BitConverter.GetBytes(1.25), CType(loLayer.Entities(1), GEntity).Coor)

        Dim lsXml As String = TempFile(".xml")
        loDoc.oXmlTextWriter = New dalnoNex.Xml.TextWriter.CXmlTextWriter(lsXml)
        loDoc.ToKml()
        Dim loXml As New XmlDocument
        loXml.Load(lsXml)
        Assert.AreEqual({1, 1, 2}, {loXml.GetElementsByTagName("Page").Count, loXml.GetElementsByTagName("Layer").Count, loXml.GetElementsByTagName("Entity").Count})
    End Sub

    ' --- rules ---

    <Test>
    Public Sub OnlyNonDefaultColumnSettingsAndNonBlankValuesAreWritten()
        Dim loXml As XmlDocument = ToGxl(MakeProject(TempFile(".db")))
        Dim loColumns As XmlNode = loXml.SelectSingleNode("//TableDefinition[@name='POINT']/Columns")
        ' Child names of PointID in order. No allowNull or autoIncrement appears for it, unlike
        ' Notes and SampleNo.
        Assert.AreEqual("ordinalPosition size type Properties", String.Join(" ", From n As XmlNode In loColumns.SelectSingleNode("Column[@name='PointID']").ChildNodes Select n.Name))
        Assert.AreEqual("True", loColumns.SelectSingleNode("Column[@name='Notes']/allowNull").InnerText)
        Assert.AreEqual("True", loXml.SelectSingleNode("//TableDefinition[@name='SAMPLE']/Columns/Column[@name='SampleNo']/autoIncrement").InnerText)
        ' a name that is no XML name gets an alias, under which its values are written
        Dim lsAlias As String = loColumns.SelectSingleNode("Column[@name='Elevation (ft)']/XmlAlias").InnerText
        ' Index 1 is B-2, the second POINT row added.
        Dim loSecond As XmlNode = loXml.SelectNodes("//Table[@name='POINT']/Rows/row")(1)
        Assert.AreEqual("98.25", loSecond(lsAlias).InnerText)
        ' blank and empty values are left out
        Assert.AreEqual("PointID " & lsAlias, String.Join(" ", From n As XmlNode In loSecond.ChildNodes Select n.Name))
    End Sub

    <Test>
    Public Sub SchemaComesBeforeDataAndMSysTablesAreSkipped()
        Dim loDb As IDatabase = MakeProject(TempFile(".db"))
        ' An extra table whose name starts with MSys, holding one row. It must be missing from
        ' both schema and data.
        Dim loSys As ITabledef = loDb.CreateTableDef("MSysExtra")
        loSys.Fields.Append(loSys.CreateField("Item", IDAO_Constants.DataTypeEnum.dbText, 10))
        loDb.TableDefs.Append(loSys)
        loDb.Execute("INSERT INTO MSysExtra (Item) VALUES ('x')")
        Dim loXml As XmlDocument = ToGxl(loDb)
        ' The root's children appear in this order: Properties, then Schema, then Data.
        Assert.AreEqual("Properties Schema Data", String.Join(" ", From n As XmlNode In loXml.DocumentElement.ChildNodes Select n.Name))
        Assert.AreEqual(0, loXml.SelectNodes("//*[@name='MSysExtra']").Count)
    End Sub

    <Test>
    Public Sub DrawingLibraryTablesAreWrittenWithTheirFixedColumns()
        ' The drawing library goes through the same export as a project.
        Dim loXml As XmlDocument = ToGxl(MakeLibrary(TempFile(".db")))
        Dim loTables As XmlNode = loXml.SelectSingleNode("/Database/Data/Tables")
        Dim loEntity As XmlNode = loTables.SelectSingleNode("Table[@name='" & ChrW(127) & "GIDENTITY']/Rows/row")
        ' LayerID is missing here and PageID from the layer row below, though both were set. These
        ' tables are written with a fixed column list.
        Assert.AreEqual("EntityID Type Coor Properties", String.Join(" ", From n As XmlNode In loEntity.ChildNodes Select n.Name))
        Assert.AreEqual(Convert.ToBase64String(New Byte() {7}), loEntity("Properties").InnerText)
        Dim loLayer As XmlNode = loTables.SelectSingleNode("Table[@name='" & ChrW(127) & "GIDLAYER']/Rows/row")
        Assert.AreEqual("LayerID Name Description Color Hidden Locked", String.Join(" ", From n As XmlNode In loLayer.ChildNodes Select n.Name))
        Assert.AreEqual("AQAC", loTables.SelectSingleNode("Table[@name='" & ChrW(127) & "GIDPAGE']/Rows/row/Properties").InnerText)
    End Sub

    <Test>
    Public Sub ErrorsNameEachMethodOnTheWay()
        Dim lsGxl As String = TempFile(".gxl")
        ' Nothing as the database makes the export throw. Each method puts its own name in front
        ' of the message, so the text shows the chain from DatabaseToGxl to DbToXml.
        Dim loEx As Exception = Assert.Throws(Of Exception)(Sub() Call New CGXL().DatabaseToGxl(Nothing, lsGxl))
        StringAssert.StartsWith("Error in : DatabaseToGxl:Error in : DbToXml:", loEx.Message)
        ' the failed export has released its file, so it can be written again
        Dim loDb As IDatabase = MakeProject(TempFile(".db"))
        ' Writing to the same path succeeds, showing that the failed call let go of the file.
        Call New CGXL().DatabaseToGxl(loDb, lsGxl)
        loDb.Close()
        ' A path to a file that was never created makes LibraryToGiGL throw with its own prefix.
        loEx = Assert.Throws(Of Exception)(Sub() Call New CGXL().LibraryToGiGL(TempFile(".db")))
        StringAssert.StartsWith("Error in LibraryToGiGL:", loEx.Message)
    End Sub

End Class
