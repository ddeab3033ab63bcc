Imports dalnoNex.Utilities.ProLat

' Grid points are converted to WGS84 longitude (x) and latitude (y) as part 003 does it: define the
' grid, define lat/long, Convert.
Public Class ProLatTests

    Private Shared Function ToLatLong(ByVal define As Func(Of ProLatAPI, Integer), ByVal x As Double, ByVal y As Double) As Double()
        Dim prolat As New ProLatAPI
        Dim grid As Integer = define(prolat)
        Dim z As Double = 0
        prolat.Convert(grid, prolat.DefineLatLong("WGS84"), x, y, z)
        Return {x, y}
    End Function

    <Test>
    Public Sub UtmStatePlaneAndBritishGridPointsConvertToLatitudeLongitude()
        ' UTM zone 18 north: the central meridian at the equator.
        Assert.That(ToLatLong(Function(p) p.DefineUTM("WGS84", 18, False, "m"), 500000, 0), [Is].EqualTo({-75.0, 0.0}).Within(0.000001))
        ' New York Long Island (3104): the zone's false origin is its origin, 40 10' N 74 W.
        Assert.That(ToLatLong(Function(p) p.DefineStatePlane("WGS84", 3104, "m"), 300000, 0), [Is].EqualTo({-74.0, 40.1666667}).Within(0.000001))
        ' Ordnance Survey's worked example (Caister water tower): OSGB36 52 39' 27.25" N, 1 43' 4.52" E,
        ' which the datum shift moves by less than 0.002 degrees.
        Dim caister As Double() = ToLatLong(Function(p) p.DefineBNG(), 651409.903, 313177.27)
        Assert.That(caister(0), [Is].EqualTo(1.7179216).Within(0.002))
        Assert.That(caister(1), [Is].EqualTo(52.6575703).Within(0.002))
        Assert.That(Math.Abs(caister(0) - 1.7179216), [Is].GreaterThan(0.0005))
    End Sub

    <Test>
    Public Sub GridUnitsAreMetresOrUsSurveyFeet()
        Assert.That(ToLatLong(Function(p) p.DefineStatePlane("WGS84", 3104, "f"), 984250, 0), [Is].EqualTo({-74.0, 40.1666667}).Within(0.000001))
        Assert.That(ToLatLong(Function(p) p.DefineUTM("WGS84", 18, True, "f"), 1640416.6667, 32808333.3333), [Is].EqualTo({-75.0, 0.0}).Within(0.000001))
        Assert.Throws(Of Exception)(Sub() Call New ProLatAPI().DefineUTM("WGS84", 18, False, "x"))
    End Sub

    <Test>
    Public Sub ZonesOutsideTheTablesAreRefused()
        Assert.Throws(Of Exception)(Sub() Call New ProLatAPI().DefineStatePlane("WGS84", 9999, "m"))
        Assert.Throws(Of Exception)(Sub() Call New ProLatAPI().DefineUTM("WGS84", 61, False, "m"))
    End Sub

End Class
