' Extends GPoint3D with latitude, longitude and altitude tagged by a coordinate reference system.
' Setting Latitude or Longitude switches the system to LatitudeLongitude. The geographic getters
' return stored values only under that system, so one of those two must be set before any of them
' can be read.
Option Strict Off
Option Explicit On

Imports System.Math

<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GPoint
  Inherits GPoint3D

#Region "Private Data"
  Private _CRS As CGIGL.CoordinateReferenceSystemEnum
  Private _zone As Integer
  Private _longitude As Double
  Private _latitude As Double
  Private _altitudeMeters As Double
#End Region

#Region "Public Properties"
  Public Property CoordinateReferenceSystem() As CGIGL.CoordinateReferenceSystemEnum
    Get
      CoordinateReferenceSystem = _CRS
    End Get
    Set(ByVal Value As CGIGL.CoordinateReferenceSystemEnum)
      _CRS = Value
    End Set
  End Property

  Public Property Zone() As Integer
    Get
      Zone = _zone
    End Get
    Set(ByVal Value As Integer)
      _zone = Value
    End Set
  End Property

  Public Property Longitude() As Double
    Get
      ' With NONE the getter throws. With any other system it falls through the Select and returns
      ' 0, the default of an unassigned Double result.
      Select Case _CRS
        Case CGIGL.CoordinateReferenceSystemEnum.LatitudeLongitude
          Longitude = _longitude
        Case CGIGL.CoordinateReferenceSystemEnum.NONE
          Throw New InvalidCastException("Unknown Coordinate Reference System")
      End Select
    End Get
    Set(ByVal Value As Double)
      _longitude = Value
      _CRS = CGIGL.CoordinateReferenceSystemEnum.LatitudeLongitude
    End Set
  End Property

  Public Property Latitude() As Double
    Get
      Select Case _CRS
        Case CGIGL.CoordinateReferenceSystemEnum.LatitudeLongitude
          Latitude = _latitude
        Case CGIGL.CoordinateReferenceSystemEnum.NONE
          Throw New InvalidCastException("Unknown Coordinate Reference System")
      End Select
    End Get
    Set(ByVal Value As Double)
      _latitude = Value
      _CRS = CGIGL.CoordinateReferenceSystemEnum.LatitudeLongitude
    End Set
  End Property

  Public Property AltitudeMeters() As Double
    Get
      Select Case _CRS
        Case CGIGL.CoordinateReferenceSystemEnum.LatitudeLongitude
          AltitudeMeters = _altitudeMeters
        Case CGIGL.CoordinateReferenceSystemEnum.NONE
          Throw New InvalidCastException("Unknown Coordinate Reference System")
      End Select
    End Get
    Set(ByVal Value As Double)
      ' Unlike Latitude and Longitude, this setter does not change the coordinate system, so
      ' setting the altitude alone leaves all three getters unreadable on a new point.
      _altitudeMeters = Value
    End Set
  End Property
#End Region

#Region "Constructors"
  Public Sub New()
    MyBase.New()
    _CRS = CGIGL.CoordinateReferenceSystemEnum.NONE
    _latitude = 0
    _longitude = 0
    _altitudeMeters = -909090
  End Sub

  ''' <summary>
  ''' Sets only the inherited id and coordinates, so the geographic fields keep their type defaults
  ''' instead of the values the parameterless constructor assigns.
  ''' </summary>
  Public Sub New(ByVal pviID As Integer, ByVal pvdX As Double, ByVal pvdY As Double, ByVal pvdZ As Double)
    MyBase.New()
    MyBase.id = pviID : MyBase.X = pvdX : MyBase.Y = pvdY : MyBase.Z = pvdZ
  End Sub
#End Region


End Class
