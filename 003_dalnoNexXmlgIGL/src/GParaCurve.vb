' Models a parabolic vertical curve centred on Station and Elevation, with half of Length on each
' side, and implements IVertGeom so a profile can ask it for elevations. The grade setters derive
' the start and end elevations and the quadratic coefficient from whatever Elevation, Length and
' GradeIn hold at that moment. Set Station, Elevation and Length first, then GradeIn (directly or
' through StartPVI), then GradeOut (directly or through EndPVI). Changing an input later leaves
' the derived values unchanged until the grades are set again.
Option Strict Off
Option Explicit On

<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GParaCurve
  Implements dalnoNex.Xml.gIGL.IVertGeom

#Region "Private Data"
  ''' <summary>
  ''' _a, _ElevationStart and _ElevationEnd are never assigned directly; they hold results computed
  ''' by the GradeIn and GradeOut setters.
  ''' </summary>
  Private _a As Double = 0
  Private _Elevation As Double = 0
  Private _ElevationStart As Double = 0
  Private _ElevationEnd As Double = 0
  Private _GradeIn As Double = 0
  Private _GradeOut As Double = 0
  Private _Length As Double = 0
  Private _Station As Double = 0
#End Region

#Region "Public Properties"

  Public ReadOnly Property a() As Double
    Get
      a = _a
    End Get
  End Property

  Public ReadOnly Property b() As Double
    Get
      b = _GradeIn
    End Get
  End Property

  Public Property Elevation() As Double
    Get
      Elevation = _Elevation
    End Get
    Set(ByVal Value As Double)
      _Elevation = Value
    End Set
  End Property

  Public ReadOnly Property ElevationStart() As Double Implements IVertGeom.ElevationStart
    Get
      Try
        ElevationStart = _ElevationStart
      Catch ex As Exception
        Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
      End Try
    End Get
  End Property

  Public ReadOnly Property ElevationEnd() As Double Implements IVertGeom.ElevationEnd
    Get
      Try
        ElevationEnd = _ElevationEnd
      Catch ex As Exception
        Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
      End Try
    End Get
  End Property

  Public Property GradeIn() As Double
    Get
      GradeIn = _GradeIn
    End Get
    Set(ByVal Value As Double)
      Try
        _GradeIn = Value
        ' Projects back half the length along the incoming grade. Example: Elevation 50, Length
        ' 200 and GradeIn 0.02 give 50 - 0.02 * 100 = 48.
        _ElevationStart = _Elevation - _GradeIn * (_Length / 2)
      Catch ex As Exception
        Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
      End Try
    End Set
  End Property

  Public Property GradeOut() As Double
    Get
      GradeOut = _GradeOut
    End Get
    Set(ByVal Value As Double)
      Try
        _GradeOut = Value
        _ElevationEnd = _Elevation + _GradeOut * (_Length / 2)
        ' a is half the grade change per unit length, so the slope 2ax + b runs from GradeIn at
        ' the start to GradeOut at the end. Continuing the example with GradeOut -0.02,
        ' ElevationEnd is 50 - 2 = 48 and a is -0.04 / 400 = -0.0001.
        _a = (_GradeOut - _GradeIn) / (_Length * 2)
      Catch ex As Exception
        Throw New Exception("Error in GradeOut.Set():" & ex.Message)
      End Try
    End Set
  End Property

  Public Property Length() As Double
    Get
      Length = _Length
    End Get
    Set(ByVal Value As Double)
      _Length = Value
    End Set
  End Property

  Public Property Station() As Double
    Get
      Station = _Station
    End Get
    Set(ByVal Value As Double)
      _Station = Value
    End Set
  End Property

  Public ReadOnly Property StationStart() As Double Implements IVertGeom.StationStart
    Get
      Try
        If _Length > 0 Then
          ' Only a positive Length moves the start back from Station; a zero or negative Length
          ' makes the curve start and end at Station.
          StationStart = _Station - _Length / 2
        Else
          StationStart = _Station
        End If
      Catch ex As Exception
        Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
      End Try
    End Get
  End Property

  Public ReadOnly Property StationEnd() As Double Implements IVertGeom.StationEnd
    Get
      Try
        If _Length > 0 Then
          StationEnd = _Station + Length / 2
        Else
          StationEnd = _Station
        End If
      Catch ex As Exception
        Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
      End Try
    End Get
  End Property
