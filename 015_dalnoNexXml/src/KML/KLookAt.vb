Imports System
Imports System.Runtime.InteropServices

Namespace KML
''' <summary>
''' The view a feature or document opens at. Longitude, latitude and range are always written;
''' altitude, heading and tilt only when not 0, and altitudeMode only when not clampToGround.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KLookAt
    Public Property longitude As Double
    Public Property latitude As Double
    Public Property altitude As Double
    Public Property range As Double
    Public Property tilt As Double
    Public Property heading As Double
    ''' <summary>
    ''' Starts at IKML.DV_altitudeMode, the value that ToKml leaves out.
    ''' </summary>
    Public Property altitudeMode As String = IKML.DV_altitudeMode

    ''' <summary>
    ''' Tilt comes before heading in this argument list.
    ''' </summary>
    Public Sub New(ByVal pvdLongitude As Double, ByVal pvdLatitude As Double, ByVal pvdAltitude As Double, ByVal pvdRange As Double,
                   ByVal pvdTilt As Double, ByVal pvdHeading As Double, ByVal pvsAltitudeMode As String)
        MyBase.New()
        longitude = pvdLongitude
        latitude = pvdLatitude
        altitude = pvdAltitude
        range = pvdRange
        tilt = pvdTilt
        heading = pvdHeading
        altitudeMode = pvsAltitudeMode
    End Sub
    Public Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("LookAt")
            ' Numbers are written with the invariant culture, so -75.62 stays "-75.62" even on a
            ' machine whose decimal separator is a comma.
            proXmlTextWriter.ElementString("longitude", longitude.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.ElementString("latitude", latitude.ToString(System.Globalization.CultureInfo.InvariantCulture))
            ' The elements follow the KML LookAt order: longitude, latitude, altitude, heading,
            ' tilt, range, altitudeMode.
            If altitude <> 0 Then proXmlTextWriter.ElementString("altitude", altitude.ToString(System.Globalization.CultureInfo.InvariantCulture))
            If heading <> IKML.DV_heading Then proXmlTextWriter.ElementString("heading", heading.ToString(System.Globalization.CultureInfo.InvariantCulture))
            If tilt <> 0 Then proXmlTextWriter.ElementString("tilt", tilt.ToString(System.Globalization.CultureInfo.InvariantCulture))
            ' Range is written even when it is 0.
            proXmlTextWriter.ElementString("range", range.ToString(System.Globalization.CultureInfo.InvariantCulture))
            If altitudeMode <> IKML.DV_altitudeMode Then proXmlTextWriter.ElementString("altitudeMode", altitudeMode)
            proXmlTextWriter.ElementEnd() 'LookAt
        Catch axExcept As Exception
            ' Only the inner exception's message is kept, behind this prefix.
            Throw New Exception("Error in KLookAt.ToKml():" & axExcept.Message)
        End Try
    End Sub
End Class
End Namespace
