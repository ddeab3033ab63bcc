' Represents a straight segment between two GPoint4D points that carry stations, and implements
' ICoordGeom. Callers set Start, End and Length, and Length is stored rather than derived from the
' points. ToPolyLine4D stamps the start station from a running station and advances that station
' by Length, so calling it on consecutive segments gives them consecutive stations. ToPoint4D
' interpolates position along the segment and takes elevation from a vertical profile, while the
' KML, LandXML and 3D polyline methods only convert the two endpoints.
Option Strict Off
Option Explicit On

<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GLine
  Implements dalnoNex.Xml.gIGL.ICoordGeom

#Region "Private Data"
  Dim _dir As Double = 0
  Dim _End As GPoint4D
  Dim _Length As Double = 0
  Dim _Start As GPoint4D = Nothing
#End Region

#Region "Public Properties"
  Public Property dir() As Double
    Get
      dir = _dir
    End Get
    Set(ByVal Value As Double)
      _dir = Value
    End Set
  End Property

  Public Property [End]() As GPoint4D Implements ICoordGeom.End
    Get
      [End] = _End
    End Get
    Set(ByVal Value As GPoint4D)
      _End = Value
    End Set
  End Property
#End Region

#Region "Contructors and Destructors"
#End Region

#Region "Public Functions"
  ''' <summary>
  ''' Returns True when either endpoint's station lies between pvdStation and pvdNextStation
  ''' inclusive, and passes that station back. The start is tested first, so it wins when both
  ''' endpoints match. When neither matches, the ByRef argument keeps the value the caller passed.
  ''' </summary>
  Public Function IncludesEndpoint(ByVal pvdStation As Double, ByVal pvdNextStation As Double, ByRef prdInflectionPointStation As Double) As Boolean Implements ICoordGeom.IncludesEndpoint
    Try
      ' Widening the range by 1e-9 on each side lets a station that differs from a bound only by
      ' rounding still match. Example: bounds 100 and 200 give 99.999999999 to 200.000000001, so a
      ' start station of 200 returns True with 200.
      Dim lrdStationStart As Double = pvdStation - 0.000000001
      Dim lrdStationEnd As Double = pvdNextStation + 0.000000001


      If (Me.Start.Station >= lrdStationStart) And _
            (Me.Start.Station <= lrdStationEnd) Then
        prdInflectionPointStation = Me.Start.Station
        IncludesEndpoint = True
        Exit Function
      End If

      If (Me.End.Station >= lrdStationStart) And _
            (Me.End.Station <= lrdStationEnd) Then
        prdInflectionPointStation = Me.End.Station
        IncludesEndpoint = True
        Exit Function
      End If

      IncludesEndpoint = False
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Function
#End Region

#Region "Public Properties"
  Public Property Length() As Double
    Get
      Length = _Length
    End Get
    Set(ByVal Value As Double)
      _Length = Value
    End Set
  End Property

  Public Property Start() As GPoint4D Implements ICoordGeom.Start
    Get
      Start = _Start
    End Get
    Set(ByVal Value As GPoint4D)
      _Start = Value
    End Set
  End Property
#End Region

#Region "Constructors"
  Public Sub New()
    MyBase.New()
  End Sub
#End Region

#Region "Kml"
  Public Function ToKml(ByRef proFolder As dalnoNex.Xml.KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties) As dalnoNex.Xml.KML.KLineString Implements ICoordGeom.ToKml
    Try
      Dim lroLineString As New dalnoNex.Xml.KML.KLineString
      Dim larKCoord As dalnoNex.Xml.KML.KCoordinates = Me.Start.ToKml(pvoDocumentProperties)
      Dim lroStartPt As New dalnoNex.Xml.KML.KPoint(larKCoord)
      lroLineString.Add(lroStartPt)
      Dim larEndCoord As dalnoNex.Xml.KML.KCoordinates = Me.End.ToKml(pvoDocumentProperties)
      Dim lroEndPt As New dalnoNex.Xml.KML.KPoint(larEndCoord)
      lroLineString.Add(lroEndPt)
      ToKml = lroLineString
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Function
#End Region

#Region "XML"
  ''' <summary>
  ''' Writes a Line element with the length attribute in invariant culture, then Start and End
  ''' elements holding each endpoint's GPoint3D text. Both endpoints must be set, since ToString is
  ''' called on each.
  ''' </summary>
  Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter) Implements ICoordGeom.ToLandXml
    Try
      proXmlTextWriter.ElementStart("Line")

      proXmlTextWriter.AttributeString("length", Length.ToString(System.Globalization.CultureInfo.InvariantCulture))  'required

      proXmlTextWriter.ElementString("Start", CType(Me.Start, GPoint3D).ToString) 'Required
      proXmlTextWriter.ElementString("End", CType(Me.End, GPoint3D).ToString) 'Required

      proXmlTextWriter.ElementEnd()
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Sub
#End Region

  ''' <summary>
  ''' Interpolates X and Y by the share of Length that Station lies past the start station, and
  ''' takes Z from the profile element containing Station. Example: Start (0, 0) at station 100, End
  ''' (30, 40), Length 50 and Station 125 give a fraction of 0.5 and the point (15, 20) at station
  ''' 125.
  ''' </summary>
  Public Function ToPoint4D(ByVal Station As Double, ByRef VertProf As GVerticalProfile) As GPoint4D Implements ICoordGeom.ToPoint4D
    Try

      Dim lvdFractionOfLine As Double = (Station - Start.Station) / Length
      Dim X_Delta As Double = (Me.End.X - Start.X) * lvdFractionOfLine
      Dim Y_Delta As Double = (Me.End.Y - Start.Y) * lvdFractionOfLine
      Dim viProfIndex As Integer
      ' Z stays -909090 when the profile does not contain Station, the same value GPoint's
      ' parameterless constructor gives an unset altitude.
      Dim Z As Double = -909090
      If VertProf.StationInProfile(Station, viProfIndex) Then
        Z = CType(VertProf.Items(viProfIndex), IVertGeom).ElevationAtStation(Station)
      End If
      ToPoint4D = New GPoint4D(Start.X + X_Delta, Start.Y + Y_Delta, Z, Station)

    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Copies only X, Y and Z of the two endpoints into new GPoint3D objects; stations are dropped
  ''' and no points are added in between.
  ''' </summary>
  Public Function ToPolyLine3D() As GPolyLine3D Implements ICoordGeom.ToPolyLine3D
    Try
      Dim lroPolyLine As New GPolyLine3D

      Dim lroStartPoint As New GPoint3D(Me.Start.X, Me.Start.Y, Me.Start.Z)
      lroPolyLine.Add(lroStartPoint)

      Dim lroEndPoint As New GPoint3D(Me.End.X, Me.End.Y, Me.End.Z)
      lroPolyLine.Add(lroEndPoint)

      ToPolyLine3D = lroPolyLine
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Builds the start point, then evenly spaced interior points when InVerticalProfile is True and
  ''' Length exceeds 1, then the end point. It writes prdStation into Start.Station first and adds
  ''' Length to prdStation at the end. End.Station is read but not set here, so it must already hold
  ''' the matching value for the interior stations to be right.
  ''' </summary>
  Public Function ToPolyLine4D(ByRef prdStation As Double, ByVal InVerticalProfile As Boolean) As GPolyLine4D Implements ICoordGeom.ToPolyLine4D
    Try
      Dim x As Integer
      Dim lroPolyLine As New GPolyLine4D
      Start.Station = prdStation


      lroPolyLine.Add(CType(Me.Start, GPoint3D))

      If InVerticalProfile And Me.Length > 1 Then
        Dim lrdDz As Double : lrdDz = 0
        Dim lrdDstation As Double
        Dim lrdZ As Double = 0
        Dim lriNumberSegments As Integer

        ' Each step is the endpoint difference divided by this count. Example: if the count is 4
        ' for (0, 0) to (40, 0) with stations 0 to 40, X and station step by 10, and the loop adds
        ' points at 10, 20 and 30.
        lriNumberSegments = CGIGL.NumberOfLineSegments(Me.Length)
        Dim lrDx As Double = (Me.End.X - Start.X) / lriNumberSegments
        Dim lrDy As Double = (Me.End.Y - Start.Y) / lriNumberSegments
        If Start.HasElevation Then lrdDz = (Me.End.Elevation - Start.Elevation) / lriNumberSegments

        lrdDstation = (Me.End.Station - Start.Station) / lriNumberSegments
        Dim lrXi As Double = Start.X + lrDx
        Dim lrYi As Double = Start.Y + lrDy
        If Start.HasElevation Then lrdZ = Start.Elevation + lrdDz
        Dim lrStationi As Double = Start.Station + lrdDstation

        ' Stops one short of the count because the start and end points are added outside the
        ' loop; a count of 1 adds no interior points.
        For x = 1 To lriNumberSegments - 1
          Dim lroPoint As GPoint4D
          If Start.HasElevation Then
            lroPoint = New GPoint4D(lrXi, lrYi, lrdZ, lrStationi)
          Else
            lroPoint = New GPoint4D(lrXi, lrYi)
            lroPoint.Station = lrStationi
          End If

          lroPolyLine.Add(CType(lroPoint, GPoint3D))

          lrXi = lrXi + lrDx
          lrYi = lrYi + lrDy
          If Start.HasElevation Then lrdZ = lrdZ + lrdDz
          lrStationi = lrStationi + lrdDstation
        Next
      End If

      'add the endPoint
      lroPolyLine.Add(CType(Me.End, GPoint3D))


      'Update Station
      prdStation = CDbl(prdStation + Length)

      'return value equals function name
      ToPolyLine4D = lroPolyLine


    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try

  End Function

End Class
