Imports dalnoNex.Xml.Schema

Public Class SchemaTests

    ''' <summary>
    ''' Project holds one Client with one Address, so those are single elements. Borehole occurs
    ''' twice and Sample repeats inside a borehole. The tests rely on telling single and repeated
    ''' elements apart.
    ''' </summary>
    Private Const Sample As String =
        "<Project><Name>P</Name><Client><Company>C</Company><Address><City>X</City><State>PA</State></Address></Client>" &
        "<Borehole><Id>1</Id><Sample><Top>1</Top></Sample><Sample><Top>2</Top></Sample></Borehole>" &
        "<Borehole><Id>2</Id><Sample><Top>3</Top></Sample></Borehole></Project>"

    ''' <summary>
    ''' Writes the text to a new temporary file and returns its path. Each test deletes the files it
    ''' creates.
    ''' </summary>
    Private Shared Function XmlFile(ByVal text As String) As String
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    <Test>
    Public Sub SchemaOfAnXmlFileIsInferredAsDataSetTablesAndCsv()
        Dim file As String = XmlFile(Sample)
        Dim data As DataSet = CXSD.ToDataSet(file)
        ' Every nested element becomes a DataTable, whether it is single (Client, Address) or
        ' repeated (Borehole, Sample).
        CollectionAssert.AreEquivalent({"Project", "Client", "Address", "Borehole", "Sample"}, data.Tables.Cast(Of DataTable).Select(Function(t) t.TableName))

        Dim schemas = CXSD.InferSchemaFromDocument(file)
        Dim root As CTable = CXSD.ToTable(schemas)
        Assert.AreEqual("Project", root.name)
        Dim borehole As CTable = root.ChildTables.Single(Function(t) t.name = "Borehole")
        ' Borehole appears twice under Project, so MaxOccurs is inferred above 1.
        Assert.Greater(borehole.MaxOccurs, 1D)
        ' The only column of Borehole is Id. The repeating Sample is a child table, not a column.
        Assert.AreEqual({"Id"}, borehole.columns.Select(Function(c) c.name).ToArray)
        Assert.AreEqual("Sample", borehole.ChildTables.Single.name)

        Dim csv As String = IO.Path.GetTempFileName()
        CXSD.ToCsv(schemas, csv)
        ' A single Client folds its Address in as prefixed columns; the repeating Sample becomes its
        ' own table and a -REF column.
        Assert.AreEqual({"**Client", "Company,Address-City,Address-State", "", "**Borehole", "Id,Sample-REF", "", "**Borehole-Sample", "Top", ""},
                        IO.File.ReadAllLines(csv))
        IO.File.Delete(csv)
        IO.File.Delete(file)
    End Sub

    <Test>
    Public Sub TableNamesCarryTheNamespaceOnlyWhenThereIsOne()
        Dim plain As String = XmlFile("<Order><Line><Qty>1</Qty></Line><Line><Qty>2</Qty></Line></Order>")
        Dim qualified As String = XmlFile("<Order xmlns=""urn:a""><Line><Qty>1</Qty></Line><Line><Qty>2</Qty></Line></Order>")
        Assert.AreEqual("Line", CXSD.ToTable(CXSD.InferSchemaFromDocument(plain)).ChildTables(0).name)
        ' In a document with a default namespace, the table name is the namespace URI, a colon,
        ' then the local name.
        Assert.AreEqual("urn:a:Line", CXSD.ToTable(CXSD.InferSchemaFromDocument(qualified)).ChildTables(0).name)
        ' The file is closed once read, so it can be written again.
        IO.File.WriteAllText(plain, "<Order/>")
        IO.File.Delete(plain)
        IO.File.Delete(qualified)
    End Sub

    <Test>
    Public Sub SchemaTreeShowsRepeatingElementsMarked()
        Dim file As String = XmlFile(Sample)
        Dim tree As New System.Windows.Forms.TreeNode("schemas")
        CXSD.BuildSchemaTree(tree, CXSD.InferSchemaFromDocument(file))
        ' The root's first child is expected to hold Project as its own first child.
        Dim project = tree.Nodes(0).Nodes(0)
        Assert.AreEqual("Project", project.Text)
        ' Borehole repeats and is marked "[c]". Name and the single Client are shown unmarked.
        Assert.AreEqual({"Name", "Client", "Borehole[c]"}, project.Nodes.Cast(Of System.Windows.Forms.TreeNode).Select(Function(n) n.Text).ToArray)
        IO.File.Delete(file)
    End Sub

End Class
