Imports System.Globalization
Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

Namespace ProLat
''' <summary>
''' Projection engine: each Define call registers a coordinate system and returns its handle;
''' Convert turns a point from one handle's system into another's. Grid systems take x = easting,
''' y = northing in their unit; the lat/long system takes x = longitude, y = latitude in degrees.
''' The maths is done by ProjNET.
''' </summary>
Public Class ProLatAPI

    Private Const WKT_Degree As String = "PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]"

    Private _Systems As New List(Of CoordinateSystem)
    Private _UnitMeters As New List(Of Double)

    ''' <summary>
    ''' Universal Transverse Mercator zone 1 to 60 on the datum's ellipsoid; unit "m" (metres) or
    ''' "f" (US survey feet).
    ''' </summary>
    Public Function DefineUTM(ByVal pvsDatum As String, ByVal pviZone As Integer, ByVal pvbSouth As Boolean, ByVal pvsUnit As String) As Integer
        Try
            If pviZone < 1 OrElse pviZone > 60 Then Throw New ArgumentOutOfRangeException("Zone", pviZone, "UTM zones are 1 to 60.")
            Return Define(Projected("UTM " & pviZone, GeographicWkt(pvsDatum), "Transverse_Mercator",
                                    "latitude_of_origin", 0, "central_meridian", pviZone * 6 - 183, "scale_factor", 0.9996,
                                    "false_easting", 500000, "false_northing", If(pvbSouth, 10000000, 0)), UnitMeters(pvsUnit))
        Catch oEx As Exception
            Throw New Exception("Error in DefineUTM:" & oEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' NAD83 State Plane zone by its four-digit zone number (e.g. 3104, New York Long Island), with
    ''' the zone parameters from the StatePlaneZones table shipped with this library.
    ''' </summary>
    Public Function DefineStatePlane(ByVal pvsDatum As String, ByVal pviZone As Integer, ByVal pvsUnit As String) As Integer
        Try
            Dim lsZone As String() = StatePlaneZone(pviZone)
            Dim ldValue As Func(Of Integer, Double) = Function(i) Double.Parse(lsZone(i), CultureInfo.InvariantCulture)
            Dim lsWkt As String
            If lsZone(2) = "TM" Then
                lsWkt = Projected(lsZone(1), GeographicWkt(pvsDatum), "Transverse_Mercator",
                                  "latitude_of_origin", ldValue(3), "central_meridian", ldValue(4), "scale_factor", ldValue(5),
                                  "false_easting", ldValue(8), "false_northing", ldValue(9))
            Else
                lsWkt = Projected(lsZone(1), GeographicWkt(pvsDatum), "Lambert_Conformal_Conic_2SP",
                                  "latitude_of_origin", ldValue(3), "central_meridian", ldValue(4), "standard_parallel_1", ldValue(6),
                                  "standard_parallel_2", ldValue(7), "false_easting", ldValue(8), "false_northing", ldValue(9))
            End If
            Return Define(lsWkt, UnitMeters(pvsUnit))
        Catch oEx As Exception
            Throw New Exception("Error in DefineStatePlane:" & oEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' British National Grid (OSGB36, Airy 1830), in metres, with the seven-parameter shift of
    ''' OSGB36 to WGS84.
    ''' </summary>
    Public Function DefineBNG() As Integer
        Try
            Dim lsGeographic As String = "GEOGCS[""OSGB 1936"",DATUM[""OSGB_1936"",SPHEROID[""Airy 1830"",6377563.396,299.3249646]," &
                "TOWGS84[446.448,-125.157,542.06,0.15,0.247,0.842,-20.489]]," & WKT_Degree & "]"
            Return Define(Projected("British National Grid", lsGeographic, "Transverse_Mercator",
                                    "latitude_of_origin", 49, "central_meridian", -2, "scale_factor", 0.9996012717,
                                    "false_easting", 400000, "false_northing", -100000), 1)
        Catch oEx As Exception
            Throw New Exception("Error in DefineBNG:" & oEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Latitude and longitude in degrees on the datum.
    ''' </summary>
    Public Function DefineLatLong(ByVal pvsDatum As String) As Integer
        Try
            Return Define(GeographicWkt(pvsDatum), 1)
        Catch oEx As Exception
            Throw New Exception("Error in DefineLatLong:" & oEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts the point in place from system pviFrom to system pviTo. Grid units and heights are
    ''' in the unit the grid was defined with; lat/long heights are in metres. Returns 0.
    ''' </summary>
    Public Function Convert(ByVal pviFrom As Integer, ByVal pviTo As Integer, ByRef prdX As Double, ByRef prdY As Double, ByRef prdZ As Double) As Integer
        Try
            Dim loTransform As ICoordinateTransformation = New CoordinateTransformationFactory().CreateFromCoordinateSystems(_Systems(pviFrom - 1), _Systems(pviTo - 1))
            Dim ldFrom As Double = _UnitMeters(pviFrom - 1)
            Dim ldTo As Double = _UnitMeters(pviTo - 1)
            Dim ldPoint As Double() = loTransform.MathTransform.Transform(New Double() {prdX * ldFrom, prdY * ldFrom, prdZ * ldFrom})
            prdX = ldPoint(0) / ldTo
            prdY = ldPoint(1) / ldTo
            ' A transform that keeps to the plane gives back x and y only; the height then keeps its value.
            prdZ = If(ldPoint.Length > 2, ldPoint(2), prdZ * ldFrom) / ldTo
            Return 0
        Catch oEx As Exception
            Throw New Exception("Error in Convert:" & oEx.Message)
        End Try
    End Function

    Private Function Define(ByVal pvsWkt As String, ByVal pvdUnitMeters As Double) As Integer
        _Systems.Add(CType(New CoordinateSystemFactory().CreateFromWkt(pvsWkt), CoordinateSystem))
        _UnitMeters.Add(pvdUnitMeters)
        Return _Systems.Count
    End Function

    ''' <summary>
    ''' Grid units: "m" metres, "f" US survey feet (1200/3937 m), the State Plane survey foot.
    ''' </summary>
    Private Shared Function UnitMeters(ByVal pvsUnit As String) As Double
        Select Case pvsUnit
            Case "m" : Return 1
            Case "f" : Return 1200 / 3937
            Case Else : Throw New ArgumentException("Unknown unit """ & pvsUnit & """; use ""m"" or ""f"".")
        End Select
    End Function

    ''' <summary>
    ''' WGS84, or NAD83 on GRS80; both are taken as coincident with WGS84.
    ''' </summary>
    Private Shared Function GeographicWkt(ByVal pvsDatum As String) As String
        Select Case pvsDatum.ToUpperInvariant
            Case "WGS84" : Return "GEOGCS[""WGS 84"",DATUM[""WGS_1984"",SPHEROID[""WGS 84"",6378137,298.257223563],TOWGS84[0,0,0,0,0,0,0]]," & WKT_Degree & "]"
            Case "NAD83" : Return "GEOGCS[""NAD83"",DATUM[""North_American_Datum_1983"",SPHEROID[""GRS 1980"",6378137,298.257222101],TOWGS84[0,0,0,0,0,0,0]]," & WKT_Degree & "]"
            Case Else : Throw New ArgumentException("Unknown datum """ & pvsDatum & """.")
        End Select
    End Function

    Private Shared Function Projected(ByVal pvsName As String, ByVal pvsGeographicWkt As String, ByVal pvsProjection As String, ByVal ParamArray pvoParameters() As Object) As String
        Dim loWkt As New Text.StringBuilder
        loWkt.AppendFormat("PROJCS[""{0}"",{1},PROJECTION[""{2}""]", pvsName, pvsGeographicWkt, pvsProjection)
        For i As Integer = 0 To pvoParameters.Length - 1 Step 2
            loWkt.AppendFormat(CultureInfo.InvariantCulture, ",PARAMETER[""{0}"",{1:R}]", pvoParameters(i), CDbl(pvoParameters(i + 1)))
        Next
        loWkt.Append(",UNIT[""metre"",1]]")
        Return loWkt.ToString
    End Function

    ''' <summary>
    ''' The zone's row of the StatePlaneZones table: zone, name, projection, latitude_of_origin,
    ''' central_meridian, scale_factor, standard_parallel_1, standard_parallel_2, false_easting,
    ''' false_northing.
    ''' </summary>
    Private Shared Function StatePlaneZone(ByVal pviZone As Integer) As String()
        Using loReader As New IO.StreamReader(GetType(ProLatAPI).Assembly.GetManifestResourceStream("StatePlaneZones.csv"))
            Do While Not loReader.EndOfStream
                Dim lsFields As String() = loReader.ReadLine.Split(","c)
                If lsFields.Length = 10 AndAlso Not lsFields(0).StartsWith("#") AndAlso Integer.TryParse(lsFields(0), Nothing) AndAlso CInt(lsFields(0)) = pviZone Then Return lsFields
            Loop
        End Using
        Throw New ArgumentException("State Plane zone " & pviZone & " is not in the zone table.")
    End Function

End Class
End Namespace
