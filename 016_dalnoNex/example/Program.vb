Imports dalnoNex.IDAO
Imports C = dalnoNex.IDAO.IDAO_Constants

' Does a caller's part for the jobs of the IDAO layer, on a database file it makes itself:
'   IDAOExample.exe [file]            schema change, recordsets, schema read
'   IDAOExample.exe net "<connect>"   open through the Net (SQL Server) back end
'   IDAOExample.exe ole "<connect>"   open through the Ole (OLE DB) back end
Module Program

    ''' <summary>
    ''' Returns 0 when every step succeeds. When any exception reaches the Catch, it prints only the
    ''' message and returns 1.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        Dim dbm As New DatabaseManager
        Try
            If args.Length = 2 AndAlso args(0) = "net" Then
                ' For the SQL Server path "SQLSERVER;" is put in front of the given connect
                ' string. The Ole path below passes the string unchanged, and both pass an empty
                ' file name.
                Dim netDb As IDatabase = dbm.OpenDatabase("", False, True, "SQLSERVER;" & args(1))
                Console.WriteLine("Net: opened " & netDb.Name & ", " & netDb.TableDefs.Count & " tables")
                Return 0
            ElseIf args.Length = 2 AndAlso args(0) = "ole" Then
                Dim oleDb As IDatabase = dbm.OpenDatabase("", False, True, args(1))
                Console.WriteLine("Ole: opened " & oleDb.Name & ", " & oleDb.TableDefs.Count & " tables")
                Return 0
            End If

            Dim file As String = If(args.Length > 0, args(0), IO.Path.Combine(IO.Path.GetTempPath(), "idao-example.db"))
            ' An existing file is deleted so that CreateDatabase always starts from an empty
            ' database. The database it returns is closed at once and reopened below.
            If IO.File.Exists(file) Then IO.File.Delete(file)
            dbm.CreateDatabase(file, LanguageConstants.ABX_DB_LANGUAGE_ENUM.dbLangGeneral).Close()

            ' Change the schema through the object model.
            Dim db As IDatabase = dbm.OpenDatabase(file, False, False, "")
            Dim holes As ITabledef = db.CreateTableDef("Holes")
            Dim id As IField = holes.CreateField("HoleID", C.DataTypeEnum.dbLong)
            ' The auto-increment attribute is set before the field is appended to the table.
            id.Attributes = C.FieldAttributeEnum.dbAutoIncrField
            holes.Fields.Append(id)
            holes.Fields.Append(holes.CreateField("Name", C.DataTypeEnum.dbText, 20))
            holes.Fields.Append(holes.CreateField("Depth", C.DataTypeEnum.dbDouble))
            holes.Fields.Append(holes.CreateField("Remark", C.DataTypeEnum.dbMemo))
            Dim byName As IIndex = holes.CreateIndex("ByName")
            byName.Unique = True
            byName.Fields.Append(byName.CreateField("Name"))
            holes.Indexes.Append(byName)
            ' The fields and the index are all added to the tabledef before it is appended to
            ' TableDefs, so the table arrives complete.
            db.TableDefs.Append(holes)
            Dim samples As ITabledef = db.CreateTableDef("Samples")
            samples.Fields.Append(samples.CreateField("HoleID", C.DataTypeEnum.dbLong))
            samples.Fields.Append(samples.CreateField("Top", C.DataTypeEnum.dbDouble))
            db.TableDefs.Append(samples)
            Dim rel As IRelation = db.CreateRelation("HoleSamples")
            rel.Table = "Holes"
            rel.ForeignTable = "Samples"
            ' With cascade delete, deleting a row in Holes removes the Samples rows that share its
            ' HoleID.
            rel.Attributes = C.RelationAttributeEnum.dbRelationDeleteCascade
            Dim relField As IField = rel.CreateField("HoleID")
            relField.ForeignName = "HoleID"
            rel.Fields.Append(relField)
            db.Relations.Append(rel)
            ' Remark is deleted after the table has been appended, through the live TableDefs
            ' collection rather than the local tabledef.
            db.TableDefs("Holes").Fields.Delete("Remark")
            Console.WriteLine("Schema: tables Holes and Samples, index ByName, relation HoleSamples; field Remark deleted")

            ' Recordsets.
            Dim rs As IRecordset = db.OpenRecordset("Holes", C.RecordsetTypeEnum.dbOpenTable)
            ' The rows are added out of name order (BH-3, BH-1, BH-2). Depth is given as text.
            For Each h As String() In {New String() {"BH-3", "12.5"}, New String() {"BH-1", "8"}, New String() {"BH-2", "20.25"}}
                rs.AddNew()
                rs.Fields("Name").Value = h(0)
                rs.Fields("Depth").Value = h(1)
                rs.Update()
            Next
            rs.AddNew()
            rs.Fields("Name").Value = "never saved"
            ' CancelUpdate discards the pending new row, so "never saved" is never stored.
            rs.CancelUpdate()
            rs.MoveFirst()
            Console.Write("Recordset, first to last:")
            Do Until rs.EOF
                Console.Write(" " & rs.Fields("HoleID").Value & "=" & rs.Fields("Name").Value)
                rs.MoveNext()
            Loop
            rs.MoveLast()
            ' MoveLast followed by MovePrevious puts the recordset on the second-to-last record.
            rs.MovePrevious()
            Console.WriteLine("; last but one: " & rs.Fields("Name").Value & "; " & rs.RecordCount & " records")
            ' FindFirst stops on the first record, in the recordset's current order, whose Depth
            ' is above 10.
            rs.FindFirst("Depth > 10")
            Console.WriteLine("  FindFirst ""Depth > 10"": " & rs.Fields("Name").Value)
            ' Seek on a table-type recordset searches through the index named in Index. That is
            ' why ByName is chosen before each Seek.
            rs.Index = "ByName"
            rs.Seek("=", "BH-2")
            Console.WriteLine("  Seek ByName = BH-2: NoMatch=" & rs.NoMatch & ", Depth " & rs.Fields("Depth").Value)
            ' Edit followed by Update writes the new Depth of 21.5 into the BH-2 row that Seek
            ' found.
            rs.Edit()
            rs.Fields("Depth").Value = 21.5
            rs.Update()
            rs.Seek("=", "BH-1")
            rs.Delete()
            rs.Close()
            Dim samplesRs As IRecordset = db.OpenRecordset("Samples")
            samplesRs.AddNew()
            samplesRs.Fields("HoleID").Value = 1
            samplesRs.Fields("Top").Value = 1.5
            samplesRs.Update()
            samplesRs.Close()
            db.Close()

            ' Open the database and read what was written.
            db = dbm.OpenDatabase(file, False, True, "")
            Console.WriteLine("Opened: " & db.Name)
            For Each td As ITabledef In db.TableDefs
                ' A table is skipped when its Attributes contain the system-object bit, so only
                ' user tables are listed.
                If (td.Attributes And C.TableDefAttributeEnum.dbSystemObject) <> 0 Then Continue For
                Console.WriteLine("  table " & td.Name & " (" & td.RecordCount & " records)")
                For Each f As IField In td.Fields
                    Console.WriteLine("    field " & f.Name & " " & f.Type.ToString & " size " & f.Size & " attributes " & f.Attributes)
                Next
                For Each ix As IIndex In td.Indexes
                    ' Only the first field of each index is printed. Each index here is built on
                    ' one field.
                    Console.WriteLine("    index " & ix.Name & " unique " & ix.Unique & " on " & ix.Fields(0).Name)
                Next
            Next
            For Each r As IRelation In db.Relations
                Console.WriteLine("  relation " & r.Name & ": " & r.Table & "." & r.Fields(0).Name & " -> " & r.ForeignTable & "." & r.Fields(0).ForeignName & ", attributes " & r.Attributes)
            Next
            For Each p As IProperty In db.Properties
                Console.WriteLine("  property " & p.Name & " = " & Convert.ToString(p.Value))
            Next
            ' The snapshot is opened from an SQL statement, so the rows come back sorted by Name,
            ' not in the order they were stored.
            rs = db.OpenRecordset("SELECT Name, Depth FROM Holes ORDER BY Name", C.RecordsetTypeEnum.dbOpenSnapshot)
            Do Until rs.EOF
                Console.WriteLine("  row " & rs.Fields("Name").Value & " " & rs.Fields("Depth").Value)
                rs.MoveNext()
            Loop
            db.Close()
            Return 0
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

End Module
