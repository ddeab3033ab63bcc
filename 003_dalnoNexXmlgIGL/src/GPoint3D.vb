' Extends GPoint2D with a height Z and tracks whether a real height is present through
' HasElevation. The Z setter keeps the two in step: -909090 means no elevation and any other value
' means one. The Elevation alias and the copy, 2- and 3-argument constructors go through that
' setter. The default constructor sets both fields together, and the 3-argument constructor also
' maps a height of exactly 0 to -909090. ToString, ToWKT and ToKml add the height to the base
' output, and ToKml sends 0 to the ProLat conversion when no height is present.
Option Explicit On
Option Strict On

Imports System
Imports System.Math
Imports System.Runtime.InteropServices
Imports dalnoNex.Xml.KML


<ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
<GuidAttribute("E011E21F-F30E-4277-8182-A6206FE617CD")> _
Public Class GPoint3D
    Inherits GPoint2D

#Region "Declarations"

    ''' <summary>
    ''' Setting -909090 clears HasElevation. Any other value, including a 0 assigned directly
    ''' through this property, sets it.
    ''' </summary>
    Public Property Z() As Double
        Set(ByVal Value As Double)
            _Z = Value
            If Value = -909090 Then
                _HasElevation = False
            Else
                _HasElevation = True
            End If
        End Set
        Get
            Return _Z
        End Get
    End Property
    Private _Z As Double

    ''' <summary>
    ''' Goes through the Z setter, so HasElevation changes exactly as it does for Z.
    ''' </summary>
    Public Property Elevation() As Double
        Set(ByVal Value As Double)
            Me.Z = Value
        End Set
        Get
            Return Me.Z
        End Get
    End Property

    ''' <summary>
    ''' There is no setter; the flag changes only through Z or the constructors.
    ''' </summary>
    Public ReadOnly Property HasElevation() As Boolean
        Get
            Return _HasElevation
        End Get
    End Property
    Private _HasElevation As Boolean

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Writes the fields directly rather than through Z, which leaves the point in the no-elevation
    ''' state with Z at -909090.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _Z = -909090
        _HasElevation = False
    End Sub

    ''' <summary>
    ''' Copy Constructor
    ''' </summary>
    ''' <param name="pvoPoint3D"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pvoPoint3D As GPoint3D)
        ' The source's id is not copied, so the copy has id -1. Z is copied only when the source
        ' has elevation; otherwise the -909090 set by New() stays.
        Me.New()
        Me.X = pvoPoint3D.X
        Me.Y = pvoPoint3D.Y
        If pvoPoint3D.HasElevation Then Me.Z = pvoPoint3D.Z
    End Sub

    ''' <summary>
    ''' Convienience method to support vb collection
    ''' </summary>
    ''' <param name="pvdX"></param>
    ''' <param name="pvdY"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pvdX As Double, ByVal pvdY As Double)
        ' Z stays at -909090, so the point has no elevation.
        Me.New()
        Me.X = pvdX
        Me.Y = pvdY
    End Sub

    ''' <summary>
    ''' Convienience method to support vb collection
    ''' </summary>
    ''' <param name="pvdX"></param>
    ''' <param name="pvdY"></param>
    ''' <param name="pvdZ"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pvdX As Double, ByVal pvdY As Double, ByVal pvdZ As Double)
        Me.New()
        Me.X = pvdX
        Me.Y = pvdY
        ' An exact 0 is treated as no height. New(10, 20, 0) gives Z = -909090 and HasElevation
        ' False, while New(10, 20, 0.5) keeps 0.5.
        If pvdZ = 0.0# Then
            Me.Z = -909090
        Else
            Me.Z = pvdZ
        End If
    End Sub

#End Region

