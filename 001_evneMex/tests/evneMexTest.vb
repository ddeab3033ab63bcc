Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports NUnit.Framework
Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

''' <summary>
''' Each test gets its own evneMex and working folder from NewEvneMex, and TearDown removes that
''' folder. Conversions are checked against ProjNET or fixed numbers. The dialog tests drive real
''' windows through xdotool and a WinForms timer.
''' </summary>
<TestFixture>
Public Class evneMexTest
    ''' <summary>
    ''' Must equal the DialogTitle given in NewEvneMex, because PressInPicker finds the picker
    ''' window by this exact name.
    ''' </summary>
    Private Const PickerTitle As String = "Select a coordinate system"
    ''' <summary>
    ''' Metres in one US survey foot, the same factor as the UNIT of the California WKT below. Feet
    ''' results are checked by dividing metre results by it.
    ''' </summary>
    Private Const UsFoot As Double = 0.3048006096012192
    ''' <summary>
    ''' Working folder of the latest NewEvneMex call, which RemoveWorkFolder deletes after each
    ''' test.
    ''' </summary>
    Private msWork As String

    ' Sets the class up as the host does: bin folder (with GeoCoord.exe and the data), working, favourites and
    ' custom coordinate folders, then the data folder.
    Private Function NewEvneMex() As evneMex
        ' Ends with a separator, like the host's base directory, so that file names joined on by
        ' plain concatenation fall inside the test folder.
        Dim bin As String = TestContext.CurrentContext.TestDirectory & Path.DirectorySeparatorChar
        ' A GUID-named folder per call keeps one test's favourites and custom libraries away from
        ' another's.
        msWork = Path.Combine(Path.GetTempPath(), "evneMexTest" & Guid.NewGuid().ToString("N"))
        ' Creating the custom subfolder also creates msWork. The custom-library test writes into
        ' it before it makes the class reload.
        Directory.CreateDirectory(Path.Combine(msWork, "custom"))
        Dim geo As New evneMex
        geo.DialogTitle = PickerTitle
        geo.DialogBackground = &HF0F0F0
        geo.BinFolderPath = bin
        geo.WorkingFolderPath = msWork
        geo.FavoritesFilePath = Path.Combine(msWork, "favorites.xml")
        geo.CustomCoordinateFolderPath = Path.Combine(msWork, "custom") & Path.DirectorySeparatorChar
        ' Assigned after the custom folder: as the custom-library test shows, this setter also
        ' reads that folder and throws when it is missing.
        geo.CoordinateDataPath = Path.Combine(bin, "Data")
        Return geo
    End Function

    <TearDown>
    Public Sub RemoveWorkFolder()
        ' Recursive delete takes favourites.xml and any custom library with it. The null check
        ' covers tests that never call NewEvneMex, such as the UTM zone cases.
        If msWork IsNot Nothing AndAlso Directory.Exists(msWork) Then Directory.Delete(msWork, True)
    End Sub

    ' What ProjNET itself gives for a WGS84 longitude/latitude in a coordinate system of the given WKT.
    Private Shared Function ProjNetFromWgs84(ByVal wkt As String, ByVal lon As Double, ByVal lat As Double) As Double()
        ' Reference value computed apart from evneMex: parse the WKT, then transform from
        ' ProjNET's WGS84 geographic system.
        Dim target = New CoordinateSystemFactory().CreateFromWkt(wkt)
        Dim transformation = New CoordinateTransformationFactory().CreateFromCoordinateSystems(GeographicCoordinateSystem.WGS84, target)
        ' Longitude goes first, so result(0) is the easting and result(1) the northing.
        Return transformation.MathTransform.Transform(New Double() {lon, lat})
    End Function

    ' A user at the picker: waits for its window and presses the key there.
    Private Shared Function PressInPicker(ByVal key As String) As Thread
        ' Runs on its own thread because the picker is modal and holds the test thread until a key
        ' closes it.
        Dim t As New Thread(Sub()
                                ' --sync makes xdotool wait until a visible window with the picker
                                ' title exists. The first line it prints is that window's id.
                                Dim search = Process.Start(New ProcessStartInfo("xdotool", "search --onlyvisible --sync --name """ & PickerTitle & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                                Dim window As String = search.StandardOutput.ReadLine()
                                search.WaitForExit()
                                ' Pauses so the picker has time to take input after it first
                                ' appears.
                                Thread.Sleep(1000)
                                ' The key goes to that window only. Return accepts the current
                                ' selection and Escape cancels, as the prompt test expects.
                                Process.Start("xdotool", "key --window " & window & " " & key).WaitForExit()
                            End Sub)
        ' Background, so a thread still waiting on xdotool does not keep the test process running.
        t.IsBackground = True
        t.Start()
        Return t
    End Function

    ' Runs the action on the open form once the modal dialog shows it, then closes the form.
    Private Shared Sub WhenShown(Of T As Form)(ByVal action As Action(Of T))
        ' A WinForms timer ticks on the message loop that the modal dialog keeps pumping. The
        ' action therefore runs on the form's own thread once the dialog is up.
        Dim timer As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   ' Stopped first, so the action runs only once even if it takes
                                   ' longer than the 300 ms interval.
                                   timer.Stop()
                                   ' Single throws unless exactly one form of type T is open,
                                   ' which fails the test instead of acting on some other window.
                                   Dim f As T = Application.OpenForms.OfType(Of T)().Single()
                                   Try
                                       action(f)
                                   Finally
                                       ' Closing in Finally ends the modal call even when the
                                       ' action throws, so the test fails instead of hanging until
                                       ' its timeout.
                                       f.Close()
                                   End Try
                               End Sub
        timer.Start()
    End Sub

    <Test>
    Public Sub ConvertsWgs84PointToUtmAndBack()
        Dim geo = NewEvneMex()
        geo.SourceCoordinateSystem = "LL84"
        geo.DestinationCoordinateSystem = "UTM84-31N"
        Dim x As Double = 3.5, y As Double = 51.25, z As Double = 0
        Assert.IsTrue(geo.ConvertCoordinateSucceededFnB(x, y, z))
        ' Reference comes from ProjNET's own WGS84 UTM zone 31 north definition. x and y must
        ' agree to within a millimetre.
        Dim expected = ProjNetFromWgs84(ProjectedCoordinateSystem.WGS84_UTM(31, True).WKT, 3.5, 51.25)
        Assert.AreEqual(expected(0), x, 0.001)
        Assert.AreEqual(expected(1), y, 0.001)

        ' Converts the UTM result held in x and y back in place. The round trip must restore the
        ' degrees to 1e-9.
        geo.SourceCoordinateSystem = "UTM84-31N"
        geo.DestinationCoordinateSystem = "LL84"
        Assert.IsTrue(geo.ConvertCoordinateSucceededFnB(x, y, z))
        Assert.AreEqual(3.5, x, 0.000000001)
        Assert.AreEqual(51.25, y, 0.000000001)
    End Sub

    <Test>
    Public Sub StatePlanePointInUsFeetAgreesWithProjNet()
        Dim geo = NewEvneMex()
        geo.SourceCoordinateSystem = "LL84"
        geo.DestinationCoordinateSystem = "CA83-IIIF"
        ' A newly set destination reports metres even for a feet system, so the test switches to
        ' feet explicitly.
        Assert.AreEqual(evneMex.enProjectUnits.Meters, geo.DestinationUnits)
        geo.DestinationUnits = evneMex.enProjectUnits.Feet
        Dim x As Double = -121.5, y As Double = 37.75, z As Double = 0
        Assert.IsTrue(geo.ConvertCoordinateSucceededFnB(x, y, z))
        ' California zone III, NAD83, US survey feet, written out here as ProjNET takes it
        Dim expected = ProjNetFromWgs84("PROJCS[""CA III ftUS"",GEOGCS[""NAD83"",DATUM[""NAD83"",SPHEROID[""GRS 1980"",6378137,298.257222101],TOWGS84[0,0,0,0,0,0,0]]," &
            "PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]],PROJECTION[""Lambert_Conformal_Conic_2SP""],PARAMETER[""standard_parallel_1"",38.43333333333333]," &
            "PARAMETER[""standard_parallel_2"",37.06666666666667],PARAMETER[""latitude_of_origin"",36.5],PARAMETER[""central_meridian"",-120.5]," &
            "PARAMETER[""false_easting"",6561666.667],PARAMETER[""false_northing"",1640416.667],UNIT[""US survey foot"",0.3048006096012192]]", -121.5, 37.75)
        ' The tolerance of 0.01 is in US survey feet, the unit of the reference WKT.
        Assert.AreEqual(expected(0), x, 0.01)
        Assert.AreEqual(expected(1), y, 0.01)
    End Sub

    <Test>
    Public Sub ElevationOfAUsFootSystemIsConvertedLikeXAndY()
        Dim geo = NewEvneMex()
        geo.SourceCoordinateSystem = "CA83-IIIF"
        geo.DestinationCoordinateSystem = "CA83-III"
        geo.SourceUnits = evneMex.enProjectUnits.Feet
        ' z is 100 m given in US feet: 100 / 0.3048006096012192 ≈ 328.0833. Converting to the
        ' metre system must give back 100, so elevation is scaled by the source unit just like x
        ' and y.
        Dim x As Double = 6272553.479, y As Double = 2097098.608, z As Double = 100 / UsFoot
        Assert.IsTrue(geo.ConvertCoordinateSucceededFnB(x, y, z))
        Assert.AreEqual(100.0, z, 0.001)
    End Sub

    <Test>
    Public Sub FeetAreUsSurveyFeetOnBothSides()
        Dim geo = NewEvneMex()
        geo.SourceCoordinateSystem = "LL84"
        geo.DestinationCoordinateSystem = "UTM84-31N"
        Dim xm As Double = 3.5, ym As Double = 51.25, zm As Double = 0
        ' The metre result is kept as a baseline; the same point is then converted with feet as
        ' the destination unit.
        geo.ConvertCoordinateSucceededFnB(xm, ym, zm)
        geo.DestinationUnits = evneMex.enProjectUnits.Feet
        Dim xf As Double = 3.5, yf As Double = 51.25, zf As Double = 0
        geo.ConvertCoordinateSucceededFnB(xf, yf, zf)
        ' Feet results equal metre results divided by the US survey foot factor. At about 1.6
        ' million feet, international feet would miss the 1e-6 tolerance by several feet.
        Assert.AreEqual(xm / UsFoot, xf, 0.000001)
        Assert.AreEqual(ym / UsFoot, yf, 0.000001)

        ' Feet typed into a metre system come back in degrees at the same place.
        geo.SourceCoordinateSystem = "UTM84-31N"
        geo.DestinationCoordinateSystem = "LL84"
        ' xf and yf still hold the feet output from above, so reading them as feet in zone 31N
        ' must land back on the starting degrees.
        geo.SourceUnits = evneMex.enProjectUnits.Feet
        geo.ConvertCoordinateSucceededFnB(xf, yf, zf)
        Assert.AreEqual(3.5, xf, 0.000000001)
        Assert.AreEqual(51.25, yf, 0.000000001)
    End Sub

    <Test>
    Public Sub ReportsUnitFacts()
        Dim geo = NewEvneMex()
        Dim abbreviation As String = "", singleName As String = "", factor As Double, epsg As Integer
        Dim baseType As evneMex.enBaseType, system As evneMex.enSystemType
        ' Returns the unit name and fills the ByRef arguments: abbreviation, base unit, factor to
        ' that base, the unit code in epsg, and the system of measure.
        Assert.AreEqual("US Survey Feet", geo.GetSystemUnitsFnS("CA83-IIIF", abbreviation, baseType, factor, epsg, singleName, "", system))
        Assert.AreEqual("ft", abbreviation)
        Assert.AreEqual(evneMex.enBaseType.Meter, baseType)
        Assert.AreEqual(UsFoot, factor)
        Assert.AreEqual(9003, epsg)
        Assert.AreEqual(evneMex.enSystemType.English, system)
        ' An empty key gives an empty name rather than an exception.
        Assert.AreEqual("", geo.GetSystemUnitsFnS("", abbreviation, baseType, factor, epsg, singleName, "", system))
        Assert.AreEqual(evneMex.enBaseType.Degree, geo.GetSystemUnitBaseUnitFnI("LL84"))
        ' An unknown key gives the Unknown base type and a zero factor instead of throwing.
        Assert.AreEqual(evneMex.enBaseType.Unknown, geo.GetSystemUnitBaseUnitFnI("NO-SUCH-SYSTEM"))
        Assert.AreEqual(0.0, geo.GetSystemUnitBaseConversionFactorFnD("NO-SUCH-SYSTEM"))
    End Sub

    <Test>
    Public Sub UnsetSystemGivesFalseAndLeavesThePoint()
        Dim geo = NewEvneMex()
        geo.SourceCoordinateSystem = "LL84"
        ' A blank key is read back as empty. Conversion then returns False and leaves x as it was.
        geo.DestinationCoordinateSystem = " "
        Dim x As Double = 3, y As Double = 51, z As Double = 0
        Assert.IsFalse(geo.ConvertCoordinateSucceededFnB(x, y, z))
        Assert.AreEqual(3.0, x)
        Assert.AreEqual("", geo.DestinationCoordinateSystem)
    End Sub

    <Test>
    Public Sub ListsProjectedSystemsThatHoldAPoint()
        Dim geo = NewEvneMex()
        ' The result is one string: entries are split by '|', and each entry's key and description
        ' by '^'.
        Dim found = geo.ProjectedSystemsThatContainWGS84LongLatFnS(3, 51).Split("|"c)
        CollectionAssert.Contains(found, "UTM84-31N^UTM, WGS84 datum, zone 31 North, meter; central meridian 3E")
        CollectionAssert.DoesNotContain(found.Select(Function(s) s.Split("^"c)(0)), "UTM84-32N")
    End Sub

    <Test>
    Public Sub RangeBoundsAreInclusiveAndOnlyMeterBasedSystemsAreListed()
        Dim geo = NewEvneMex()
        ' Longitude 6 is the border of zones 31 and 32, and latitude 0 is the equator. All four
        ' zones therefore hold the point, which shows that both range bounds are inclusive.
        Dim keys = geo.ProjectedSystemsThatContainWGS84LongLatFnS(6, 0).Split("|"c).Select(Function(s) s.Split("^"c)(0))
        CollectionAssert.AreEquivalent({"UTM84-31N", "UTM84-32N", "UTM84-31S", "UTM84-32S"}, keys)
        ' LL83 and LL84 hold the point but count in degrees; the feet system's base unit is the metre.
        keys = geo.ProjectedSystemsThatContainWGS84LongLatFnS(-121.5, 37.75).Split("|"c).Select(Function(s) s.Split("^"c)(0))
        ' UTM zone 10 covers longitudes -126 to -120, so -121.5 lies inside it.
        CollectionAssert.AreEquivalent({"UTM84-10N", "CA83-III", "CA83-IIIF"}, keys)
    End Sub

    <Test>
    Public Sub UserLibraryInTheCustomFolderIsLoaded()
        Dim geo = NewEvneMex()
        ' A minimal dictionary with a Transverse Mercator origin at 3E 51N and false
        ' easting/northing of 1000/2000. Converting that origin must give exactly those offsets.
        File.WriteAllText(Path.Combine(msWork, "custom", "site.dty.xml"),
            "<CoordinateSystemDictionary xmlns=""GeoCoordinateSystem.01.00""><CoordinateSystem><KeyName>SITE-GRID</KeyName>" &
            "<Description>Site grid</Description><Datum>WGS84</Datum><Units>METER</Units><Projection Name=""Transverse_Mercator"" latitude_of_origin=""51"" " &
            "central_meridian=""3"" scale_factor=""1"" false_easting=""1000"" false_northing=""2000"" /><UsefulRange MinLongitude=""2.9"" MaxLongitude=""3.1"" " &
            "MinLatitude=""50.9"" MaxLatitude=""51.1"" /></CoordinateSystem></CoordinateSystemDictionary>")
        ' Reassigning the same data path makes the class read its folders again and pick up the
        ' new file.
        geo.CoordinateDataPath = geo.CoordinateDataPath
        geo.SourceCoordinateSystem = "LL84"
        geo.DestinationCoordinateSystem = "SITE-GRID"
        Dim x As Double = 3, y As Double = 51, z As Double = 0
        Assert.IsTrue(geo.ConvertCoordinateSucceededFnB(x, y, z))
        Assert.AreEqual(1000.0, x, 0.001)
        Assert.AreEqual(2000.0, y, 0.001)

        ' A missing custom folder fails the setter but leaves the current folder as it was.
        Dim lsDir As String = Environment.CurrentDirectory
        ' Moves the current directory to the work folder so the check can tell whether the failing
        ' setter changed it.
        Environment.CurrentDirectory = msWork
        geo.CustomCoordinateFolderPath = Path.Combine(msWork, "missing")
        ' Throws now because the custom folder points to a directory that does not exist.
        Assert.Catch(Sub() geo.CoordinateDataPath = geo.CoordinateDataPath)
        Dim lsAfter As String = Environment.CurrentDirectory
        ' Restored before asserting, so a failed assertion does not leave the process inside a
        ' folder that TearDown deletes.
        Environment.CurrentDirectory = lsDir
        Assert.AreEqual(msWork, lsAfter)
    End Sub

    <TestCase(3.0, 51.0, "UTM84-31N")>
    <TestCase(6.0, 10.0, "UTM84-32N")>
    <TestCase(3.0, 0.0, "UTM84-31S")>
    <TestCase(180.0, 1.0, "UTM84-1N")>
    <TestCase(-180.0, -1.0, "UTM84-1S")>
    <TestCase(180.5, 1.0, "")>
    Public Sub GivesTheUtmZoneOfAPoint(ByVal lon As Double, ByVal lat As Double, ByVal zone As String)
        ' Zones are 6 degrees wide starting at -180, so both 180 and -180 map to zone 1. Latitude
        ' 0 counts as south, and a longitude past 180 gives an empty string.
        Assert.AreEqual(zone, New evneMex().WGS84UTMZoneFromWGS84LongLatFnS(lon, lat))
    End Sub

    <Test, Timeout(60000)>
    Public Sub PromptRunsGeoCoordAndReturnsThePickedKey()
        Dim geo = NewEvneMex()
        ' Started before the modal call, which blocks until this thread's key press closes the
        ' picker.
        Dim user = PressInPicker("Return")
        ' The initial key is preselected, so Return returns it; the pick is then recorded in the
        ' favourites file.
        Assert.AreEqual("UTM84-32S", geo.PromptUserForCoordSysFnS("UTM84-32S"))
        user.Join()
        StringAssert.Contains("<KeyName>UTM84-32S</KeyName>", File.ReadAllText(geo.FavoritesFilePath))
        user = PressInPicker("Escape")
        ' Escape cancels the picker and yields an empty string.
        Assert.AreEqual("", geo.PromptUserForCoordSysFnS("UTM84-32S"))
        ' Even after a cancelled prompt, no .txt file is left in the working folder.
        Assert.AreEqual(0, Directory.GetFiles(msWork, "*.txt").Length)
    End Sub

    <Test, Timeout(60000)>
    Public Sub ConverterDialogConvertsWhatIsTyped()
        Dim geo = NewEvneMex()
        Dim east As String = "", north As String = ""
        ' Each select button opens the picker, so a Return press is queued before each click,
        ' keeping the key typed in the box.
        WhenShown(Of frmgINTCoordConv)(Sub(f)
                                           f.txtSrcSystem.Text = "LL84"
                                           PressInPicker("Return")
                                           f.cmdSrcSysSelect.PerformClick()
                                           f.txtDestSystem.Text = "UTM84-31N"
                                           PressInPicker("Return")
                                           f.cmdDestSysSelect.PerformClick()
                                           f.txtSrcX.Text = "3"
                                           f.txtSrcY.Text = "51"
                                           f.cmdConvert.PerformClick()
                                           east = f.txtDestX.Text
                                           north = f.txtDestY.Text
                                       End Sub)
        geo.ShowConverter()
        ' Compared through the same format pattern, so the expected text follows the current
        ' culture. The easting is exactly 500000 because longitude 3 is zone 31's central
        ' meridian.
        Assert.AreEqual(Format(500000.0, "#,##0.000"), east)
        Assert.AreEqual(Format(5649824.888, "#,##0.000"), north)
    End Sub

    <Test, Timeout(60000)>
    Public Sub LookupDialogListsTheSystemsOfTheTypedPoint()
        Dim geo = NewEvneMex()
        Dim keys As String() = Nothing
        WhenShown(Of frmLocateProjectedSystem)(Sub(f)
                                                   f.txtSrcX.Text = "6"
                                                   f.txtSrcY.Text = "0"
                                                   f.cmdListProjectedSystems.PerformClick()
                                                   ' The list holds gINTGeoSystemListItem objects, and
                                                   ' their keys are compared.
                                                   keys = f.lstResults.Items.Cast(Of gINTGeoSystemListItem)().Select(Function(i) i.Key).ToArray()
                                               End Sub)
        geo.ShowProjectedSystemLookup()
        ' These are the same four zones as the direct range test at longitude 6, latitude 0.
        CollectionAssert.AreEquivalent({"UTM84-31N", "UTM84-32N", "UTM84-31S", "UTM84-32S"}, keys)
    End Sub
End Class