#End Region

#Region "Constructors"
  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal pvsText As String, ByVal Length As Double)
    Me.New()
    Try
      ' Expects "station elevation" separated by blanks or tabs, the form ToString writes.
      ' Text with one number fails on the missing second field. Values convert using the
      ' invariant culture, as ToLandXml writes them.
      Dim larString() As String = pvsText.Trim.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
      If larString(0).Trim <> "" Then _Station = Double.Parse(larString(0), System.Globalization.CultureInfo.InvariantCulture)
      If larString(1).Trim <> "" Then _Elevation = Double.Parse(larString(1), System.Globalization.CultureInfo.InvariantCulture)
      _Length = Length
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Sub
#End Region

#Region "Public Functions"
  ''' <summary>
  ''' Sets GradeIn to the straight grade from the previous point to this one, which also recomputes
  ''' ElevationStart through the setter. Station, Elevation and Length must already be set.
  ''' </summary>
  Sub StartPVI(ByVal StationStart As Double, ByVal ElevationStart As Double)
    Try
      Me.GradeIn = (Me.Elevation - ElevationStart) / _
             (Me.Station - StationStart)
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Mirrors StartPVI for the outgoing side. Call it after StartPVI, because the GradeOut setter
  ''' uses GradeIn to compute a.
  ''' </summary>
  Sub EndPVI(ByVal StationEnd As Double, ByVal ElevationEnd As Double)
    Try
      Me.GradeOut = (ElevationEnd - Me.Elevation) / _
             (StationEnd - Me.Station)
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Sub

  Function ParabolicElevation(ByVal x As Double) As Double
    Try
      ' x is the distance from StationStart and b is GradeIn. Continuing the example with
      ' StationStart 900: station 1000 gives x 100 and -1 + 2 + 48 = 49, and station 1100 gives x
      ' 200 and -4 + 4 + 48 = 48, matching ElevationEnd.
      ParabolicElevation = Me.a * x * x + Me.b * x + Me.ElevationStart
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Function

  Public Function ElevationAtStation(ByVal Station As Double) As Double Implements IVertGeom.ElevationAtStation
    Try
      ' Station is not limited to StationStart through StationEnd; outside that range the parabola
      ' is simply extended.
      ElevationAtStation = ParabolicElevation(Station - Me.StationStart)
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' ChangeInGrade equals the absolute second derivative 2a of the parabola, and AverageGrade is
  ''' its slope at mid-curve. Both feed the radius formula (1 + slope²)^1.5 / |second derivative|.
  ''' </summary>
  Function RadiusOfCurvature() As Double
    Try
      ' Equal grades give a change of 0 and an
      ' infinite radius. Example: GradeIn 0.04, GradeOut 0.02 and Length 100 give about 1.00135
      ' / 0.0002 = 5007.
      Dim AverageGrade As Double = Math.Abs(GradeIn + GradeOut) / 2
      Dim ChangeInGrade As Double = Math.Abs(GradeOut - GradeIn) _
                                                            / Length
      RadiusOfCurvature = (1 + (AverageGrade * AverageGrade)) ^ 1.5 / ChangeInGrade
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Formats both numbers in the current culture, whereas ToLandXml and the text constructor use
  ''' the invariant culture.
  ''' </summary>
  Public Overrides Function ToString() As String
    Try
      ToString = Station.ToString & " " & Elevation.ToString
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Function
#End Region

#Region "XML"
  Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
    Try
      proXmlTextWriter.ElementStart("ParaCurve")

      proXmlTextWriter.AttributeString("length", Length.ToString(System.Globalization.CultureInfo.InvariantCulture)) 'Required

      ' Station and elevation are written space-separated in invariant culture, the form the text
      ' constructor parses.
      proXmlTextWriter.AttributeValue(Station.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & Elevation.ToString(System.Globalization.CultureInfo.InvariantCulture)) 'Required

      proXmlTextWriter.ElementEnd()
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Sub
#End Region

End Class
