Imports System.IO
Imports System.Windows.Forms
Imports dalnoNex.Library
Imports dalnoNex.Library.KML
Imports dalnoNex.Library.LandXML
Imports dalnoNex.Xml.KML
Imports Bentley.ProjectWise.Integration
Imports LibFile = dalnoNex.Library.File

' Does a host program's part for part 005:
'   helpers  <folder>                       CAx0, MFile, CTextFile, CFileVersion, CFilePermissions, cGUID, CDPI, CColorsSet, UniqueFileName
'   kml      <out.kml> <out2.kml>           CKML and KmlDocument
'   landxml  <file.xml> <surface out.txt>   CLandXML
'   ad       [property ...]                 CActiveDirectory / MActiveDirectory
'   pw-setup <stand-in folder>              writes the registry keys an installed client leaves, and a datasource "Demo"
'   pw       <stand-in folder>              PwCommonDialog on the stand-in (run under xvfb-run)
Module Program

    ''' <summary>
    ''' Picks one routine by the first argument; a command that matches no Case still returns 0,
    ''' while a missing argument (none at all, or "kml" with one file) throws
    ''' IndexOutOfRangeException, which the Catch turns into a printed message and exit code 1.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        Try
            Select Case args(0)
                Case "helpers" : Helpers(args(1))
                Case "kml" : Kml(args(1), args(2))
                Case "landxml" : LandXml(args(1), args(2))
                Case "ad" : ActiveDirectory(args.Skip(1).ToArray)
                Case "pw-setup" : PwSetup(args(1))
                Case "pw" : Pw(args(1))
            End Select
            Return 0
        Catch ex As Exception
            ' Only the message is printed, not the stack trace, so exit code 1 is the caller's
            ' signal that a step failed.
            Console.WriteLine("Error: " & ex.Message)
            Return 1
        End Try
    End Function

    Sub Helpers(ByVal pvsFolder As String)
        Console.WriteLine("AddBracketsFnS(""Tbl.Depth"") = " & CAx0.AddBracketsFnS("Tbl.Depth"))
        Console.WriteLine("AddBracketsToListFnS(""A,B"") = " & CAx0.AddBracketsToListFnS("A,B"))
        ' The list holds an empty field between its two commas; the loop ends only once
        ' ParseStringFnS has moved liCursor to zero or below through its first argument.
        Dim liCursor As Integer = 1, lsList As String = "a,,bc"
        Do
            Console.WriteLine("ParseStringFnS token: """ & CAx0.ParseStringFnS(liCursor, lsList) & """")
        Loop While liCursor > 0
        ' bh.csv is reused below: it is read back, given permissions and queried for attributes.
        Dim lsFile As String = Path.Combine(pvsFolder, "bh.csv")
        Dim loText As New TextFile.CTextFile(lsFile)
        loText.tw.NewLine = vbCrLf      ' line ends as on Windows, which FileToStringV splits on
        ' A header and one data row with a quoted ID, so lsLines(1) handed to CsvToArray2 is the
        ' data row.
        loText.Write("PointID,Depth")
        loText.Write("""BH1"",12.5")
        loText.Close()
        Dim lsLines() As String = LibFile.MFile.FileToStringV(lsFile)
        Console.WriteLine("FileToStringV: " & lsLines.Length & " entries; CsvToArray2 of line 2: " & String.Join(" | ", LibFile.MFile.CsvToArray2(lsLines(1))))
        ' Starts empty and is printed after the call, so the output shows what FileNameExtractFnS
        ' puts in its second argument.
        Dim lsPath As String = ""
        Console.WriteLine("FileNameExtractFnS: " & CAx0.FileNameExtractFnS("C:\data\bh1.csv", lsPath) & " in " & lsPath & "; extension " & CAx0.ExtractExtension("C:\data\bh1.csv"))
        Dim lsWinFile As String = lsFile.Replace("/", "\")     ' the rules take Windows paths
        Console.WriteLine("FileNameValidFnB: " & lsWinFile & " " & CAx0.FileNameValidFnB(lsWinFile) & ", ""a*b.csv"" " & CAx0.FileNameValidFnB("a*b.csv"))
        ' Filled by FileVersionCOM through its output arguments, read from the assembly file that
        ' holds CAx0.
        Dim liMajor, liMinor, liBuild, liPrivate As Short
        Dim loVersion As New LibFile.CFileVersion
        loVersion.FileVersionCOM(GetType(CAx0).Assembly.Location, liMajor, liMinor, liBuild, liPrivate)
        Console.WriteLine("File version of App.dll: " & liMajor & "." & liMinor & "." & liBuild & "." & liPrivate)
        ' Visual Basic cannot start a statement with New, so Call lets the method run on a new
        ' object without a variable.
        Call New LibFile.CFilePermissions().SetPermissionsEveryoneFullControl(lsFile)
        Console.WriteLine("Attributes of bh.csv: " & LibFile.MFile.FileAttributes(lsFile).ToString)
        Console.WriteLine("cGUID: " & UUID.cGUID.GetGUID)
        ' The MulDiv arguments work out to 100 × 144 ÷ 96 = 150.
        Console.WriteLine("CDPI ScaleX(100) = " & New Net.CDPI().ScaleX(100) & ", MulDiv(100, 144, 96) = " & Net.CNET.MulDiv(100, 144, 96))
        Dim loColors As New CColorsSet
        ' ToArgb puts alpha in the top byte, so Hex of an opaque colour gives eight digits
        ' starting with FF.
        Console.WriteLine("Colours: dark " & Hex(loColors.Dark.ToArgb) & ", medium " & Hex(loColors.Medium.ToArgb) & ", light " & Hex(loColors.Light.ToArgb))
        Console.WriteLine("UniqueFileName: " & belleLia_Rules.UniqueFileName(pvsFolder, "bh", "csv"))
    End Sub

    ''' <summary>
    ''' The same boreholes are written twice, through CKML and through KmlDocument. CKML calls are
    ''' made in document order, FolderStart and FolderEnd bracketing the placemarks inside them.
    ''' </summary>
    Sub Kml(ByVal pvsFile As String, ByVal pvsFile2 As String)
        Dim loKml As New CKML(pvsFile, "Boreholes")
        ' CKML takes longitude before latitude (4.9, 52.37), while KmlDocument.AddPoint and
        ' CLatLongElev take latitude first (52.3701, 4.9001) for the same place.
        loKml.LookAtAdd(4.9, 52.37, 0, 1500, 45, 0)
        loKml.StyleUrlAdd("#boreholes")
        loKml.FolderStart("Site A")
        loKml.PlacemarkAdd("BH1", 4.9001, 52.3701, 1.5, "Borehole 1")
        loKml.PlacemarkAdd("BH2", 4.9012, 52.3706, 2.0, "Borehole 2")
        loKml.PointAdd(4.9005, 52.3703)
        loKml.FolderEnd()
        ' Report reads the file back from disk, so the writer is closed first.
        loKml.Close()
        Report(pvsFile)

        Dim loDoc As New KmlDocument
        loDoc.Start(pvsFile2, "Site")
        loDoc.AddFolder("Boreholes", "Site")
        ' Colours are passed as integers; BH2 below leaves the elevation empty and omits the
        ' trailing arguments so their defaults apply.
        loDoc.AddPoint(52.3701, 4.9001, 1.5, "BH1", &HFF00, "Borehole 1", "bh.png", &HFF)
        loDoc.AddPoint(52.3706, 4.9012, , "BH2")
        loDoc.AddFolder("Sections", "Site")
        Dim loPoints() As CLatLongElev = {New CLatLongElev(52.3701, 4.9001), New CLatLongElev(52.3706, 4.9012, 2.0)}
        ' Both folders name "Site", the document name given to Start, as their parent.
        loDoc.AddLine("Section A-A", "Through BH1 and BH2", &HFF, 3, loPoints)
        loDoc.AddGroundOverlay("Plan", "Site plan", "plan.png", 52.372, 52.369, 4.903, 4.899)
        ' Each screen position is a value followed by its units, here "fraction" for all four.
        loDoc.AddScreenOverlay("Legend", "", "legend.png", 0, "fraction", 1, "fraction", 0.02, "fraction", 0.98, "fraction")
        ' Last call before Report, which loads the file from disk.
        loDoc.ToKml()
        Report(pvsFile2)
    End Sub

    Private Sub Report(ByVal pvsFile As String)
        Dim loXml = XDocument.Load(pvsFile)
        ' Counts elements by local name, ignoring namespaces; GroupBy keeps first-appearance
        ' order, so the two placemarks print as "Placemark 2".
        Dim lsNames = loXml.Descendants.GroupBy(Function(e) e.Name.LocalName).Select(Function(g) g.Key & " " & g.Count)
        Console.WriteLine(pvsFile & ": " & String.Join(", ", lsNames))
    End Sub

    ''' <summary>
    ''' The first alignment and the first surface are used throughout, so the file needs at least
    ''' one of each.
    ''' </summary>
    Sub LandXml(ByVal pvsFile As String, ByVal pvsSurfaceOut As String)
        Dim loLandXml As New CLandXML
        ' Left empty here; ListAlignments fills the arrays and liCount through its arguments.
        Dim lsNames() As String = Nothing, lsDescriptions() As String = Nothing, liCount As Short
        loLandXml.ListAlignments(pvsFile, lsNames, lsDescriptions, liCount)
        Console.WriteLine("Alignments: " & liCount & " " & String.Join(", ", lsNames))
        Dim loPolyline = loLandXml.GetAlignmentPolyline(pvsFile, lsNames(0))
        Console.WriteLine("Alignment " & lsNames(0) & " as a polyline: " & loPolyline.PointList3D.Items.Count & " points")
        Console.WriteLine("Alignment " & lsNames(0) & " as polylines: " & loLandXml.GetAlignmentAsPolylines(pvsFile, lsNames(0)).Length & " (one per profile)")
        Dim lsSurfaces() As String = Nothing, lsTypes() As String = Nothing
        ' liCount is reused, now holding the surface count.
        loLandXml.ListSurfaces(pvsFile, lsSurfaces, lsTypes, liCount)
        Console.WriteLine("TIN surfaces: " & liCount & " " & String.Join(", ", lsSurfaces))
        Dim loPoints As dalnoNex.Xml.gIGL.GPoint3Ds = Nothing, loFaces As dalnoNex.Xml.gIGL.GFaces = Nothing
        ' GetSurfaceV fills point and face collections in memory; GetSurface below writes the same
        ' surface to a text file, whose line count is then printed.
        loLandXml.GetSurfaceV(pvsFile, lsSurfaces(0), loPoints, loFaces)
        Console.WriteLine("Surface " & lsSurfaces(0) & ": " & loPoints.Items.Count & " points, " & loFaces.Items.Count & " faces")
        loLandXml.GetSurface(pvsFile, pvsSurfaceOut, lsSurfaces(0))
        Console.WriteLine("Surface written to " & pvsSurfaceOut & ": " & IO.File.ReadAllLines(pvsSurfaceOut).Length & " lines")
        Dim loMap = loLandXml.GetSiteMap(pvsFile)
        Console.WriteLine("Site map: boundaries " & loMap.Boundaries.Items.Count & ", breaklines " & loMap.Breaklines.Items.Count & ", contours " & loMap.Contours.Items.Count & ", data points " & loMap.DataPoints.Items.Count & ", CG points " & loMap.CGPoints.Items.Count)
    End Sub

    Sub ActiveDirectory(ByVal pvsProperties() As String)
        Dim loAD As New AD.CActiveDirectory
        Console.WriteLine("MyDomainName: " & AD.MActiveDirectory.MyDomainName)
        ' The four fixed property names come first, followed by any names given on the command
        ' line.
        For Each lsProperty As String In {"user", "computer", "domain", "department"}.Concat(pvsProperties)
            Console.WriteLine("UserProperty(" & lsProperty & "): " & loAD.UserProperty(lsProperty))
        Next
        Console.WriteLine("MyDepartment: " & AD.MActiveDirectory.MyDepartment)
        ' ToArray turns the collection into the array String.Join is given.
        Console.WriteLine("ComputerNames: " & String.Join(", ", AD.MActiveDirectory.ComputerNames.ToArray))
    End Sub

    ' ---------------------------------------------------------------------------------------------
    ' Document management: the setup an installed client leaves, then the host's calls.

    Sub PwSetup(ByVal pvsStandIn As String)
        ' A full path so the output does not depend on the current directory.
        Dim lsStandIn As String = Path.GetFullPath(pvsStandIn)
        ' CreateSubKey opens an existing key or creates it, so a second run overwrites the same
        ' values; writing under LocalMachine needs write access there.
        Using loKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\ProjectWise Explorer")
            loKey.SetValue("DisplayName", "ProjectWise Explorer")
        End Using
        Using loKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Bentley\Projectwise Explorer\StandIn")
            ' Five levels above the program's base directory, then stubs/ProjectWise, with slashes
            ' turned to backslashes and a trailing backslash added.
            loKey.SetValue("PathName", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/ProjectWise")).Replace("/", "\") & "\")
        End Using
        ' "Demo" is the datasource that Pw logs into with login=Demo and names in its pw:\\Demo
        ' URL.
        Dim lsProject As String = Path.Combine(lsStandIn, "Demo", "Documents", "Projects", "Bridge")
        Directory.CreateDirectory(lsProject)
        IO.File.WriteAllText(Path.Combine(lsProject, "plan.txt"), "Plan, revision 1" & vbLf)
        IO.File.WriteAllText(Path.Combine(lsProject, "notes.txt"), "Site notes" & vbLf)
        ' One tab-separated line of three fields, the last listing txt and csv separated by a
        ' semicolon.
        IO.File.WriteAllText(Path.Combine(lsStandIn, "Demo", "applications.txt"), "1" & vbTab & "Text" & vbTab & "txt;csv" & vbLf)
        IO.File.WriteAllText(Path.Combine(lsStandIn, "Demo", "srs.txt"), "WGS84" & vbLf)
        Console.WriteLine("Registry keys written; datasource Demo in " & lsStandIn)
    End Sub

    ''' <summary>
    ''' Set by Pw before any call to Answer, which writes its file into this folder.
    ''' </summary>
    Private msStandIn As String

    ' The user's pick in the stand-in's dialogs.
    Private Sub Answer(ByVal ParamArray pvsLines() As String)
        ' The file is overwritten on each call, so it must be written just before the Show call it
        ' answers.
        IO.File.WriteAllLines(Path.Combine(msStandIn, "answers.txt"), pvsLines)
    End Sub

    ' The user's clicks on a form of the integration once it shows.
    Private Sub UserClicks(ByVal pvsForm As String, ByVal ParamArray pvsButtons() As String)
        ' Declared before the lambda is assigned so that the lambda can name itself in
        ' RemoveHandler.
        Dim loHandler As EventHandler = Nothing
        ' Runs on each idle cycle of the message loop; it must be registered before the Show call,
        ' because that call blocks while the form is open.
        loHandler = Sub(s, e)
                        For Each loForm As Form In Application.OpenForms
                            If loForm.Name = pvsForm AndAlso loForm.Visible Then
                                ' Removed before the clicks, so the handler acts at most once even
                                ' when later idle cycles still find the form.
                                RemoveHandler Application.Idle, loHandler
                                For Each lsButton As String In pvsButtons
                                    ' Find with True searches nested containers; index 0 throws if
                                    ' no control has that name, and CType throws if it is not a
                                    ' Button.
                                    CType(loForm.Controls.Find(lsButton, True)(0), Button).PerformClick()
                                Next
                                Exit For
                            End If
                        Next
                    End Sub
        AddHandler Application.Idle, loHandler
    End Sub

    ''' <summary>
    ''' Each dialog call is preceded by Answer and, where a form must be clicked, by UserClicks; the
    ''' steps run in order, since later ones use the file checked out by ShowOpen.
    ''' </summary>
    Sub Pw(ByVal pvsStandIn As String)
        msStandIn = Path.GetFullPath(pvsStandIn)
        ' Set before PwCommonDialog is created.
        Environment.SetEnvironmentVariable("PWSTANDIN_DIR", msStandIn)
        Dim lsMessage As String = ""
        Dim loPw As New PwCommonDialog
        loPw.Filter = "Text files|*.txt|All files|*.*"
        Console.WriteLine("Installed: " & loPw.IsProjectWiseInstalled & ", integration enabled: " & loPw.IntegrationEnabled)

        Answer("login=Demo")
        loPw.ShowLogin()
        Console.WriteLine("Logged in: " & loPw.LoggedIn)

        Answer("open=Projects\Bridge\plan.txt")
        loPw.ShowOpen()
        ' Kept for the later check-in, check-out and abort steps.
        Dim lsPlan As String = loPw.FileName
        Console.WriteLine("Open: result " & loPw.Result & ", " & lsPlan & " (" & loPw.ProjectWisePaths(0) & "), checked out: " & loPw.IsFileCheckedOutInDocCollection(lsPlan))
        ' The local copy now ends with revision 2, so after CheckIn the printed server copy reads
        ' "Plan, revision 1 / Plan, revision 2 / ".
        IO.File.AppendAllText(lsPlan, "Plan, revision 2" & vbLf)

        Answer("select_project=Projects\Bridge")
        ' Set before ShowSave as the name the Save As dialog starts with.
        loPw.FileName = "report.txt"
        UserClicks("frmPwSaveAs", "cmdSelectProject", "cmdOK")
        loPw.ShowSave()
        Dim lsReport As String = loPw.FileName
        Console.WriteLine("Save as: result " & loPw.Result & ", " & lsReport & " in project " & loPw.ProjectID)
        IO.File.WriteAllText(lsReport, "Report" & vbLf)
        loPw.CreateOrCheckInFile(lsReport, lsMessage)
        Console.WriteLine("Created in the datasource: " & IO.File.Exists(Path.Combine(msStandIn, "Demo/Documents/Projects/Bridge/report.txt")))

        loPw.ShowSelectFolder()
        Console.WriteLine("Select folder: result " & loPw.Result & ", " & loPw.FileName)

        Dim lsUrl As String = "pw:\\Demo\Documents\Projects\Bridge\notes.txt"
        ' lsUrl is then used as a local file path, so the output shows what CopyOutUrl leaves in
        ' it.
        loPw.CopyOutUrl(lsUrl, lsMessage)
        Console.WriteLine("Copy out: result " & loPw.Result & ", " & lsUrl & ", read-only: " & ((IO.File.GetAttributes(lsUrl) And FileAttributes.ReadOnly) <> 0))

        UserClicks("frmCheckIn", "cmdCheckIn")
        loPw.CheckIn()
        Console.WriteLine("Check in: server copy now """ & IO.File.ReadAllText(Path.Combine(msStandIn, "Demo/Documents/Projects/Bridge/plan.txt")).Replace(vbLf, " / ") & """, local copy left: " & IO.File.Exists(lsPlan))

        ' Concatenation is evaluated left to right, so CheckOutFile runs before
        ' IsFileCheckedOutInDocCollection reports the new state; the next line does the same with
        ' AbortFile.
        Console.WriteLine("Check out again: " & loPw.CheckOutFile(lsPlan, lsMessage) & ", checked out: " & loPw.IsFileCheckedOutInDocCollection(lsPlan))
        Console.WriteLine("Free: " & loPw.AbortFile(lsPlan, lsMessage) & ", checked out: " & loPw.IsFileCheckedOutInDocCollection(lsPlan))

        loPw.UnInitialize()
        Console.WriteLine("Uninitialized; logged in: " & loPw.LoggedIn)
        Console.WriteLine("Datasource index:")
        ' Each tab-separated line is printed with its tabs shown as " | ".
        For Each lsLine As String In IO.File.ReadAllLines(Path.Combine(msStandIn, "Demo/.pwindex"))
            Console.WriteLine("  " & lsLine.Replace(vbTab, " | "))
        Next
    End Sub

End Module
