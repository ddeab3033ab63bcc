' Geocodes a free-text address into a KCoordinates by querying the Google Maps geocoder over HTTP
' and parsing its comma-separated reply. GetCoordinates is the entry point: it gets the request
' URI from GetGeocodeUri, which picks a host from the country name, then downloads and splits the
' reply. While the service answers too many queries, it retries after growing sleeps that block
' the calling thread. Reply codes map onto StatusEnum and AccuracyEnum, and AccuracyToString
' renders an accuracy as display text. Every method rethrows any failure as a plain Exception
' whose message is prefixed with the method's name.
Imports System.Web

Namespace KML
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), System.Runtime.InteropServices.GuidAttribute("4178D72B-7B1D-4b19-81BC-E19AB35C49AA")> _
Public Class GeoCode
    Public Const GoogleStaticMap_Uri As String = "http://maps.google.com/staticmap?"
    Public Const google_URI_CA As String = "http://maps.google.ca/maps/geo?q="
    Public Const google_URI_DE As String = "http://maps.google.de/maps/geo?q="
    Public Const google_URI_ES As String = "http://maps.google.es/maps/geo?q="
    Public Const google_URI_FR As String = "http://maps.google.fr/maps/geo?q="
    Public Const google_URI_IT As String = "http://maps.google.it/maps/geo?q="
    Public Const google_URI_UK As String = "http://maps.google.co.uk/maps/geo?q="
    Public Const google_URI_US As String = "http://maps.google.com/maps/geo?q="
    ''' <summary>
    ''' Appended as the key query parameter of every request URI built by GetGeocodeUri.
    ''' </summary>
    Public Const google_API_KEY As String = "YOUR_GOOGLE_MAPS_API_KEY"

    ''' <summary>
    ''' Values for the output query parameter; GetGeocodeUri always requests CSV, which is the only
    ''' layout GetCoordinates can parse.
    ''' </summary>
    Private Const google_Output_CSV As String = "csv"
    Private Const google_output_JSON As String = "json"
    Private Const google_Output_KML As String = "kml"
    Private Const google_Output_XML As String = "xml"

    ' Status codes. Google, in their infinite wisdom, overloaded these with response 
    ' codes from the web server and from the geocoder. Whatever. 
    Private Const G_GEO_SUCCESS As Integer = 200
    Private Const G_GEO_BAD_REQUEST As Integer = 400
    Private Const G_GEO_SERVER_ERROR As Integer = 500
    ''' <summary>
    ''' MISSING_QUERY and MISSING_ADDRESS share 601, so a 601 reply compares equal to both enum
    ''' members.
    ''' </summary>
    Private Const G_GEO_MISSING_QUERY As Integer = 601
    Private Const G_GEO_MISSING_ADDRESS As Integer = 601
    Private Const G_GEO_UNKNOWN_ADDRESS As Integer = 602
    Private Const G_GEO_UNAVAILABLE_ADDRESS As Integer = 603
    Private Const G_GEO_UNKNOWN_DIRECTIONS As Integer = 604
    Private Const G_GEO_BAD_KEY As Integer = 610
    Private Const G_GEO_TOO_MANY_QUERIES As Integer = 620

    ''' <summary>
    ''' Reply statuses as integers, so the first CSV field of a reply can be converted straight into
    ''' this enum.
    ''' </summary>
    Public Enum StatusEnum As Integer

        SUCCESS = G_GEO_SUCCESS

        BAD_REQUEST = G_GEO_BAD_REQUEST
        SERVER_ERROR = G_GEO_SERVER_ERROR
        MISSING_QUERY = G_GEO_MISSING_QUERY
        MISSING_ADDRESS = G_GEO_MISSING_ADDRESS
        UNKNOWN_ADDRESS = G_GEO_UNKNOWN_ADDRESS
        UNAVAILABLE_ADDRESS = G_GEO_UNAVAILABLE_ADDRESS
        UNKNOWN_DIRECTIONS = G_GEO_UNKNOWN_DIRECTIONS
        BAD_KEY = G_GEO_BAD_KEY
        TOO_MANY_QUERIES = G_GEO_TOO_MANY_QUERIES
    End Enum
    ''' <summary>
    ''' Ordered from least to most precise, 0 for unknown up to 9 for a single premise; the second
    ''' CSV field of a successful reply is stored as one of these.
    ''' </summary>
    Public Enum AccuracyEnum As Integer

        UNKNOWN = 0
        COUNTRY = 1
        REGION = 2
        SUBREGION = 3
        TOWN = 4
        POSTALCODE = 5
        STREET = 6
        INTERSECTION = 7
        ADDRESS = 8
        PREMISE = 9
    End Enum

    ''' <summary>
    ''' Maps each named accuracy to a label.
    ''' </summary>
    Public Shared Function AccuracyToString(ByVal Accuracy As GeoCode.AccuracyEnum) As String
        Try

            Select Case Accuracy
                Case AccuracyEnum.UNKNOWN : Return "Unknown"
                Case AccuracyEnum.COUNTRY : Return "Country"
                Case AccuracyEnum.REGION : Return "Region"
                Case AccuracyEnum.SUBREGION : Return "Sub-Region"
                Case AccuracyEnum.TOWN : Return "Town"
                Case AccuracyEnum.POSTALCODE : Return "Postal Code"
                Case AccuracyEnum.STREET : Return "Street"
                Case AccuracyEnum.INTERSECTION : Return "Intersection"
                Case AccuracyEnum.ADDRESS : Return "Address"
                Case AccuracyEnum.PREMISE : Return "Premise"
                ' Values outside the enum are not rejected but shown as their number, so 12
                ' returns "12".
                Case Else : Return CInt(Accuracy).ToString
            End Select

        Catch oEx As Exception
            Throw New Exception("Error in AccuracyToString:" & oEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always replaces proCoordinates, even on failure, and returns the last status seen. Only
    ''' SUCCESS leaves real coordinates; any other status leaves accuracy UNKNOWN at 0,0.
    ''' </summary>
    Public Shared Function GetCoordinates(ByVal pvsAddress As String, ByVal pvsCountry As String, ByRef proCoordinates As KCoordinates) As StatusEnum
        Dim oWebClient As System.Net.WebClient
        Dim osGeoResult As String()
        Dim eStatus As StatusEnum
        Dim olGeocodeUri As Uri
        Dim bProcessing As Boolean
        Dim liDelay As Integer

        Try

            oWebClient = New System.Net.WebClient()
            bProcessing = True

            proCoordinates = New KCoordinates
            ' Starting delay; it is raised before the first sleep, so the first retry waits 3000
            ' ms.
            liDelay = 2000

            olGeocodeUri = GetGeocodeUri(pvsAddress, pvsCountry)

            While bProcessing
                ' A CSV reply is status,accuracy,latitude,longitude, e.g. "200,8,40.7,-74.0"
                ' splits into four fields read by position below.
                osGeoResult = oWebClient.DownloadString(olGeocodeUri).Split(",")
                ' Relies on implicit conversion of the text to an integer enum; a non-numeric
                ' first field throws and is rewrapped by the Catch.
                eStatus = osGeoResult(0)
                If eStatus = StatusEnum.SUCCESS Then
                    proCoordinates.Accuracy = osGeoResult(1)
                    proCoordinates.Latitude = osGeoResult(2)
                    proCoordinates.Longitude = osGeoResult(3)
                    bProcessing = False
                ElseIf eStatus = StatusEnum.TOO_MANY_QUERIES AndAlso liDelay < 6000 Then
                    ' Each 620 reply lengthens the wait by one second, so retries wait 3000 ms,
                    ' then 4000 ms, up to 6000 ms. A further 620 after that ends the loop with that status.
                    liDelay += 1000
                Else
                    bProcessing = False
                    proCoordinates.Accuracy = AccuracyEnum.UNKNOWN
                    proCoordinates.Latitude = 0
                    proCoordinates.Longitude = 0
                End If
                ' Sleeps only when another attempt follows, so success and final failure return at
                ' once.
                If bProcessing Then System.Threading.Thread.Sleep(liDelay)
            End While

            Return eStatus
        Catch oEx As Exception
            Throw New Exception("Error in GetCoordinates:" & oEx.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds the request URI. GetCoordinates always passes the country, so the "USA" default
    ''' applies only to other callers.
    ''' </summary>
    Private Shared Function GetGeocodeUri(ByVal pvsAddress As String, Optional ByVal pvsCountry As String = "USA") As System.Uri
        Dim lsAddress As String
        Dim lsGoogleURI As String
        Try

            ' Encodes the address for a query string, e.g. "10 Main St" becomes "10+Main+St".
            lsAddress = HttpUtility.UrlEncode(pvsAddress)

            ' Only these full English names pick a regional host, in any letter case. Anything
            ' else, including "USA", uses the GeoCodeUri setting, by default the .com host. A
            ' Nothing country throws here.
            Select Case pvsCountry.ToUpper
                Case "CANADA" : lsGoogleURI = GeoCode.google_URI_CA
                Case "GERMANY" : lsGoogleURI = GeoCode.google_URI_DE
                Case "SPAIN" : lsGoogleURI = GeoCode.google_URI_ES
                Case "FRANCE" : lsGoogleURI = GeoCode.google_URI_FR
                Case "ITALY" : lsGoogleURI = GeoCode.google_URI_IT
                Case "UNITED KINGDOM" : lsGoogleURI = GeoCode.google_URI_UK
                Case Else : lsGoogleURI = My.Settings.GeoCodeUri
            End Select

            ' Host already ends in "?q=", so the encoded address follows it directly and the
            ' output and key parameters are joined with "&".
            Return New Uri(String.Format("{0}{1}&output={2}&key={3}", lsGoogleURI, lsAddress, google_Output_CSV, google_API_KEY))

        Catch oEx As Exception
            Throw New Exception("Error in GetGeocodeUri:" & oEx.Message)
        End Try
    End Function

End Class
End Namespace
