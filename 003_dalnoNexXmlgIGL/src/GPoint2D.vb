' Holds one planar point with an integer id and X/Y values, where East and North read and write
' the same two fields as X and Y. The point can be rendered three ways. ToString puts northing
' first ("Y X"). ToWKT puts easting first as a WKT POINT. ToKml projects the point through the
' ProLat API into a KCoordinates, using the document's units and coordinate reference system.
' Every method wraps any exception in a new Exception whose message is prefixed with the declaring
' type and method name, so only the original message text reaches the caller.
Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices
Imports dalnoNex.Xml.KML


<GuidAttribute("5816B167-9236-4b67-B4A1-9D40544A23F0")> _
<ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GPoint2D

#Region "Declarations"

    ''' <summary>
    ''' Callers use this to find the point; GPoint3Ds.IndexOf matches on it. The default constructor
    ''' starts it at -1.
    ''' </summary>
    Public Property id() As Integer
        Set(ByVal Value As Integer)
            _id = Value
        End Set
        Get
            Return _id
        End Get
    End Property
    Private _id As Integer

    Public Property X() As Double
        Set(ByVal Value As Double)
            _X = Value
        End Set
        Get
            Return _X
        End Get
    End Property
    Private _X As Double

    ''' <summary>
    ''' Alias of X over the shared _X field, so setting East changes X and setting X changes East.
    ''' </summary>
    Public Property East() As Double
        Set(ByVal Value As Double)
            _X = Value
        End Set
        Get
            Return _X
        End Get
    End Property

    Public Property Y() As Double
        Set(ByVal Value As Double)
            _Y = Value
        End Set
        Get
            Return _Y
        End Get
    End Property
    Private _Y As Double

    ''' <summary>
    ''' Alias of Y over the shared _Y field.
    ''' </summary>
    Public Property North() As Double
        Set(ByVal Value As Double)
            _Y = Value
        End Set
        Get
            Return _Y
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Every other constructor chains here, so a new point starts with id -1 and both coordinates
    ''' at 0.
    ''' </summary>
    Public Sub New()
        _id = -1
        _X = 0
        _Y = 0
    End Sub

    ''' <summary>
    ''' Takes X (easting) and then Y (northing); the id keeps its -1 default.
    ''' </summary>
    Public Sub New(ByVal pvdX As Double, ByVal pvdY As Double)
        Me.New()
        Me.X = pvdX
        Me.Y = pvdY
    End Sub

#End Region

#Region "Methods: General"

    ''' <summary>
    ''' generates an unformatted string version of the Point
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' For X=100.5 and Y=200 the result is "200 100.5". The invariant culture keeps '.' as the
        ' decimal separator whatever the machine's locale.
        Dim lsReturnString As String
        Try
            'Y (northing) first
            lsReturnString = Me.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & Me.X.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Return lsReturnString
        Catch ex As Exception
            ' The replacement exception carries only the prefixed message text; the original
            ' exception object is not attached to it.
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function


#End Region

#Region "Methods: KML"

    ''' <summary>
    ''' KML - converts the local coordinate system to KML Point object
    ''' </summary>
    ''' <param name="pvoDocumentProperties"></param>
    ''' <remarks></remarks>
    Public Function ToKml(ByVal pvoDocumentProperties As GDocumentProperties) As KCoordinates
        Try
            'Prolat
            Dim lvdX, lvdY, lvdZ As Double
            ' Both the projected definition and the lat/long target are built on this same datum
            ' string.
            Dim pvsWgs84Datum As String
            pvsWgs84Datum = "WGS84"
            Dim lvoProlat As New Utilities.ProLat.ProLatAPI
            Dim laDefn, laOut As Integer
            Dim lvsUnit As String
            'setup Local System for Prolat
            Select Case pvoDocumentProperties.Units
                ' Units map to ProLat's unit letter: feet becomes "f", meters becomes "m", and any
                ' other value becomes "x".
                Case CGIGL.LinearUnitsEnum.feet
                    lvsUnit = "f"
                Case CGIGL.LinearUnitsEnum.meters
                    lvsUnit = "m"
                Case Else
                    lvsUnit = "x"
            End Select
            Select Case pvoDocumentProperties.CoordinateReferenceSystem
                Case CGIGL.CoordinateReferenceSystemEnum.UniversalTransverseMercator
                    ' The hemisphere argument is True for any HemisphereNS other than NORTH, so
                    ' NORTH sends False and every other value sends True.
                    laDefn = lvoProlat.DefineUTM(pvsWgs84Datum, pvoDocumentProperties.Zone, pvoDocumentProperties.HemisphereNS <> CGIGL.Hemisphere_NS_Enum.NORTH, lvsUnit)
                Case CGIGL.CoordinateReferenceSystemEnum.StatePlane
                    laDefn = lvoProlat.DefineStatePlane(pvsWgs84Datum, pvoDocumentProperties.Zone, lvsUnit)
                Case CGIGL.CoordinateReferenceSystemEnum.BritishNationalGrid
                    ' British National Grid is defined without the datum, zone or unit arguments.
                    laDefn = lvoProlat.DefineBNG()
                Case Else
                    ' This is thrown inside the Try, so the Catch below wraps it again and it
                    ' arrives prefixed with the type and method name.
                    Throw New Exception("Error: unsupported Coordinate Reference System : GPoint2d.ToKml")
            End Select
            'define latlong
            laOut = lvoProlat.DefineLatLong(pvsWgs84Datum)

            'set values for conversion
            'N first
            lvdX = Me.X
            lvdY = Me.Y
            lvdZ = 0 'set to 0 for default

            'convert
            laOut = lvoProlat.Convert(laDefn, laOut, lvdX, lvdY, lvdZ)
            'set values for kml
            Dim loCoordinate As KCoordinates
            ' The values left in lvdX and lvdY after Convert are passed as the east and north
            ' values. The height argument is -909090, the value GPoint3D's Z setter treats as no
            ' elevation. Convert's return overwrites laOut but is not checked.
            loCoordinate = New KCoordinates(lvdX, lvdY, -909090, "E", "N")
            ToKml = loCoordinate
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function


#End Region

#Region "Methods: WKT"

    Public Function ToWKT() As String
        Try
            ' WKT order is X then Y, the reverse of ToString. For example, X=100.5 and Y=200 give
            ' "POINT (100.5 200)".
            Return "POINT (" & Me.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & Me.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region

End Class
