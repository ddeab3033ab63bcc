Imports dalnoNex.IDAO
Imports C = dalnoNex.IDAO.IDAO_Constants

''' <summary>
''' Each test gets its own new database file from MakeDatabase, and RemoveDatabase closes and
''' deletes it afterwards. _Dbm lives for one test, so TearDown can reach every database that test
''' opened.
''' </summary>
<TestFixture>
Public Class IDAOTests

    ''' <summary>
    ''' A GUID makes the path unique for each run, so a file left behind by a failed teardown never
    ''' collides with the next test.
    ''' </summary>
    Private _File As String
    ''' <summary>
    ''' This manager sends each call to the back end of the last OpenDatabase call. Open() passes an
    ''' empty connect string, so tests that use it stay on Jet.
    ''' </summary>
    Private _Dbm As DatabaseManager

    ' A database made through the object model: Holes (counter HoleID, Name, Depth; unique index
    ' ByName, index ByNameDepth on two fields) and Samples, related by HoleID, with three holes.
    <SetUp>
    Public Sub MakeDatabase()
        _File = IO.Path.Combine(IO.Path.GetTempPath(), "idao-" & Guid.NewGuid.ToString("N") & ".db")
        _Dbm = New DatabaseManager
        ' No OpenDatabase call has been made yet, so CreateDatabase goes to the Jet manager, which
        ' the constructor makes current, with the default dbVersion30 option.
        Dim db As IDatabase = _Dbm.CreateDatabase(_File, LanguageConstants.ABX_DB_LANGUAGE_ENUM.dbLangGeneral)
        Dim holes As ITabledef = db.CreateTableDef("Holes")
        Dim id As IField = holes.CreateField("HoleID", C.DataTypeEnum.dbLong)
        ' The counter flag is set before the field is appended. OpenDatabaseReadsTheSchema masks
        ' this bit out again after reopening.
        id.Attributes = C.FieldAttributeEnum.dbAutoIncrField
        holes.Fields.Append(id)
        ' The size of 10 is what ErrorsComeBackNamingTheMember hits when it writes a 15-character
        ' name.
        holes.Fields.Append(holes.CreateField("Name", C.DataTypeEnum.dbText, 10))
        holes.Fields.Append(holes.CreateField("Depth", C.DataTypeEnum.dbDouble))
        Dim byName As IIndex = holes.CreateIndex("ByName")
        ' Because this index is unique, Seek on ByName finds at most one row per name.
        byName.Unique = True
        byName.Fields.Append(byName.CreateField("Name"))
        holes.Indexes.Append(byName)
        ' Fields are appended as Name then Depth. IndexFieldsAreZeroBasedOverTheOneBasedCollection
        ' expects that order at positions 0 and 1.
        Dim byNameDepth As IIndex = holes.CreateIndex("ByNameDepth")
        byNameDepth.Fields.Append(byNameDepth.CreateField("Name"))
        byNameDepth.Fields.Append(byNameDepth.CreateField("Depth"))
        holes.Indexes.Append(byNameDepth)
        ' The table is appended only after its own fields and indexes are in place.
        db.TableDefs.Append(holes)
        Dim samples As ITabledef = db.CreateTableDef("Samples")
        samples.Fields.Append(samples.CreateField("HoleID", C.DataTypeEnum.dbLong))
        samples.Fields.Append(samples.CreateField("Top", C.DataTypeEnum.dbDouble))
        db.TableDefs.Append(samples)
        ' Holes is the primary table and Samples the foreign one. Each relation field pairs a
        ' primary column with its ForeignName.
        Dim rel As IRelation = db.CreateRelation("HoleSamples")
        rel.Table = "Holes"
        rel.ForeignTable = "Samples"
        Dim f As IField = rel.CreateField("HoleID")
        f.ForeignName = "HoleID"
        rel.Fields.Append(f)
        db.Relations.Append(rel)
        Dim rs As IRecordset = db.OpenRecordset("Holes")
        ' The rows go in unsorted as BH-3, BH-1, BH-2. A table recordset therefore starts at BH-3,
        ' while ORDER BY Name starts at BH-1. HoleID is never set, so the counter supplies it.
        For Each h As Object() In {New Object() {"BH-3", 12.5}, New Object() {"BH-1", 8.0}, New Object() {"BH-2", 20.25}}
            rs.AddNew()
            rs.Fields("Name").Value = h(0)
            rs.Fields("Depth").Value = h(1)
            rs.Update()
        Next
        ' The recordset is closed before its database.
        rs.Close()
        db.Close()
    End Sub

    <TearDown>
    Public Sub RemoveDatabase()
        ' Databases comes from the current manager. After SqlServerConnectStringReachesSqlClient,
        ' that is the Net one, because OpenDatabase sets _Current before the failing call.
        For Each d As IDatabase In _Dbm.Databases
            d.Close()
        Next
        IO.File.Delete(_File)
    End Sub

    ''' <summary>
    ''' An empty connect string always makes BackEndOf return "Jet", so this also points _Current
    ''' back at the Jet manager.
    ''' </summary>
    Private Function Open(Optional ByVal pvbReadOnly As Boolean = False) As IDatabase
        Return _Dbm.OpenDatabase(_File, False, pvbReadOnly, "")
    End Function

    ' --- one per job -------------------------------------------------------------------------------

    <Test>
    Public Sub OpenDatabaseReadsTheSchema()
        ' The database is opened read-only, which the Updatable property reports as False below.
        Dim db As IDatabase = Open(True)
        Dim holes As ITabledef = db.TableDefs("Holes")
        Assert.AreEqual(C.DataTypeEnum.dbLong, holes.Fields("HoleID").Type)
        ' And keeps only the counter bit, so other attribute bits cannot change the result. CInt
        ' turns the enum into the integer that the masked value is compared with.
        Assert.AreEqual(CInt(C.FieldAttributeEnum.dbAutoIncrField), holes.Fields("HoleID").Attributes And C.FieldAttributeEnum.dbAutoIncrField)
        Assert.AreEqual(C.DataTypeEnum.dbText, holes.Fields("Name").Type)
        Assert.AreEqual(10, holes.Fields("Name").Size)
        ' Three, from the three rows MakeDatabase added.
        Assert.AreEqual(3, holes.RecordCount)
        Assert.IsTrue(holes.Indexes("ByName").Unique)
        Dim rel As IRelation = db.Relations("HoleSamples")
        Assert.AreEqual("Holes", rel.Table)
        Assert.AreEqual("Samples", rel.ForeignTable)
        ' Fields(0) shows that relation fields are indexed from zero.
        Assert.AreEqual("HoleID", rel.Fields(0).ForeignName)
        Assert.AreEqual(False, db.Properties("Updatable").Value)
        Assert.AreEqual("Holes", holes.Properties("Name").Value)
    End Sub

    <Test>
    Public Sub RecordsetMovesFindsSeeksAndEdits()
        Dim db As IDatabase = Open()
        ' Rows in the table: BH-3, BH-1, BH-2.
        Dim rs As IRecordset = db.OpenRecordset("Holes", C.RecordsetTypeEnum.dbOpenTable)
        Assert.AreEqual("BH-3", rs.Fields("Name").Value)
        rs.MoveNext()
        Assert.AreEqual("BH-1", rs.Fields("Name").Value)
        ' MoveLast lands on BH-2, and one step back is BH-1.
        rs.MoveLast()
        rs.MovePrevious()
        Assert.AreEqual("BH-1", rs.Fields("Name").Value)
        ' Only BH-2, at 20.25, is deeper than 15.
        rs.FindFirst("Depth > 15")
        Assert.AreEqual("BH-2", rs.Fields("Name").Value)
        ' Seek uses the index named here, so it must be set first.
        rs.Index = "ByName"
        rs.Seek("=", "BH-1")
        Assert.IsFalse(rs.NoMatch)
        rs.Edit()
        ' A string is written to a Double field. The snapshot below reads it back as 9.5.
        rs.Fields("Depth").Value = "9.5"
        rs.Update()
        rs.Seek("=", "BH-3")
        rs.Delete()
        ' CancelUpdate throws away BH-9, so it never shows up in the rows below.
        rs.AddNew()
        rs.Fields("Name").Value = "BH-9"
        rs.CancelUpdate()
        ' BH-4 gets no Depth, so its Depth prints as empty text in the expected string.
        rs.AddNew()
        rs.Fields("Name").Value = "BH-4"
        rs.Update()
        rs.Close()
        rs = db.OpenRecordset("SELECT Name, Depth FROM Holes ORDER BY Name", C.RecordsetTypeEnum.dbOpenSnapshot)
        Dim rows As String = ""
        Do Until rs.EOF
            rows &= rs.Fields("Name").Value & "=" & rs.Fields("Depth").Value.ToString & ";"
            rs.MoveNext()
        Loop
        ' BH-3 was deleted, BH-1 changed to 9.5, BH-2 kept, and BH-4 added, all in Name order.
        Assert.AreEqual("BH-1=9.5;BH-2=20.25;BH-4=;", rows)
    End Sub

    <Test>
    Public Sub SchemaChangesAreWrittenToTheDatabase()
        Dim db As IDatabase = Open()
        Dim td As ITabledef = db.CreateTableDef("Layers")
        ' Text of size 8. Note is a memo that is deleted again at 427.
        td.Fields.Append(td.CreateField("Code", C.DataTypeEnum.dbText, 8))
        td.Fields.Append(td.CreateField("HoleID", C.DataTypeEnum.dbLong))
        td.Fields.Append(td.CreateField("Note", C.DataTypeEnum.dbMemo))
        Dim ix As IIndex = td.CreateIndex("PrimaryKey")
        ix.Primary = True
        ix.Fields.Append(ix.CreateField("Code"))
        td.Indexes.Append(ix)
        ' Layers is appended before the relation that names it as its foreign table.
        db.TableDefs.Append(td)
        Dim rel As IRelation = db.CreateRelation("HoleLayers")
        rel.Table = "Holes"
        rel.ForeignTable = "Layers"
        Dim f As IField = rel.CreateField("HoleID")
        f.ForeignName = "HoleID"
        rel.Fields.Append(f)
        db.Relations.Append(rel)
        db.TableDefs("Layers").Fields.Delete("Note")
        db.Properties.Append(db.CreateProperty("gINTProjectName", C.DataTypeEnum.dbText, "North Site"))
        ' Scratch is appended and then deleted, so after reopening, reading it throws.
        db.Properties.Append(db.CreateProperty("Scratch", C.DataTypeEnum.dbLong, 5))
        db.Properties.Delete("Scratch")
        ' CreateProperty only builds the property, and its Name comes back as given. It is never
        ' appended.
        Assert.AreEqual("Remark", db.TableDefs("Layers").CreateProperty("Remark", C.DataTypeEnum.dbText).Name)
        db.Close()

        ' Reopening read-only proves that each schema change above was written to the file, not
        ' just held in memory.
        db = Open(True)
        Dim layers As ITabledef = db.TableDefs("Layers")
        Assert.AreEqual(2, layers.Fields.Count)
        Assert.IsTrue(layers.Indexes("PrimaryKey").Primary)
        Assert.AreEqual("Layers", db.Relations("HoleLayers").ForeignTable)
        Assert.AreEqual("North Site", db.Properties("gINTProjectName").Value)
        Assert.Throws(Of Exception)(Function() db.Properties("Scratch"))
    End Sub

    <Test>
    Public Sub SqlServerConnectStringReachesSqlClient()
        ' The SQLSERVER prefix sends this to the Net back end. The unreachable port and 1-second
        ' timeout make it fail fast.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub()
            Dim db As IDatabase = _Dbm.OpenDatabase("", False, True, "SQLSERVER;Data Source=127.0.0.1,1;Initial Catalog=gint;User ID=sa;Password=x;Connect Timeout=1")
        End Sub)
        ' The message starts with the property getter's name, then the connection's Open, which
        ' shows the error passed through both.
        StringAssert.StartsWith("Error in get_OpenDatabase : Error in CRALConnection.Open", ex.Message)
    End Sub

    ' --- rules ---------------------------------------------------------------------------------------

    <Test>
    Public Sub ProviderPrefixPicksTheBackEnd()
        ' The text before the first ';' is trimmed and upper-cased. "" maps to Jet.
        Assert.AreEqual("Jet", DatabaseManager.BackEndOf(""))
        ' ";pwd=x" splits to an empty first part, so it also goes to Jet.
        Assert.AreEqual("Jet", DatabaseManager.BackEndOf(";pwd=x"))
        Assert.AreEqual("Jet", DatabaseManager.BackEndOf("dao;"))
        Assert.AreEqual("Net", DatabaseManager.BackEndOf("SQLSERVER;Data Source=a"))
        ' The leading space is trimmed and the case folded, giving SQL_NATIVE_CLIENT, so Net.
        Assert.AreEqual("Net", DatabaseManager.BackEndOf(" sql_native_client;Data Source=a"))
        ' "Provider=SQLOLEDB" matches no listed prefix, so Ole.
        Assert.AreEqual("Ole", DatabaseManager.BackEndOf("Provider=SQLOLEDB;Data Source=a"))
        Dim rest As String = Nothing
        Assert.AreEqual(DAL.Constants.ProviderTypes.SqlServer,
                        New DBM.Net.NetDatabaseManager().ProviderNameToType("SQL_NATIVE_CLIENT;Data Source=a;;Initial Catalog=b", rest))
        ' The prefix is removed, the empty segment from ";;" is dropped, and a trailing ';' is
        ' added.
        Assert.AreEqual("Data Source=a;Initial Catalog=b;", rest)
    End Sub

    <Test>
    Public Sub IndexFieldsAreZeroBasedOverTheOneBasedCollection()
        ' This database is left open. RemoveDatabase closes it through Databases before deleting
        ' the file.
        Dim ix As IIndex = Open(True).TableDefs("Holes").Indexes("ByNameDepth")
        ' Position 0 is the first field appended, even though the collection underneath counts
        ' from 1.
        Assert.AreEqual("Name", ix.Fields(0).Name)
        Assert.AreEqual("Depth", ix.Fields(1).Name)
        Dim names As String = ""
        For Each f As IField In ix.Fields
            names &= f.Name & ";"
        Next
        Assert.AreEqual("Name;Depth;", names)
        Dim anyFields As New DBM.Any.IndexFields
        anyFields.Append(New DBM.Any.IndexField("Name"))
        anyFields.Append(New DBM.Any.IndexField("Depth"))
        Assert.AreEqual("Depth", anyFields.Item("Depth").Name)
        ' After Name is deleted, Depth moves up to position 0.
        anyFields.Delete("Name")
        Assert.AreEqual("Depth", anyFields.Item(0).Name)
        Dim keyed As IFields = New DBM.Any.Fields
        keyed.Append(New DBM.Any.Field("Code", C.DataTypeEnum.dbText, 8))
        Assert.AreEqual("Code", keyed.Item("Code").Name)
        keyed.Delete("Code")
        Assert.AreEqual(0, keyed.Count)
    End Sub

    <Test>
    Public Sub CriteriaCompareNumbersAndDatesByValue()
        ' Numbers: 9 < 10 is True and 9 > 10 is False.
        Assert.IsTrue(New Criteria("Qty", "<", 10).IsTrue(9))
        Assert.IsFalse(New Criteria("Qty", ">", 10).Item(9))
        ' Typed dbLong, "9" > "10" is False. Compared as text it would be True, because '9' sorts
        ' after '1'.
        Assert.IsFalse(New Criteria("Qty", ">", "10", C.DataTypeEnum.dbLong).CompareFieldValue("9"))
        ' "12.50" is read as a Double, so it equals 12.5 even though the text differs.
        Assert.IsTrue(New Criteria("Depth", "=", "12.50", C.DataTypeEnum.dbDouble).Item(12.5))
        ' Even with no type given, "10" is compared with 9 by value.
        Assert.IsFalse(New Criteria("Qty", ">=", "10").Item(9))
        ' Compared as text, the field's date would sort before the criterion's text and give True.
        ' False shows the values are compared as dates.
        Assert.IsFalse(New Criteria("Drilled", "<", "2024-01-02", C.DataTypeEnum.dbDate).Item(#1/10/2024#))
        Assert.IsTrue(New Criteria("Name", "=", "BH-1").CompareFieldValue("BH-1"))
        Assert.IsTrue(New Criteria("Name", ">=", "a").IsTrue("b"))
        Assert.IsTrue(New Criteria("Name", "<=", "b").Item("a"))
        ' "<>" is not an accepted operand, so the call throws and the message names it.
        StringAssert.Contains("Unrecognized Operand (<>)", Assert.Throws(Of Exception)(Function() New Criteria("Qty", "<>", 1).IsTrue(1)).Message)
    End Sub

    <Test>
    Public Sub OleCollectionsFindByName()
        Dim tables As New DBM.Ole.OleTableDefs
        tables.Append(New DBM.Ole.OleTableDef("Holes"))
        ' Exists scans the items with OrdinalIgnoreCase, so "HOLES" finds "Holes".
        Assert.IsTrue(tables.Exists("HOLES"))
        Dim indexes As New DBM.Ole.OleIndexes
        indexes.Append(New DBM.Ole.OleIndex("ByName"))
        Assert.AreEqual("ByName", indexes.Item("ByName").Name)
        Assert.IsTrue(indexes.Exists("byname"))
        indexes.Delete("ByName")
        Assert.AreEqual(0, indexes.Count)
        Dim td As New DBM.Ole.OleTableDef("Holes")
        td.Properties.Append(New DBM.Ole.OleProperty("Remark"))
        ' A new property with no value set reads back as empty text.
        Assert.AreEqual("", td.Properties.Item("Remark").Value)
        Dim f As New DBM.Ole.OleField("Name", C.DataTypeEnum.dbText, 10)
        ' Setting Value to Nothing also reads back as "".
        f.Value = Nothing
        Assert.AreEqual("", f.Value)
    End Sub

    ' Answers the RAL provider's calls for NetRecordset: names in brackets, table "Holes", and the
    ' commands ExecuteWP is given are kept.
    Private Class ProviderRecorder
        Inherits Runtime.Remoting.Proxies.RealProxy
        ''' <summary>
        ''' Each ExecuteWP call is kept as command text, a space, then the parameter values joined
        ''' by commas.
        ''' </summary>
        Public Commands As New List(Of String)
        Public Sub New()
            ' The transparent proxy sends every IRALProvider call made by the recordset through
            ' Invoke.
            MyBase.New(GetType(IDAL.IRALProvider))
        End Sub
        Public Overrides Function Invoke(ByVal msg As Runtime.Remoting.Messaging.IMessage) As Runtime.Remoting.Messaging.IMessage
            Dim c As Runtime.Remoting.Messaging.IMethodCallMessage = CType(msg, Runtime.Remoting.Messaging.IMethodCallMessage)
            Dim result As Object = Nothing
            Select Case c.MethodName
                ' Names come back in brackets, which is why the expected SQL shows [Holes] and
                ' [Name].
                Case "ToSqlName" : result = "[" & c.Args(0).ToString & "]"
                Case "get_TableName" : result = "Holes"
                Case "get_CurrentIdentity" : result = 0
                ' Args(0) is the command text and Args(2) holds the parameter values.
                Case "ExecuteWP" : Commands.Add(c.Args(0).ToString & " " & String.Join(",", CType(c.Args(2), Object())))
            End Select
            ' Args are handed back as they came. Methods not listed here return Nothing.
            Return New Runtime.Remoting.Messaging.ReturnMessage(result, c.Args, c.ArgCount, c.LogicalCallContext, c)
        End Function
    End Class

    <Test>
    Public Sub NetUpdateWritesOnlyChangedFieldsAndNeverTheCounter()
        Dim recorder As New ProviderRecorder
        Dim connection As New RAL.CRALConnection
        connection.Provider = CType(recorder.GetTransparentProxy(), IDAL.IRALProvider)
        Dim rs As New DBM.Net.NetRecordset(connection)
        Dim fields As New DBM.Net.NetFields
        ' HoleID is the only field with True as its seventh argument, and neither recorded command
        ' names it.
        fields.Append(New DBM.Net.NetField("HoleID", C.DataTypeEnum.dbLong, 4, 0, "Holes", False, True, False))
        fields.Append(New DBM.Net.NetField("Name", C.DataTypeEnum.dbText, 10, 1, "Holes", False, False, False))
        fields.Append(New DBM.Net.NetField("Depth", C.DataTypeEnum.dbDouble, 8, 2, "Holes", False, False, False))
        rs.Fields = fields
        ' Only Name changes, so the UPDATE sets only [Name].
        rs.Edit()
        rs.Fields("Name").Value = "BH-7"
        rs.Update()
        rs.AddNew()
        rs.Fields("Name").Value = "BH-8"
        rs.Fields("Depth").Value = 2.5
        rs.Update()
        ' The cursor name is C followed by 32 hex digits.
        StringAssert.IsMatch("^UPDATE \[Holes\] SET \[Name\] = @param1 WHERE CURRENT OF C[0-9a-fA-F]{32} BH-7$", recorder.Commands(0))
        ' The INSERT lists just the two assigned fields, and the values BH-8 and 2.5 follow the
        ' command text.
        Assert.AreEqual("INSERT INTO [Holes] ( [Name],[Depth]) VALUES ( @param1,@param2 ) BH-8,2.5", recorder.Commands(1))
    End Sub

    ' Answers the RAL provider's calls as server cursors over four holes would: FETCH FIRST, LAST,
    ' NEXT, PRIOR, ABSOLUTE n and RELATIVE n move the named cursor over the rows (0 is before the
    ' first, 5 after the last) and return the row reached, or none; the commands ExecuteWP is given
    ' are kept.
    Private Class CursorFake
        Inherits Runtime.Remoting.Proxies.RealProxy
        Public Commands As New List(Of String)
        ''' <summary>
        ''' Two rows share Depth 20, so FindNext and FindPrevious have a row to move between. "BH 4"
        ''' tests a value that contains a space.
        ''' </summary>
        Private _Rows As New Data.DataTable
        ''' <summary>
        ''' Position per cursor name: 0 is before the first row and Count+1 is after the last.
        ''' </summary>
        Private _At As New Dictionary(Of String, Integer)
        Public Sub New()
            MyBase.New(GetType(IDAL.IRALProvider))
            _Rows.Columns.Add("HoleID", GetType(Integer))
            _Rows.Columns.Add("Name", GetType(String))
            _Rows.Columns.Add("Depth", GetType(Double))
            _Rows.Rows.Add(1, "BH-3", 12.5)
            _Rows.Rows.Add(2, "BH-1", 8.0)
            _Rows.Rows.Add(3, "BH-2", 20.0)
            _Rows.Rows.Add(4, "BH 4", 20.0)
        End Sub
        Public Overrides Function Invoke(ByVal msg As Runtime.Remoting.Messaging.IMessage) As Runtime.Remoting.Messaging.IMessage
            Dim c As Runtime.Remoting.Messaging.IMethodCallMessage = CType(msg, Runtime.Remoting.Messaging.IMethodCallMessage)
            Dim result As Object = Nothing
            Select Case c.MethodName
                Case "ToSqlName" : result = "[" & c.Args(0).ToString & "]"
                Case "get_TableName" : result = "Holes"
                Case "get_RecordCount" : result = _Rows.Rows.Count
                ' Args(1) is the cursor name. Opening a cursor places it before the first row.
                Case "CursorOpen" : result = True : _At(c.Args(1).ToString) = 0
                Case "ExecuteWP" : Commands.Add(c.Args(0).ToString)
                Case "ExecuteFetch"
                    ' w(1) is the direction, w(2) is the count for ABSOLUTE and RELATIVE, and the
                    ' last word is the cursor name.
                    Dim w() As String = c.Args(0).ToString.Split(" "c)
                    Dim k As String = w(w.Length - 1)
                    Select Case w(1)
                        Case "FIRST" : _At(k) = 1
                        Case "LAST" : _At(k) = _Rows.Rows.Count
                        Case "NEXT" : _At(k) += 1
                        Case "PRIOR" : _At(k) -= 1
                        ' A negative count is taken from the end: with 4 rows, -1 gives 4+1-1 = 4,
                        ' the last row.
                        Case "ABSOLUTE" : _At(k) = If(CInt(w(2)) < 0, _Rows.Rows.Count + 1 + CInt(w(2)), CInt(w(2)))
                        Case "RELATIVE" : _At(k) += CInt(w(2))
                    End Select
                    ' The position is clamped to 0..5, so moving past either end stays just
                    ' outside the rows.
                    _At(k) = Math.Max(0, Math.Min(_Rows.Rows.Count + 1, _At(k)))
                    ' Clone copies only the columns. Outside the rows, the table is returned
                    ' empty.
                    Dim dt As Data.DataTable = _Rows.Clone()
                    If _At(k) >= 1 AndAlso _At(k) <= _Rows.Rows.Count Then dt.ImportRow(_Rows.Rows(_At(k) - 1))
                    result = dt
            End Select
            Return New Runtime.Remoting.Messaging.ReturnMessage(result, c.Args, c.ArgCount, c.LogicalCallContext, c)
        End Function
    End Class

    ' The Net and Ole recordsets over a server cursor give what the Jet recordset gives for the same
    ' calls.
    <Test>
    Public Sub NetAndOleRecordsetsFindAndMoveLikeJet()
        ' The same script runs for Net and then Ole. Each pass gets a new fake, so positions and
        ' Commands start empty.
        For Each ole As Boolean In {False, True}
            Dim fake As New CursorFake
            Dim connection As New RAL.CRALConnection
            connection.Provider = CType(fake.GetTransparentProxy(), IDAL.IRALProvider)
            Dim rs As IRecordset
            If ole Then
                rs = New DBM.Ole.OleRecordset(connection, "SELECT * FROM Holes", C.RecordsetTypeEnum.dbOpenDynaset, C.RecordsetOptionEnum.dbNotSet)
            Else
                rs = New DBM.Net.NetRecordset(connection, "SELECT * FROM Holes", C.RecordsetTypeEnum.dbOpenDynaset, C.RecordsetOptionEnum.dbNotSet)
            End If
            Dim back As String = If(ole, "Ole: ", "Net: ")
            ' Scanning from the first row, BH-2 is the first row with Depth > 15.
            rs.FindFirst("Depth > 15")
            Assert.AreEqual("BH-2", rs.Fields("Name").Value, back & "FindFirst by a number")
            rs.FindFirst("Depth = 20")
            Assert.AreEqual("BH-2", rs.Fields("Name").Value, back & "FindFirst")
            Assert.AreEqual(C.DataTypeEnum.dbLong, rs.Fields("HoleID").Type, back & "type of an int column")
            rs.FindNext("Depth = 20")
            Assert.AreEqual("BH 4", rs.Fields("Name").Value, back & "FindNext")
            rs.FindPrevious("Depth = 20")
            Assert.AreEqual("BH-2", rs.Fields("Name").Value, back & "FindPrevious")
            ' From BH-2 (row 3), a forward search can't reach BH-1 at row 2, so NoMatch.
            rs.FindNext("Name = BH-1")
            Assert.IsTrue(rs.NoMatch, back & "FindNext past the end")
            Assert.Throws(Of Exception)(Sub() rs.FindFirst("Nope = 1"))
            ' A second bad criteria call must still throw, so the first failure left nothing
            ' broken.
            Assert.Throws(Of Exception)(Sub() rs.FindFirst("Nope = 1"), back & "FindFirst on a bad criteria string again")
            rs.FindLast("Name = BH 4")
            ' AbsolutePosition reads 4 on the last of four rows, and 1 on the first at 653.
            Assert.AreEqual(4, rs.AbsolutePosition, back & "FindLast on a value with a space")
            rs.MoveFirst()
            ' -1 moves to the last row, just as the fake's ABSOLUTE -1 does.
            rs.AbsolutePosition = -1
            Assert.AreEqual(4, rs.AbsolutePosition, back & "AbsolutePosition -1")
            rs.MoveNext()
            rs.MovePrevious()
            Assert.AreEqual(4, rs.AbsolutePosition, back & "MovePrevious from EOF")
            rs.MoveFirst()
            rs.MovePrevious()
            rs.MoveNext()
            Assert.AreEqual(1, rs.AbsolutePosition, back & "MoveNext from BOF")
            ' CancelUpdate returns to BH-3, the row the recordset was on before AddNew.
            rs.AddNew()
            rs.CancelUpdate()
            Assert.AreEqual("BH-3", rs.Fields("Name").Value, back & "CancelUpdate")
            rs.MoveNext()
            ' The copy starts on BH-1, the source's row, so copy.MoveNext gives BH-2.
            Dim copy As IRecordset = rs.Clone
            copy.MoveNext()
            Assert.AreEqual("BH-2", copy.Fields("Name").Value, back & "Clone moves on from the source's row")
            Assert.AreEqual("BH-1", rs.Fields("Name").Value, back & "Clone leaves the source on its row")
            ' With no field changed, Update sends no command, so Commands stays empty.
            rs.Edit()
            rs.Update()
            Assert.AreEqual(0, fake.Commands.Count, back & "Update without a change")
            ' The 9 requested rows exceed the 3 left. The array is indexed (field, row) from the
            ' current row, so (1, 0) is BH-1's Name.
            Dim rows As Object(,) = If(ole, CType(rs, DBM.Ole.OleRecordset).GetRows(9), CType(rs, DBM.Net.NetRecordset).GetRows(9))
            Assert.AreEqual("BH-1", rows(1, 0), back & "GetRows")
            Assert.AreEqual("BH 4", rows(1, 2), back & "GetRows")
        Next
    End Sub

    <Test>
    Public Sub NetCollectionsFollowRenamesAndIgnoreCase()
        Dim tds As New DBM.Net.NetTableDefs
        Dim td As New DBM.Net.NetTableDef("Holes")
        tds.Append(td)
        ' After a rename, lookup and Delete both work by the new name.
        td.Name = "Bores"
        Assert.AreSame(td, tds("Bores"))
        tds.Delete("Bores")
        Assert.AreEqual(0, tds.Count)
        Dim rels As New DBM.Net.NetRelations
        rels.Append(New DBM.Net.NetRelation("HoleSamples"))
        ' Both Exists calls below match the name regardless of case.
        Assert.IsTrue(rels.Exists("HOLESAMPLES"))
        Dim props As New DBM.Net.NetProperties
        props.Append(New DBM.Net.NetProperty("gINTProjectName", C.DataTypeEnum.dbText, "North"))
        Assert.IsTrue(props.Exists("GINTPROJECTNAME"))
    End Sub

    <Test>
    Public Sub ErrorsComeBackNamingTheMember()
        Dim rs As IRecordset = Open().OpenRecordset("Holes")
        rs.MoveLast()
        ' MoveNext after the last row leaves the recordset at EOF, so the next MoveNext has no
        ' current record.
        rs.MoveNext()
        Assert.AreEqual("Error in MoveNext(): No current record.", Assert.Throws(Of Exception)(Sub() rs.MoveNext()).Message)
        Assert.AreEqual("Error in Item() get: Item not found in this collection.", Assert.Throws(Of Exception)(Function() rs.Fields("Nope")).Message)
        rs.MoveFirst()
        ' Writing a value without Edit or AddNew throws.
        Assert.AreEqual("Error in Value() set: Update or CancelUpdate without AddNew or Edit.",
                        Assert.Throws(Of Exception)(Sub() rs.Fields("Name").Value = "x").Message)
        ' Edit is allowed, but "longer than ten" has 15 characters, which exceeds Name's size of
        ' 10.
        Assert.AreEqual("Error in Value() set: The field is too small to accept the amount of data you attempted to add.",
                        Assert.Throws(Of Exception)(Sub()
                                                        rs.Edit()
                                                        rs.Fields("Name").Value = "longer than ten"
                                                    End Sub).Message)
        ' Version is a built-in property, so Delete refuses it.
        Assert.AreEqual("Error in Delete(): You can't delete a built-in property.", Assert.Throws(Of Exception)(Sub() Open().Properties.Delete("Version")).Message)
        ' Deleting from an empty collection throws. This message is in the "Error in Delete : "
        ' form, with a space before the colon.
        StringAssert.StartsWith("Error in Delete : ", Assert.Throws(Of Exception)(Sub() Call New DBM.Any.Relations().Delete("HoleSamples")).Message)
    End Sub

End Class
