Option Explicit On

Imports dalnoNex.Xml.KML


Namespace dalnoNex.Xml.KML

''' <summary>
''' Holds a latitude, longitude and elevation. Elevation starts at -909090, and AddPoint and AddLine
''' compare against that exact value.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class CLatLongElev

    Public Property Elevation() As Double

    Public Property Latitude() As Double

    Public Property Longitude() As Double

    Public Sub New()
        MyBase.New()

        Elevation = -909090
        _Longitude = 0.0
        _Latitude = 0.0

    End Sub

    Public Sub New(pvdLatitude As Double, pvdLongitude As Double, Optional ByVal pvdElevation As Double = -909090)

        ' Me.New runs first, so elevation starts at -909090 and is overwritten only by a different
        ' value.
        Me.New()

        Try
            _Longitude = pvdLongitude
            _Latitude = pvdLatitude
            If pvdElevation <> -909090 Then
                _Elevation = pvdElevation
            End If
        Catch theException As Exception
            Throw New Exception("Error in CLatLongElev constructor(Lat,Long,Elev) :" & theException.Message)
        End Try

    End Sub

    Public Sub New(pviLatitudeDegrees As Short, pviLatitudeMinutes As Short, pvdLatitudeSeconds As Double, pviLongitudeDegrees As Short, pviLongitudeMinutes As Short, pvdLongitudeSeconds As Double)

        ' This form takes no elevation, so it keeps the -909090 set by Me.New.
        Me.New()

        Try
            _Latitude = Utilities.Conversion.Convert.LatLongFromComponents(pviLatitudeDegrees, pviLatitudeMinutes, pvdLatitudeSeconds)
            _Longitude = Utilities.Conversion.Convert.LatLongFromComponents(pviLongitudeDegrees, pviLongitudeMinutes, pvdLongitudeSeconds)
        Catch theException As Exception
            Throw New Exception("Error in CLatLongElev constructor(LaD,LaM,LaS,LoD,LoM,LoS) :" & theException.Message)
        End Try

    End Sub

End Class

End Namespace