#Region "Methods: General"

    ''' <summary>
    ''' Generates an unformatted string version of the Point. Ex. 1500.23 2000.98 100.4
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Dim lsReturnString As String
        Try
            'Y first (northing)
            lsReturnString = MyBase.ToString
            ' A point without elevation prints the marker: X=1, Y=2 with no height gives "2 1
            ' -909090". GPointList3D's string constructor reads this back as no elevation.
            lsReturnString = lsReturnString & " " & Me.Z.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Return lsReturnString
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
#End Region

#Region "Methods: KML"

    ''' <summary>
    ''' KML - converts the local coordinate system to a KML Point object
    ''' </summary>
    ''' <param name="pvoDocumentProperties"></param>
    ''' <remarks></remarks>
    Public Function ToKml(ByVal pvoDocumentProperties As GDocumentProperties) As KCoordinates
        ' Declared without Overrides, so it hides GPoint2D.ToKml. A call through a GPoint2D-typed
        ' reference runs the 2D version, which always sends -909090 as the height.
        Try
            'Prolat
            Dim lvdX, lvdY, lvdZ As Double
            Dim pvsWgs84Datum As String
            pvsWgs84Datum = "WGS84"
            Dim lvoProlat As New Utilities.ProLat.ProLatAPI
            Dim laDefn, laOut As Integer
            Dim lvsUnit As String
            'setup Local System for ProLat
            Select Case pvoDocumentProperties.Units
                Case CGIGL.LinearUnitsEnum.feet
                    lvsUnit = "f"
                Case CGIGL.LinearUnitsEnum.meters
                    lvsUnit = "m"
                Case Else
                    lvsUnit = "x"
            End Select
            Select Case pvoDocumentProperties.CoordinateReferenceSystem
                Case CGIGL.CoordinateReferenceSystemEnum.UniversalTransverseMercator
                    ' Same hemisphere rule as GPoint2D: NORTH sends False and any other value
                    ' sends True.
                    If pvoDocumentProperties.HemisphereNS = CGIGL.Hemisphere_NS_Enum.NORTH Then
                        laDefn = lvoProlat.DefineUTM(pvsWgs84Datum, pvoDocumentProperties.Zone, False, lvsUnit)
                    Else
                        laDefn = lvoProlat.DefineUTM(pvsWgs84Datum, pvoDocumentProperties.Zone, True, lvsUnit)
                    End If
                Case CGIGL.CoordinateReferenceSystemEnum.StatePlane
                    laDefn = lvoProlat.DefineStatePlane(pvsWgs84Datum, pvoDocumentProperties.Zone, lvsUnit)
                Case CGIGL.CoordinateReferenceSystemEnum.BritishNationalGrid
                    laDefn = lvoProlat.DefineBNG()
                Case Else
                    Throw New Exception("Error: unsupported Coordinate Reference System GPoint3D.ToKml: ")
            End Select
            'define latlong
            laOut = lvoProlat.DefineLatLong(pvsWgs84Datum)

            'set values for conversion
            'N first
            lvdX = Me.X
            lvdY = Me.Y
            ' ProLat receives 0 rather than the -909090 marker when no height is set.
            If Me.HasElevation = True Then
                lvdZ = Me.Z
            Else
                lvdZ = 0.0#
            End If

            'convert
            laOut = lvoProlat.Convert(laDefn, laOut, lvdX, lvdY, lvdZ)

            'set values for kml
            Dim loCoordinate As KCoordinates
            ' When a height exists, the KML coordinate takes whatever lvdZ holds after Convert;
            ' otherwise it takes -909090.
            If Me.HasElevation Then
                loCoordinate = New KCoordinates(lvdX, lvdY, lvdZ, "E", "N")
            Else
                loCoordinate = New KCoordinates(lvdX, lvdY, -909090, "E", "N")
            End If
            ToKml = loCoordinate
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region

#Region "Methods: WKT"

    Public Function ToWKT() As String
        Try
            ' Also hides GPoint2D.ToWKT. The height is written as stored, so a point without
            ' elevation gives, for example, "POINT Z (1 2 -909090)".
            Return "POINT Z (" & Me.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & Me.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & Me.Z.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region

End Class
