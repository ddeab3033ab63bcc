Imports System.IO
Imports NUnit.Framework

' Runs GeoCoord.exe as a program that prompts for a system does, and answers at the picker as a user with xdotool.
<TestFixture>
Public Class GeoCoordTest
    ''' <summary>
    ''' Passed with /t and searched for by name with xdotool, so it must be the picker window's
    ''' title.
    ''' </summary>
    Private Const Title As String = "GeoCoord test picker"
    Private msWork As String

    <SetUp>
    Public Sub MakeWorkFolder()
        ' A unique folder per test, so favorites.xml, out.txt and the custom folder never carry
        ' over between tests.
        msWork = Path.Combine(Path.GetTempPath(), "GeoCoordTest" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(msWork, "custom"))
    End Sub

    <TearDown>
    Public Sub RemoveWorkFolder()
        ' Recursive delete removes everything the run of GeoCoord.exe wrote there.
        Directory.Delete(msWork, True)
    End Sub

    ' Starts GeoCoord.exe with the flags, presses the key in its picker and gives what it wrote to the /o file.
    Private Function Pick(ByVal initial As String, ByVal key As String) As String
        Dim bin As String = TestContext.CurrentContext.TestDirectory
        Dim out As String = Path.Combine(msWork, "out.txt")
        ' /o names the file read back at the end, and /f the favorites file the first test
        ' inspects. /ccd is the custom folder, given with a trailing separator, where the third
        ' test places its dictionary.
        Dim args As String = String.Format("/t ""{0}"" /d ""{1}"" /f ""{2}"" /c ""{3}"" /o ""{4}"" /ccd ""{5}""", Title, Path.Combine(bin, "Data"),
                                           Path.Combine(msWork, "favorites.xml"), initial, out, Path.Combine(msWork, "custom") & Path.DirectorySeparatorChar)
        Dim geoCoord = Process.Start(Path.Combine(bin, "GeoCoord.exe"), args)
        ' With --sync, xdotool waits until a visible window with that name exists; its first
        ' output line is the window id.
        Dim search = Process.Start(New ProcessStartInfo("xdotool", "search --onlyvisible --sync --name """ & Title & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim window As String = search.StandardOutput.ReadLine()
        ' A pause between finding the window and sending the key.
        Threading.Thread.Sleep(1000)
        Process.Start("xdotool", "key --window " & window & " " & key).WaitForExit()
        ' Up to 30 seconds for GeoCoord.exe to exit, inside each test's 60-second timeout.
        Assert.IsTrue(geoCoord.WaitForExit(30000))
        Return File.ReadAllText(out)
    End Function

    <Test, Timeout(60000)>
    Public Sub PickerWritesTheChosenKeyAndKeepsItAsFavourite()
        Assert.AreEqual("UTM84-31N", Pick("UTM84-31N", "Return"))
        StringAssert.Contains("<KeyName>UTM84-31N</KeyName>", File.ReadAllText(Path.Combine(msWork, "favorites.xml")))
    End Sub

    <Test, Timeout(60000)>
    Public Sub CancelWritesAnEmptyFile()
        ' Escape is expected to leave an empty output file rather than no file, since ReadAllText
        ' would throw on a missing one.
        Assert.AreEqual("", Pick("UTM84-31N", "Escape"))
    End Sub

    <Test, Timeout(60000)>
    Public Sub SystemOfTheCustomFolderCanBePicked()
        ' One system with key SITE-GRID is written into the custom folder before the program
        ' starts, so the picker can offer it.
        File.WriteAllText(Path.Combine(msWork, "custom", "site.dty.xml"),
            "<CoordinateSystemDictionary xmlns=""GeoCoordinateSystem.01.00""><CoordinateSystem><KeyName>SITE-GRID</KeyName>" &
            "<Description>Site grid</Description><Datum>WGS84</Datum><Units>METER</Units><Projection Name=""Transverse_Mercator"" latitude_of_origin=""51"" " &
            "central_meridian=""3"" scale_factor=""1"" false_easting=""1000"" false_northing=""2000"" /><UsefulRange MinLongitude=""2.9"" MaxLongitude=""3.1"" " &
            "MinLatitude=""50.9"" MaxLatitude=""51.1"" /></CoordinateSystem></CoordinateSystemDictionary>")
        Assert.AreEqual("SITE-GRID", Pick("SITE-GRID", "Return"))
    End Sub
End Class
