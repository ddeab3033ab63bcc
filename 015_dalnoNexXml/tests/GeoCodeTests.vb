Imports dalnoNex.Xml.KML

' GeoCode asks the replacement service at 127.0.0.1:18765, named by its GeoCodeUri setting.
Public Class GeoCodeTests

    ''' <summary>
    ''' This must match the port in the URI set in StartServer.
    ''' </summary>
    Private Const Port As Integer = 18765
    Private _gazetteer As String
    Private _server As GeocodeServer.Server

    <SetUp>
    Public Sub StartServer()
        ' The setting is changed in memory before each test, so that GeoCode's requests go to the
        ' local server.
        Global.dalnoNex.Xml.My.MySettings.Default("GeoCodeUri") = "http://127.0.0.1:" & Port & "/maps/geo?q="
        _gazetteer = IO.Path.GetTempFileName()
        ' Each line is one known address, split by "|": the address, an accuracy code that the
        ' first test expects back as ADDRESS, then latitude and longitude.
        IO.File.WriteAllLines(_gazetteer, {"350 Fifth Avenue, New York, NY|8|40.7484405|-73.9856644"})
        ' The last argument is 0 here; the retry test restarts the server with 2000 and 7000 to
        ' make it answer 620.
        _server = New GeocodeServer.Server(Port, _gazetteer, 0)
        _server.Start()
    End Sub

    <TearDown>
    Public Sub StopServer()
        ' Stopping the server frees the port for the next test's server.
        _server.Stop()
        IO.File.Delete(_gazetteer)
    End Sub

    <Test>
    Public Sub AddressIsGeocodedThroughTheService()
        Dim where As KCoordinates = Nothing
        Assert.AreEqual(GeoCode.StatusEnum.SUCCESS, GeoCode.GetCoordinates("350 Fifth Avenue, New York, NY", "USA", where))
        Assert.AreEqual(GeoCode.AccuracyEnum.ADDRESS, where.Accuracy)
        Assert.AreEqual(40.7484405, where.Latitude)
        Assert.AreEqual(-73.9856644, where.Longitude)
    End Sub

    <Test>
    Public Sub UnknownAddressGivesItsStatusAtZeroZero()
        ' The coordinates start away from 0,0, so the test can see GetCoordinates overwrite them.
        Dim where As New KCoordinates(5, 5)
        Assert.AreEqual(GeoCode.StatusEnum.UNKNOWN_ADDRESS, GeoCode.GetCoordinates("1 Nowhere Lane", "USA", where))
        Assert.AreEqual(GeoCode.AccuracyEnum.UNKNOWN, where.Accuracy)
        Assert.AreEqual(0, where.Latitude)
        Assert.AreEqual(0, where.Longitude)
    End Sub

    <Test>
    Public Sub TooManyQueriesIsRetriedAfterAWait()
        ' The old server is stopped before the new one takes the same port.
        _server.Stop()
        _server = New GeocodeServer.Server(Port, _gazetteer, 2000)
        _server.Start()
        Dim where As KCoordinates = Nothing
        ' This first query only primes the server, so that the next one counts as asked at once;
        ' its result is not checked.
        GeoCode.GetCoordinates("1 Nowhere Lane", "USA", where)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' Asked again at once, the service answers 620; GeoCode waits 3 s and asks again.
        Assert.AreEqual(GeoCode.StatusEnum.SUCCESS, GeoCode.GetCoordinates("350 Fifth Avenue, New York, NY", "USA", where))
        ' The elapsed time shows that the 3 s wait took place.
        Assert.GreaterOrEqual(watch.ElapsedMilliseconds, 3000)
        Assert.AreEqual(40.7484405, where.Latitude)

        ' A service that keeps answering 620 is given up after waits of 3 to 6 s.
        _server.Stop()
        _server = New GeocodeServer.Server(Port, _gazetteer, 7000)
        _server.Start()
        GeoCode.GetCoordinates("1 Nowhere Lane", "USA", where)
        ' When the service still answers 620 after the retry, GeoCode returns that status and
        ' resets the latitude to 0.
        Assert.AreEqual(GeoCode.StatusEnum.TOO_MANY_QUERIES, GeoCode.GetCoordinates("350 Fifth Avenue, New York, NY", "USA", where))
        Assert.AreEqual(0, where.Latitude)
    End Sub

End Class
