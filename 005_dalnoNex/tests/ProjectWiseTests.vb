Imports System.Windows.Forms
Imports Bentley.ProjectWise.Integration

' The document-management job and the rules under it, on the document-management client stand-in (stubs/ProjectWise).
<TestFixture>
Public Class ProjectWiseTests

    Private msStandIn As String

    <OneTimeSetUp>
    Public Sub Registry()
        ' The keys an installed client leaves, in a registry of the test run.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath, "005-tests-registry"))
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\ProjectWise Explorer").SetValue("DisplayName", "ProjectWise Explorer")
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Bentley\Projectwise Explorer\StandIn").SetValue("PathName", TestContext.CurrentContext.TestDirectory.Replace("/", "\") & "\")
    End Sub

    ' A datasource Demo with Projects\Bridge\plan.txt and notes.txt; index lines fix ids where a test needs them.
    Private Function StandIn(ByVal ParamArray pvsIndex() As String) As PwCommonDialog
        ' Each call makes a fresh folder under the temp path and points msStandIn at it, so tests
        ' never share a datasource; the "N" format gives 32 hex digits without hyphens, which
        ' keeps the folder name free of separators.
        msStandIn = Path.Combine(Path.GetTempPath, "005-pw-" & Guid.NewGuid.ToString("N"))
        ' This folder layout is what the later assertions see as
        ' pw:\\Demo\Documents\Projects\Bridge\... URLs and as the target of Server(...).
        Dim lsProject As String = Path.Combine(msStandIn, "Demo/Documents/Projects/Bridge")
        Directory.CreateDirectory(lsProject)
        ' Both files end with a line feed, so after the job test appends "Plan 2" plus a line
        ' feed, the server copy reads exactly "Plan 1", line feed, "Plan 2", line feed.
        IO.File.WriteAllText(Path.Combine(lsProject, "plan.txt"), "Plan 1" & vbLf)
        IO.File.WriteAllText(Path.Combine(lsProject, "notes.txt"), "Notes" & vbLf)
        ' One tab-separated row: the values 1, Text and txt.
        IO.File.WriteAllText(Path.Combine(msStandIn, "Demo/applications.txt"), "1" & vbTab & "Text" & vbTab & "txt" & vbLf)
        ' WGS84 is the only system listed here, which is why DocumentLocation_NeedsAKnownSystem
        ' expects "Mars 2000" to be refused.
        IO.File.WriteAllText(Path.Combine(msStandIn, "Demo/srs.txt"), "WGS84" & vbLf)
        ' Each index line has every "|" turned into a tab and its "{guid}" filled with a new GUID,
        ' one per line. StandIn() with no arguments writes an empty .pwindex.
        IO.File.WriteAllLines(Path.Combine(msStandIn, "Demo/.pwindex"), pvsIndex.Select(Function(l) l.Replace("|", vbTab).Replace("{guid}", Guid.NewGuid.ToString)))
        ' The variable is set before the dialog object is created, and it always names the newest
        ' folder. A second StandIn/LoggedIn in one test therefore moves everything that reads it,
        ' and also Answer, Local and Server, to the new folder.
        Environment.SetEnvironmentVariable("PWSTANDIN_DIR", msStandIn)
        Dim loPw As New PwCommonDialog
        ' Two filter groups: index 1 is "Text files" (*.txt) and index 2 is "All files". The tests
        ' expect FilterIndex 1 for plan.txt and 0 once Filter is emptied.
        loPw.Filter = "Text files|*.txt|All files|*.*"
        Return loPw
    End Function

    ''' <summary>
    ''' StandIn must run first, because Answer writes into the folder that StandIn just set. The
    ''' "login=Demo" answer has to be in place before ShowLogin reads it.
    ''' </summary>
    Private Function LoggedIn(ByVal ParamArray pvsIndex() As String) As PwCommonDialog
        Dim loPw As PwCommonDialog = StandIn(pvsIndex)
        Answer("login=Demo")
        loPw.ShowLogin()
        Return loPw
    End Function

    ' Fixed ids: project 2 is Projects\Bridge, document 1 is plan.txt.
    Private ReadOnly mvsIds() As String = {"P|1|{guid}|Projects", "P|2|{guid}|Projects/Bridge", "D|1|2|{guid}|plan.txt|||||"}

    ''' <summary>
    ''' Overwrites answers.txt, so only the lines of the latest call are there. An earlier answer
    ''' stays in force until the next call, as the job test's ShowSelectFolder shows by reusing
    ''' "select_project=Projects\Bridge".
    ''' </summary>
    Private Sub Answer(ByVal ParamArray pvsLines() As String)
        IO.File.WriteAllLines(Path.Combine(msStandIn, "answers.txt"), pvsLines)
    End Sub

    ''' <summary>
    ''' The whole result is turned into backslash form, the temp root included. For example, with
    ''' msStandIn "/tmp/005-pw-ab", Local("dms2/plan.txt") gives
    ''' "\tmp\005-pw-ab\working\dms2\plan.txt", and Local("dms2/") keeps a trailing backslash.
    ''' </summary>
    Private Function Local(ByVal pvsRelative As String) As String
        Return (msStandIn & "/working/" & pvsRelative).Replace("/", "\")
    End Function

    ''' <summary>
    ''' The server-side file in the Bridge project, read back to check what a check-in or create
    ''' wrote.
    ''' </summary>
    Private Function Server(ByVal pvsFile As String) As String
        Return Path.Combine(msStandIn, "Demo/Documents/Projects/Bridge", pvsFile)
    End Function

    ' The user's clicks on a form of the integration once it shows.
    Private Sub UserClicks(ByVal pvsForm As String, ByVal ParamArray pvsButtons() As String)
        ' Declared as Nothing first so the lambda can name itself and remove itself later.
        Dim loHandler As EventHandler = Nothing
        ' Runs on every Application.Idle, which the message loop of a modal form raises while it
        ' waits. That lets the clicks land inside ShowSave, CheckIn or ShowDialog, which only
        ' return once the form closes.
        loHandler = Sub(s, e)
                        For Each loForm As Form In Application.OpenForms
                            If loForm.Name = pvsForm AndAlso loForm.Visible Then
                                ' Removed before clicking, so one UserClicks answers exactly one
                                ' showing of the form, and later idle events or later forms of the
                                ' same name are not clicked.
                                RemoveHandler Application.Idle, loHandler
                                For Each lsButton As String In pvsButtons
                                    ' Controls are searched through all nested containers. If no
                                    ' control has that name, indexing (0) throws, and a non-Button
                                    ' fails the cast. Buttons are pressed in the given order, e.g.
                                    ' cmdSelectProject before cmdOK.
                                    CType(loForm.Controls.Find(lsButton, True)(0), Button).PerformClick()
                                Next
                                ' Stops the scan of OpenForms right after the clicks, which may
                                ' have closed the form and so changed that collection.
                                Exit For
                            End If
                        Next
                    End Sub
        ' Must be registered before the call that shows the form, because that call blocks until
        ' the form closes.
        AddHandler Application.Idle, loHandler
    End Sub

    <Test>
    Public Sub DocumentManagement_Job()
        Dim loPw As PwCommonDialog = LoggedIn(mvsIds)
        Dim lsMessage As String = ""
        Assert.IsTrue(loPw.LoggedIn)

        Answer("open=Projects\Bridge\plan.txt")
        loPw.ShowOpen()
        Dim lsPlan As String = loPw.FileName
        ' plan.txt matches *.txt, the first filter group, so FilterIndex is 1.
        Assert.AreEqual({1, 1}, {loPw.Result, loPw.FilterIndex})
        ' The working folder name carries project id 2 from mvsIds, so the copy lands in dms2.
        Assert.AreEqual(Local("dms2/plan.txt"), lsPlan)
        Assert.AreEqual("pw:\\Demo\Documents\Projects\Bridge\plan.txt", loPw.ProjectWisePaths(0))
        Assert.IsTrue(loPw.IsFileCheckedOutInDocCollection(lsPlan))
        loPw.Filter = ""
        ' Same answer as before, but with an empty Filter no group can match and FilterIndex
        ' becomes 0.
        loPw.ShowOpen()
        Assert.AreEqual({1, 0}, {loPw.Result, loPw.FilterIndex}, "without a filter no group fits")
        loPw.Filter = "Text files|*.txt|All files|*.*"
        ' This edit of the checked-out copy is what the check-in further down must carry to the
        ' server.
        IO.File.AppendAllText(lsPlan, "Plan 2" & vbLf)

        Answer("select_project=Projects\Bridge")
        loPw.FileName = "report.txt"
        ' Queued before ShowSave, which shows frmPwSaveAs modally. cmdSelectProject consumes the
        ' select_project answer, then cmdOK confirms.
        UserClicks("frmPwSaveAs", "cmdSelectProject", "cmdOK")
        loPw.ShowSave()
        ' ProjectID 2 is the Bridge project chosen through the answer.
        Assert.AreEqual({1, 2}, {loPw.Result, loPw.ProjectID})
        Assert.AreEqual(Local("dms2/report.txt"), loPw.FileName)
        IO.File.WriteAllText(loPw.FileName, "Report")
        loPw.CreateOrCheckInFile(loPw.FileName, lsMessage)
        Assert.AreEqual("Report", IO.File.ReadAllText(Server("report.txt")))
        loPw.Filter = ""
        loPw.DefaultExt = "txt"
        ' No extension and no filter: the test expects DefaultExt to complete the name to
        ' summary.txt.
        loPw.FileName = "summary"
        UserClicks("frmPwSaveAs", "cmdOK")
        loPw.ShowSave()
        Assert.AreEqual({1, 0}, {loPw.Result, loPw.FilterIndex})
        Assert.AreEqual(Local("dms2/summary.txt"), loPw.FileName, "without a filter the default extension")
        loPw.Filter = "Text files|*.txt|All files|*.*"

        loPw.ShowSelectFolder()
        Assert.AreEqual(Local("dms2/"), loPw.FileName)

        Dim lsUrl As String = "pw:\\Demo\Documents\Projects\Bridge\notes.txt"
        ' lsUrl is passed by reference and comes back as the local copy's path.
        Assert.AreEqual(1, loPw.CopyOutUrl(lsUrl, lsMessage))
        Assert.AreEqual(Local("dms2/notes.txt"), lsUrl)
        ' A copied-out file is expected to carry the read-only attribute, unlike the checked-out
        ' plan.txt.
        Assert.AreEqual(FileAttributes.ReadOnly, IO.File.GetAttributes(lsUrl) And FileAttributes.ReadOnly)

        UserClicks("frmCheckIn", "cmdCheckIn")
        loPw.CheckIn()
        Assert.AreEqual("Plan 1" & vbLf & "Plan 2" & vbLf, IO.File.ReadAllText(Server("plan.txt")))
        Assert.IsFalse(loPw.IsFileCheckedOutInDocCollection(lsPlan))

        Assert.AreEqual(1, loPw.CheckOutFile(lsPlan, lsMessage), "a document checked in through the form can be checked out again")
        Assert.IsTrue(loPw.IsFileCheckedOutInDocCollection(lsPlan))
        Assert.AreEqual(1, loPw.AbortFile(lsPlan, lsMessage))
        Assert.IsFalse(loPw.IsFileCheckedOutInDocCollection(lsPlan))
        ' The index is put back into "|" form so that a user name field, as in
        ' "D|1|2|guid|plan.txt|user|machine|path|", can be searched for. After the abort, no such
        ' field may remain.
        StringAssert.DoesNotContain("|" & Environment.UserName & "|", IO.File.ReadAllText(Path.Combine(msStandIn, "Demo/.pwindex")).Replace(vbTab, "|"), "freed in the datasource")

        loPw.UnInitialize()
        Assert.IsFalse(loPw.LoggedIn)
        Assert.IsFalse(IO.File.Exists(lsUrl), "copies are removed at the end")
    End Sub

    <Test>
    Public Sub WorkingFolders_DmsAndSevenDigits()
        ' Ids chosen to show the two folder name forms: 42 gives "dms42", while 123456 gives
        ' "d0123456", a "d" and the id padded to seven digits.
        Dim loPw As PwCommonDialog = LoggedIn("P|42|{guid}|Projects", "P|123456|{guid}|Projects/Bridge")
        Answer("select_project=Projects")
        loPw.ShowSelectFolder()
        Assert.AreEqual(Local("dms42/"), loPw.FileName)
        Answer("select_project=Projects\Bridge")
        loPw.ShowSelectFolder()
        Assert.AreEqual(Local("d0123456/"), loPw.FileName)

        ' A new file in a project folder is created in the project the folder name gives.
        Dim lsMessage As String = "", lsNew As String = loPw.FileName & "new.txt"
        ' The file does not exist yet in the datasource. The test expects the project to come from
        ' the folder name d0123456, so the new document ends up under Projects\Bridge.
        loPw.CreateOrCheckOutFile(lsNew, lsMessage)
        IO.File.WriteAllText(lsNew, "New")
        loPw.CreateOrCheckInFile(lsNew, lsMessage)
        Assert.AreEqual("New", IO.File.ReadAllText(Server("new.txt")))
    End Sub

    <Test>
    Public Sub PwUrls()
        Dim loPw As PwCommonDialog = LoggedIn(mvsIds)
        ' The test expects the scheme to match regardless of case, to require "\\" after it, to
        ' reject leading whitespace, and to give False rather than throw on Nothing.
        Assert.IsTrue(loPw.IsProjectWiseUrl("PW:\\Demo\Documents\x.txt"))
        Assert.IsFalse(loPw.IsProjectWiseUrl("pw:/Demo"))
        Assert.IsFalse(loPw.IsProjectWiseUrl(" pw:\\Demo"))
        Assert.IsFalse(loPw.IsProjectWiseUrl(Nothing))
        Dim lsMessage As String = ""
        Dim lsUnknown As String = "pw:\\Demo\Documents\Projects\Bridge\none.txt"
        ' An unknown document still returns 1, but the URL is left unchanged rather than replaced
        ' by a local path.
        Assert.AreEqual(1, loPw.CopyOutUrl(lsUnknown, lsMessage))
        Assert.AreEqual("pw:\\Demo\Documents\Projects\Bridge\none.txt", lsUnknown, "an unknown document leaves the URL as given")
        Dim lsFolder As String = "pw:\\Demo\Documents\Projects\Bridge"
        Assert.AreEqual(-1, loPw.CopyOutUrl(lsFolder, lsMessage), "a URL without a document behind it")
        Assert.AreEqual("pw:\\Demo\Documents\Projects\Bridge", lsFolder)
        ' A directory occupying the place of the local copy makes writing the copy impossible.
        Directory.CreateDirectory(Path.Combine(msStandIn, "working/dms2/notes.txt"))
        Dim lsNotes As String = "pw:\\Demo\Documents\Projects\Bridge\notes.txt"
        Assert.AreEqual(58057, loPw.CopyOutUrl(lsNotes, lsMessage), "a local copy that cannot be written")
        Assert.AreEqual("pw:\\Demo\Documents\Projects\Bridge\notes.txt", lsNotes)
        ' Calling again returns the same code, so the failed copy was not recorded as copied out.
        Assert.AreEqual(58057, loPw.CopyOutUrl(lsNotes, lsMessage), "nor registered as copied out")
    End Sub

    <Test>
    Public Sub MultiSelectOpen_NulPackedNames()
        Dim loPw As PwCommonDialog = LoggedIn(mvsIds)
        loPw.Flags = Global.dalnoNex.Library.gINT_Constants.enFileFlags.cdlOFNAllowMultiselect
        Answer("open_many=Projects\Bridge\plan.txt;Projects\Bridge\notes.txt")
        loPw.ShowOpen()
        Assert.AreEqual(1, loPw.Result)
        ' Multi-select result in the packed form: the folder with its trailing backslash, then
        ' each name after a NUL character, in the order answered.
        Assert.AreEqual(Local("dms2/") & Chr(0) & "plan.txt" & Chr(0) & "notes.txt", loPw.FileName)
        Assert.AreEqual({"pw:\\Demo\Documents\Projects\Bridge\plan.txt", "pw:\\Demo\Documents\Projects\Bridge\notes.txt"}, loPw.ProjectWisePaths)
    End Sub

    <Test>
    Public Sub Documents_ZeroBasedIndexesOverTheOneBasedCollection()
        ' Works on the collection alone, with no datasource or login.
        Dim loDocs As New PwDocuments
        loDocs.Append(New PwDocument(PwDocument.PwDocumentActionEnum.CHECK_OUT, 2, 1, "C:\w\a.txt"))
        loDocs.Append(New PwDocument(PwDocument.PwDocumentActionEnum.COPY_OUT, 2, 2, "C:\w\b.txt"))
        Assert.AreEqual({"C:\w\a.txt", "C:\w\b.txt"}, {loDocs(0).Filename, loDocs(1).Filename})
        ' Filename lookup ignores case and gives -1 when nothing matches.
        Assert.AreEqual(1, loDocs.IndexByFilename("c:\W\B.TXT"))
        Assert.AreEqual(-1, loDocs.IndexByFilename("C:\w\c.txt"))
        Assert.AreEqual(2, loDocs("C:\w\b.txt").DocumentID)
        ' Only an Integer is taken as a position; the Long overload is expected to return Nothing.
        Assert.IsNull(loDocs(0L), "a Long is no index")
        Assert.IsTrue(loDocs.IsFileCheckedOut("C:\W\A.TXT"))
        Assert.IsFalse(loDocs.IsFileCheckedOut("C:\w\b.txt"), "a copy is not checked out")
        ' Same path in other case: the old entry is dropped and the new one is appended, so the
        ' count stays 2 and a.txt moves to index 1.
        loDocs.Append(New PwDocument(PwDocument.PwDocumentActionEnum.CHECKED_IN, 2, 1, "C:\W\A.txt"))
        Assert.AreEqual({2, 1}, {loDocs.Count, loDocs.IndexByFilename("C:\w\a.txt")}, "the same file again replaces the entry, at the end")
    End Sub

    <Test>
    Public Sub CheckedOutElsewhere_58016_58017AndAReadOnlyOpen()
        ' The document row names another user on this machine, which is the 58016 case. The row at
        ' loPw2 names this user on another machine, which is the 58017 case.
        Dim loPw As PwCommonDialog = LoggedIn("P|1|{guid}|Projects", "P|2|{guid}|Projects/Bridge", "D|1|2|{guid}|plan.txt|someone|" & Environment.MachineName & "|/x/plan.txt|")
        Dim lsMessage As String = ""
        Dim lsPlan As String = Local("dms2/plan.txt")
        Assert.AreEqual(58016, loPw.CheckOutFile(lsPlan, lsMessage))
        Assert.AreEqual("Document is already checked out by another user.", lsMessage)

        Answer("open=Projects\Bridge\plan.txt")
        loPw.ShowOpen()
        ' Though the checkout is refused, the open is expected to succeed with a read-only copy
        ' that is not listed as checked out.
        Assert.AreEqual(1, loPw.Result, "opened read-only instead")
        Assert.AreEqual(FileAttributes.ReadOnly, IO.File.GetAttributes(loPw.FileName) And FileAttributes.ReadOnly)
        Assert.IsFalse(loPw.IsFileCheckedOutInDocCollection(loPw.FileName))

        ' This second LoggedIn moves msStandIn and PWSTANDIN_DIR to a new folder, so Local below
        ' resolves there.
        Dim loPw2 As PwCommonDialog = LoggedIn("P|1|{guid}|Projects", "P|2|{guid}|Projects/Bridge", "D|1|2|{guid}|plan.txt|" & Environment.UserName & "|othernode|/x/plan.txt|")
        Assert.AreEqual(58017, loPw2.CheckOutFile(Local("dms2/plan.txt"), lsMessage))
        Assert.AreEqual("Document is already checked out on another machine.", lsMessage)
    End Sub

    <Test>
    Public Sub Login_CancelledLeavesDialogsClosed()
        ' StandIn without LoggedIn, so no login answer is written before this one.
        Dim loPw As PwCommonDialog = StandIn()
        Answer("login=cancel")
        loPw.ShowLogin()
        Assert.IsFalse(loPw.LoggedIn)
        Answer("open=Projects\Bridge\plan.txt")
        loPw.ShowOpen()
        ' With the login cancelled, ShowOpen is expected to give 2 and not use the open answer.
        Assert.AreEqual(2, loPw.Result)
    End Sub

    <Test>
    Public Sub DocumentLocation_NeedsAKnownSystem()
        Dim loPw As PwCommonDialog = LoggedIn(mvsIds)
        Answer("open=Projects\Bridge\plan.txt")
        loPw.ShowOpen()
        Assert.IsTrue(loPw.SetDocumentLocation3D(loPw.FileName, "WGS84", 52.37, 4.9, 1.5))
        Assert.IsFalse(loPw.SetDocumentLocation3D(loPw.FileName, "Mars 2000", 52.37, 4.9, 1.5))
        ' 52.37 has no exact binary form, and the test expects its full 17-digit round-trip text,
        ' tab-separated, in the index.
        StringAssert.Contains(vbTab & "52.369999999999997" & vbTab & "4.9000000000000004" & vbTab & "1.5", IO.File.ReadAllText(Path.Combine(msStandIn, "Demo/.pwindex")))
        Dim loCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes decimals with a comma; the Finally restores the culture even when the
        ' assertion fails.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("de-DE")
        Try
            Assert.IsTrue(loPw.SetDocumentLocation3D(loPw.FileName, "WGS84", 52.5, 13.25, 34.5), "a culture with a decimal comma")
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = loCulture
        End Try
        ' These values are exact in binary, so they appear in short form, with dots despite the
        ' German culture.
        StringAssert.Contains(vbTab & "52.5" & vbTab & "13.25" & vbTab & "34.5", IO.File.ReadAllText(Path.Combine(msStandIn, "Demo/.pwindex")))
    End Sub

    <Test>
    Public Sub GetDocumentFromUrl_RegistersACopy()
        ' Only the datasource and the "login=Demo" answer are needed; the separate PwIntegration
        ' reads them in LoginDialog.
        LoggedIn(mvsIds)
        Dim loPwi As New PwIntegration
        loPwi.LoginDialog()
        Dim lsFile As String = "", loDoc As PwDocument = Nothing
        ' lsFile and loDoc are filled by reference; lsFile is expected to hold the bare file name,
        ' not a path.
        Assert.AreEqual(1, loPwi.GetDocumentFromUrl("pw:\\Demo\Documents\Projects\Bridge\plan.txt", "", lsFile, loDoc))
        Assert.AreEqual({"plan.txt", "plan.txt"}, {lsFile, loPwi.Documents(0).Filename})
        Assert.AreEqual(PwDocument.PwDocumentActionEnum.COPY_OUT, loDoc.DocumentAction)
    End Sub

    <Test>
    Public Sub CheckInForm_AFailureIsNotHiddenByALaterSuccess()
        LoggedIn(mvsIds)
        Dim loPwi As New PwIntegration, lsMessage As String = ""
        loPwi.LoginDialog()
        Assert.AreEqual({1, 1}, {loPwi.CheckOutFile(Local("dms2/plan.txt"), lsMessage), loPwi.CheckOutFile(Local("dms2/notes.txt"), lsMessage)})
        ' Removing the local copy makes plan.txt's check-in fail while notes.txt can still go in.
        IO.File.Delete(Path.Combine(msStandIn, "working/dms2/plan.txt"))
        Dim loForm As New frmPwCheckIn With {.Documents = loPwi.Documents}
        UserClicks("frmCheckIn", "cmdCheckIn")
        loForm.ShowDialog()
        ' Result 2 records the earlier failure even though notes.txt, at index 1, was checked in
        ' after it.
        Assert.AreEqual({2, PwDocument.PwDocumentActionEnum.CHECKED_IN}, {loForm.Result, loPwi.Documents(1).DocumentAction}, "plan.txt stays out, notes.txt goes in")
    End Sub

    <Test>
    Public Sub CheckInDocumentDialog_ShowsOnlyTheGivenDocument()
        LoggedIn(mvsIds)
        Dim loPwi As New PwIntegration, lsMessage As String = ""
        loPwi.LoginDialog()
        Assert.AreEqual({1, 1}, {loPwi.CheckOutFile(Local("dms2/plan.txt"), lsMessage), loPwi.CheckOutFile(Local("dms2/notes.txt"), lsMessage)})
        UserClicks("frmCheckIn", "cmdCheckIn")
        ' Each call is given one document. The second call must leave Documents(0), checked in by
        ' the first, untouched.
        Assert.AreEqual(1050, loPwi.CheckInDocumentDialog(loPwi.Documents(0), ""))
        UserClicks("frmCheckIn", "cmdCheckIn")
        Assert.AreEqual(1050, loPwi.CheckInDocumentDialog(loPwi.Documents(1), ""))
        Assert.AreEqual(PwDocument.PwDocumentActionEnum.CHECKED_IN, loPwi.Documents(0).DocumentAction, "plan.txt is not checked in a second time")
    End Sub

    <Test>
    Public Sub CheckIn_FreeFromTheForm()
        LoggedIn(mvsIds)
        Dim loPwi As New PwIntegration, lsMessage As String = ""
        loPwi.LoginDialog()
        Assert.AreEqual(1, loPwi.CheckOutFile(Local("dms2/plan.txt"), lsMessage))
        UserClicks("frmCheckIn", "cmdFree")
        loPwi.CheckInAllDocuments()
        Assert.AreEqual(PwDocument.PwDocumentActionEnum.CHECKED_IN, loPwi.Documents(0).DocumentAction, "freed from the form")
    End Sub

    <Test>
    Public Sub InstalledWithoutTheClientKey()
        ' Deletes the whole client key tree but leaves the Uninstall entry. The Finally calls
        ' Registry again, because OneTimeSetUp does not run again for later tests.
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Bentley\Projectwise Explorer")
        Try
            ' Still expected to count as installed, with an empty install path once the PathName
            ' key is gone.
            Assert.AreEqual({True, ""}, {StandIn().IsProjectWiseInstalled, New PwIntegration().PwInstallPath})
        Finally
            Registry()
        End Try
    End Sub

End Class
