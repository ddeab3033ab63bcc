' Holds one geographic position, longitude, latitude and optional altitude, plus the geocoder
' accuracy that produced it. GeoCode.GetCoordinates fills it from a reply, and the parameterised
' constructor turns unsigned values with direction letters into signed degrees. ToKml and ToString
' both render the same longitude,latitude[,altitude] text; altitude appears only when HasAltitude
' is set.
Namespace KML
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class KCoordinates
    ''' <summary>
    ''' New points start with unknown accuracy and the no-altitude sentinel, so HasAltitude stays
    ''' False until an altitude is supplied.
    ''' </summary>
    Private _Accuracy As GeoCode.AccuracyEnum = GeoCode.AccuracyEnum.UNKNOWN
    Private _AltitudeMeters As Double = dalnoNex.Xml.KML.IKML.NoElevation
    Private _HasAltitude As Boolean = False
    Private _Latitude As Double
    Private _Longitude As Double
    Public Property Accuracy() As GeoCode.AccuracyEnum
        Get
            Return _Accuracy
        End Get
        Set(ByVal Value As GeoCode.AccuracyEnum)
            _Accuracy = Value
        End Set
    End Property
    Public Property AltitudeMeters() As Double
        Get
            Return _AltitudeMeters
        End Get
        Set(ByVal Value As Double)
            _AltitudeMeters = Value
        End Set
    End Property
    Public Property HasAltitude() As Boolean
        Get
            Return _HasAltitude
        End Get
        Set(ByVal Value As Boolean)
            _HasAltitude = Value
        End Set
    End Property
    Public Property Latitude() As Double
        Get
            Return _Latitude
        End Get
        Set(ByVal Value As Double)
            _Latitude = Value
        End Set
    End Property
    Public Property Longitude() As Double
        Get
            Return _Longitude
        End Get
        Set(ByVal Value As Double)
            _Longitude = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
        _Longitude = 0
        _Latitude = 0
    End Sub
    ''' <summary>
    ''' Arguments come longitude first, the reverse of the latitude, longitude order common in
    ''' speech.
    ''' </summary>
    Public Sub New(ByVal pvdLongitude As Double, ByVal pvdLatitude As Double, Optional ByVal pvdAltitudeMeters As Double = dalnoNex.Xml.KML.IKML.NoElevation, Optional ByVal pvsEastOrWest As String = dalnoNex.Xml.KML.IKML.EOW_EAST, Optional ByVal pvsHemisphere As String = dalnoNex.Xml.KML.IKML.HEMI_NORTH)
        Me.New()
        Try
            ' Any altitude other than the sentinel counts as present, including 0.
            If pvdAltitudeMeters <> IKML.NoElevation Then
                Me.AltitudeMeters = pvdAltitudeMeters
                Me.HasAltitude = True
            End If

            ' West negates a positive longitude: 75.5 with "W" becomes -75.5, while -75.5 with "W"
            ' stays -75.5. Any other letter keeps the value as given.
            Select Case pvsEastOrWest
                Case IKML.EOW_WEST
                    If pvdLongitude > 0 Then
                        _Longitude = 0 - pvdLongitude
                    Else
                        _Longitude = pvdLongitude
                    End If
                Case Else
                    _Longitude = pvdLongitude
            End Select

            ' Same rule for south, e.g. 33.9 with "S" becomes -33.9.
            Select Case pvsHemisphere
                Case IKML.HEMI_SOUTH
                    If pvdLatitude > 0 Then
                        _Latitude = 0 - pvdLatitude
                    Else
                        _Latitude = pvdLatitude
                    End If
                Case Else
                    _Latitude = pvdLatitude
            End Select

        Catch oEx As Exception
            Throw New Exception("Error in KCoordinates.New:" & oEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one coordinates element, e.g. "-75.5,40.2,120", or "-75.5,40.2" without altitude.
    ''' Invariant culture keeps a period as the decimal separator on any locale.
    ''' </summary>
    Public Sub ToKml(ByRef proXmlTextWriter As TextWriter.CXmlTextWriter)
        Dim lsBuffer As String
        Try
            lsBuffer = Me.Longitude.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & Me.Latitude.ToString(System.Globalization.CultureInfo.InvariantCulture)
            If Me.HasAltitude Then lsBuffer = lsBuffer & "," & Me.AltitudeMeters.ToString(System.Globalization.CultureInfo.InvariantCulture)

            proXmlTextWriter.ElementString(dalnoNex.Xml.KML.IKML.element_coordinates, lsBuffer)
        Catch oEx As Exception
            Throw New Exception("Error in ToKml:" & oEx.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Declared Overloads, not Overrides, so it hides Object.ToString; a call through an Object
    ''' reference does not reach it.
    ''' </summary>
    Public Overloads Function ToString() As String
        Dim lsBuffer As String
        Try
            lsBuffer = Me.Longitude.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & Me.Latitude.ToString(System.Globalization.CultureInfo.InvariantCulture)
            If Me.HasAltitude Then lsBuffer = lsBuffer & "," & Me.AltitudeMeters.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Return lsBuffer
        Catch oEx As Exception
            Throw New Exception("Error in KCoordinates.ToString():" & oEx.Message)
        End Try
    End Function
End Class
End Namespace
