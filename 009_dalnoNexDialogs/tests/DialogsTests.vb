Imports dalnoNex.Dialogs
Imports dalnoNex.Dialogs.DbSelect8
Imports dalnoNex.Dialogs.dalnoNex.Upsize
Imports dalnoNex.IDAO
Imports C = dalnoNex.IDAO.IDAO_Constants
Imports ProviderTypes = dalnoNex.DAL.Constants.ProviderTypes

''' <summary>
''' Modal WinForms dialogs and the common file dialog need a single-threaded apartment, so every
''' test here runs on an STA thread.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class DialogsTests

    ''' <summary>
    ''' Creates a fresh database file in the temp folder, named by a new GUID so that runs never
    ''' share a file. Given column names, it also adds a WH_UpsizeInfo table whose columns are
    ''' 255-character text fields in the given order. Given none, the table is absent. The caller
    ''' gets the open database and must close it.
    ''' </summary>
    Private Shared Function NewDatabase(ByVal ParamArray columns() As String) As IDatabase
        Dim file As String = Path.Combine(Path.GetTempPath(), "dialogs-test-" & Guid.NewGuid.ToString("N") & ".db")
        Dim dbm As New DatabaseManager
        ' The handle that CreateDatabase returns is closed at once, and the file is reopened
        ' through OpenDatabase, so the test works through a single handle.
        dbm.CreateDatabase(file, LanguageConstants.ABX_DB_LANGUAGE_ENUM.dbLangGeneral).Close()
        Dim db As IDatabase = dbm.OpenDatabase(file, False, False, "")
        If columns.Length > 0 Then
            Dim td As ITabledef = db.CreateTableDef("WH_UpsizeInfo")
            For Each name As String In columns
                td.Fields.Append(td.CreateField(name, C.DataTypeEnum.dbText, 255))
            Next
            db.TableDefs.Append(td)
        End If
        Return db
    End Function

    ''' <summary>
    ''' Adds one row to WH_UpsizeInfo and sets its fields by position, so the values must follow the
    ''' column order passed to NewDatabase; a value past the last column has no field to land in.
    ''' </summary>
    Private Shared Sub AddRow(ByVal db As IDatabase, ByVal ParamArray values() As String)
        Dim rs As IRecordset = db.OpenRecordset("WH_UpsizeInfo", C.RecordsetTypeEnum.dbOpenTable)
        rs.AddNew()
        For i As Integer = 0 To values.Length - 1
            rs.Fields(i).Value = values(i)
        Next
        rs.Update()
        rs.Close()
    End Sub

    ' ---- one test per job ----

    <Test>
    Public Sub AboutShowsTheHostTextsThenItsLegalNotices()
        ' The steps follow the windows: read the About form and open the notices, then close the
        ' notices, then check About again after its child modal has gone.
        Dim about As New CAbout
        about.ProductLevel = "Pro"
        about.ProductTitle = "Suite"
        about.LicenseStatusText = "Activated"
        ' The empty server text hides its label while the non-empty status text keeps its label
        ' shown, as the expected "True|False" records.
        about.LicenseServerText = ""
        about.LegalNotice = "Notice text"
        Dim seen As New List(Of String)
        WhileModal(AddressOf about.ShowDialog,
            Sub()
                Dim f As frmAbout = OpenForm(Of frmAbout)()
                ' Each step records one "|"-joined line, so the single assertion at the end checks
                ' them all in order. The expected "Suite (Pro)" shows the title box pairing
                ' ProductTitle with ProductLevel in parentheses.
                seen.Add(f.Text & "|" & f.txtProductTitle.Text & "|" & f.lblLicenseStatus.Visible & "|" & f.lblLicenseServerName.Visible)
                f.cmdLegalNotices.PerformClick()
            End Sub,
            Sub()
                Dim n As frmLegalNotices = OpenForm(Of frmLegalNotices)()
                seen.Add(n.Text & "|" & n.Notice)
                n.cmdOK.PerformClick()
            End Sub,
            Sub()
                ' The About form must be enabled again once the notices window closes, or the OK
                ' click on the next line would do nothing.
                seen.Add("About enabled again: " & OpenForm(Of frmAbout)().Enabled)
                OpenForm(Of frmAbout)().cmdOK.PerformClick()
            End Sub)
        Assert.AreEqual({"About Suite|Suite (Pro)|True|False", "Legal and Patent Notices|Notice text", "About enabled again: True"}, seen.ToArray)
    End Sub

    <Test>
    Public Sub MessagesSaveWritesEachMessageToTheNamedFile()
        ' No extension is given here; the test reads the result from this name plus ".txt".
        Dim file As String = Path.Combine(Path.GetTempPath(), "dialogs-test-" & Guid.NewGuid.ToString("N"))
        Dim msgs As New CMessages
        msgs.Heading = "Import finished"
        msgs.Messages.Items.AddRange({"Row 4: depth missing", "Row 9: unknown type", "Row 15: bad date"})
        ' The first step's Save opens the save dialog, the second fills in and confirms it, and
        ' the third closes the messages form through its frmOK button.
        WhileModal(AddressOf msgs.ShowDialog,
            Sub() OpenForm(Of frmMessages)().cmdSave.PerformClick(),
            Sub() TypeFileName(OpenForm(Of frmMessages)().SaveFileDialog1, file),
            Sub() OpenForm(Of frmMessages)().frmOK.PerformClick())
        ' The file holds one line per message, in list order.
        Assert.AreEqual({"Row 4: depth missing", "Row 9: unknown type", "Row 15: bad date"}, IO.File.ReadAllLines(file & ".txt"))
    End Sub

    <Test>
    Public Sub DbSelectTakesATypedEntryRejectsAForbiddenNameAndGivesItsConnectionStrings()
        Dim dlg As New clsDbSelectDlg
        dlg.Initialize()
        ' The result starts as OK, so the Cancel check below proves what ShowDialog returned.
        Dim result As clsDbSelectDlg.eDialogResult = clsDbSelectDlg.eDialogResult.DialogResult_OK
        Dim box As String = Nothing, checkBox As String = Nothing
        WhileModal(Sub() result = dlg.ShowDialog(0),
            Sub()
                Dim f As frmDbSelect = OpenForm(Of frmDbSelect)()
                f.cboServer.Text = "127.0.0.1"
                ' With Windows authentication off, the user name and password go into both
                ' connection strings.
                f.chkWinAuthentication.Checked = False
                f.txtUserName.Text = "gintuser"
                f.txtPassword.Text = "secret"
                ' The apostrophe is the forbidden character that the first OK click must reject.
                f.txtDbName.Text = "Bor'ings"
                f.btnOK.PerformClick()
            End Sub,
            Sub() box = CloseMessageBox(),
            Sub()
                ' DatabaseMustExist is changed while the dialog is open and applies to the next OK
                ' click.
                dlg.DatabaseMustExist = True
                OpenForm(Of frmDbSelect)().txtDbName.Text = "Borings"
                OpenForm(Of frmDbSelect)().btnOK.PerformClick()
            End Sub,
            Sub()
                ' This step types the apostrophe name back without clicking OK. The connection
                ' strings below still carry it after Cancel, so they follow the fields rather than
                ' the last accepted OK.
                checkBox = CloseMessageBox()
                OpenForm(Of frmDbSelect)().txtDbName.Text = "Bor'ings"
            End Sub,
            Sub() OpenForm(Of frmDbSelect)().btnCancel.PerformClick())
        Assert.AreEqual("Invalid Database Name: Database name contains an invalid character (')", box)
        ' With no SQL Server here, the existence check fails and says why; the dialog stays open.
        StringAssert.StartsWith("Error opening selected database: ", checkBox)
        Assert.AreEqual(clsDbSelectDlg.eDialogResult.DialogResult_Cancel, result)
        ' The same fields appear in two forms: data source/initial catalog with User Id and
        ' Password, and an ODBC string ending in a semicolon. The apostrophe passes through
        ' unchanged in both.
        Assert.AreEqual("data source=127.0.0.1;initial catalog=Bor'ings;User Id=gintuser;Password=secret", dlg.ConnectionString)
        Assert.AreEqual("Driver={SQL Server};SERVER=127.0.0.1;DATABASE=Bor'ings;UID=gintuser;PWD=secret;", dlg.ConnectionStringODBC)
    End Sub

    <Test>
    Public Sub UpsizeInfoReadsBackTheRowTheHostWrote()
        ' The four columns hold both value types and both values. GetUpsizeInfoIDAO fills its four
        ' ByRef arguments in column order: id type, id, description type, description.
        Dim db As IDatabase = NewDatabase("IdValueType", "ProjectUniqueID", "DescValueType", "ProjectDescription")
        AddRow(db, "Project Column", "ProjID", "Project Column", "Descr")
        Dim idType As String = "", id As String = "", descType As String = "", desc As String = ""
        Assert.IsTrue(New CUpsizeInfo().GetUpsizeInfoIDAO(db, idType, id, descType, desc))
        Assert.AreEqual({"Project Column", "ProjID", "Project Column", "Descr"}, {idType, id, descType, desc})
        db.Close()
    End Sub

    ' ---- the rules the jobs rest on ----

    <Test>
    Public Sub DbSelectRejectsEveryForbiddenCharacterAndStaysOpen()
        ' The literal holds thirteen characters; the doubled quote in it is one quote character.
        Dim forbidden As String = "'=*&\/<>"";[]?"
        Dim dlg As New clsDbSelectDlg
        dlg.Initialize()
        Dim boxes As New List(Of String)
        Dim steps As New List(Of Action)
        For Each ch As Char In forbidden
            ' Each forbidden character sits between two letters, so the check must look inside the
            ' name and not only at its ends.
            Dim name As String = "a" & ch & "b"
            steps.Add(Sub()
                          Dim f As frmDbSelect = OpenForm(Of frmDbSelect)()
                          f.cboServer.Text = "127.0.0.1"
                          f.txtDbName.Text = name
                          f.btnOK.PerformClick()
                      End Sub)
            ' Each rejected name leaves frmDbSelect open; had it closed, the next step's OpenForm
            ' would give Nothing.
            steps.Add(Sub() boxes.Add(CloseMessageBox()))
        Next
        steps.Add(Sub() OpenForm(Of frmDbSelect)().btnCancel.PerformClick())
        ' Thirteen pairs of steps plus the Cancel step make 27 steps.
        WhileModal(Sub() dlg.ShowDialog(0), steps.ToArray)
        ' The test expects one message per character, in the same order, each naming its character
        ' in parentheses.
        Assert.AreEqual(forbidden.Select(Function(ch) "Invalid Database Name: Database name contains an invalid character (" & ch & ")").ToArray, boxes.ToArray)
    End Sub

    <Test>
    Public Sub AboutHidesABlankNoteAndReportsAMissingEula()
        Dim about As New CAbout
        ' A note of spaces only counts as blank and hides the note box.
        about.Note = "   "
        Dim noteVisible As Boolean = True
        Dim boxes As New List(Of String)
        Dim dir As String = Path.GetTempPath()
        ' The first EULA click has no path set. The second sets the path to the temp folder, which
        ' holds no eula.pdf.
        WhileModal(AddressOf about.ShowDialog,
            Sub()
                noteVisible = OpenForm(Of frmAbout)().txtNote.Visible
                OpenForm(Of frmAbout)().cmdEULA.PerformClick()
            End Sub,
            Sub() boxes.Add(CloseMessageBox()),
            Sub()
                OpenForm(Of frmAbout)().EulaPath = dir
                OpenForm(Of frmAbout)().cmdEULA.PerformClick()
            End Sub,
            Sub() boxes.Add(CloseMessageBox()),
            Sub() OpenForm(Of frmAbout)().cmdOK.PerformClick())
        Assert.IsFalse(noteVisible)
        ' The folder and "eula.pdf" are joined directly, which works here because GetTempPath ends
        ' with a separator.
        Assert.AreEqual({"End User License Agreement: No path to EULA defined",
                         "End User License Agreement: No EULA found: " & dir & "eula.pdf"}, boxes.ToArray)
    End Sub

    <Test>
    Public Sub UpsizeInfoWithTwoColumnsTakesProjectColumnTypes()
        ' Only the value columns exist, so both type outputs come back as "Project Column".
        Dim db As IDatabase = NewDatabase("ProjectUniqueID", "ProjectDescription")
        AddRow(db, "PointID", "Title")
        Dim idType As String = "", id As String = "", descType As String = "", desc As String = ""
        Assert.IsTrue(New CUpsizeInfo().GetUpsizeInfoIDAO(db, idType, id, descType, desc))
        Assert.AreEqual({"Project Column", "PointID", "Project Column", "Title"}, {idType, id, descType, desc})
        db.Close()
    End Sub

    <Test>
    Public Sub UpsizeInfoOnAnEmptyTableLeavesTheArgumentsAndAMissingTableIsReported()
        Dim db As IDatabase = NewDatabase("IdValueType", "ProjectUniqueID", "DescValueType", "ProjectDescription")
        Dim id As String = "kept", t1 As String = "", t2 As String = "", desc As String = ""
        ' An empty table gives False and leaves the ByRef arguments as they were, as "kept" shows.
        Assert.IsFalse(New CUpsizeInfo().GetUpsizeInfoIDAO(db, t1, id, t2, desc))
        Assert.AreEqual("kept", id)
        db.TableDefs.Delete("WH_UpsizeInfo")
        Dim found As Boolean = True
        Dim box As String = Nothing
        ' With the table gone, the error appears in a modal message box, so the call runs inside
        ' WhileModal to close it; the result is still False.
        WhileModal(Sub() found = New CUpsizeInfo().GetUpsizeInfoIDAO(db, t1, id, t2, desc),
                   Sub() box = CloseMessageBox())
        Assert.IsFalse(found)
        StringAssert.StartsWith("CUpsizeInfo.GetUpsizeInfoIDAO: ", box)
        db.Close()
    End Sub

    <Test>
    Public Sub ConnectionStringParsingAndDriverMapping()
        ' The pairs after "ODBC;" are split on ";". Spaces around keys and values are dropped and
        ' the empty segment is skipped. Lookup finds "server" through "SERVER", and an absent key,
        ' here PWD, reads as "".
        Dim props As Collection = CConnection.PropertyCollectionFromConnection("ODBC;DRIVER=SQL Server; server = host1 ;Database=Borings;;UID=u")
        Assert.AreEqual({"SQL Server", "host1", "Borings", "u", ""},
            {"DRIVER", "SERVER", "DATABASE", "UID", "PWD"}.Select(Function(k) CConnection.PropertyCollectionValue(props, k)).ToArray)
        ' A string with only a DSN pair gives Nothing, while a segment without "=" throws an
        ' Exception whose message names the full method.
        Assert.IsNull(CConnection.PropertyCollectionFromConnection("ODBC;DSN=x"))
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() CConnection.PropertyCollectionFromConnection("ODBC;DSN=x;READONLY"))
        StringAssert.StartsWith("Error in dalnoNex.Dialogs.DbSelect8.CConnection.PropertyCollectionFromConnection:", ex.Message)
        ' Driver names must match exactly, case included: "sql server" maps to NONE.
        Assert.AreEqual(ProviderTypes.SqlServer, CConnection.TranslateDriverToProviderType("SQL Server"))
        Assert.AreEqual(ProviderTypes.MSOracle, CConnection.TranslateDriverToProviderType("Microsoft ODBC for Oracle"))
        Assert.AreEqual(ProviderTypes.NONE, CConnection.TranslateDriverToProviderType("sql server"))
    End Sub

    <Test>
    Public Sub OpenConnectionGivesNothingForAShortOrUnmappedConnectString()
        Dim dlg As New clsDbSelectDlg
        ' Neither string leads to a connection: the first has only a DSN pair, and the second
        ' names a driver that maps to no provider.
        Assert.IsNull(dlg.OpenConnection("ODBC;DSN=x"))
        Assert.IsNull(dlg.OpenConnection("ODBC;DRIVER=MySQL ODBC 8.0;SERVER=127.0.0.1;DATABASE=db"))
    End Sub

    <Test>
    Public Sub ProviderNamesTranslateBothWays()
        Dim dlg As New clsDbSelectDlg
        ' Reading a name ignores case, and an unknown name gives 0 rather than throwing. Writing
        ' gives upper case, and an unknown value, here 3, throws.
        Assert.AreEqual(ProviderTypes.SqlServer, dlg.ProviderTypeFromString("sqlserver"))
        Assert.AreEqual(CType(0, ProviderTypes), dlg.ProviderTypeFromString("SQL_NATIVE"))
        Assert.AreEqual("SQLSERVER", dlg.ProviderTypeToString(ProviderTypes.SqlServer))
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() dlg.ProviderTypeToString(3))
        StringAssert.StartsWith("Error in ProviderTypeToString: ", ex.Message)
    End Sub

End Class
