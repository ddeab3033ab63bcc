Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports dalnoNex.Xml.KML
Imports dalnoNex.Xml.TextWriter

''' <summary>
''' A transition spiral given by start, PI and end points, its length and its radius at each end
''' (-1 for an infinite radius, CGIGL.RADIUS_INFINITE). The curvature changes linearly along the
''' length (a clothoid); the start tangent runs from Start towards PI. Start, PI and End begin as
''' Nothing and must be set before any geometry method is called.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GSpiral
    Implements ICoordGeom

    Public Sub New()
        MyBase.New()
        _Start = Nothing
        _PI = Nothing
        _End = Nothing
    End Sub

    Private _chord As Double = 0
    Public Property chord() As Double
        Get
            Return Me._chord
        End Get
        Set(ByVal Value As Double)
            Me._chord = Value
        End Set
    End Property

    Private _length As Double = 0
    Public Property Length() As Double
        Get
            Return Me._length
        End Get
        Set(ByVal Value As Double)
            Me._length = Value
        End Set
    End Property

    Private _PI As GPoint4D
    Public Property PI() As GPoint4D
        Get
            Return Me._PI
        End Get
        Set(ByVal Value As GPoint4D)
            Me._PI = Value
        End Set
    End Property

    Private _radiusEnd As Double = CGIGL.RADIUS_INFINITE
    Public Property radiusEnd() As Double
        Get
            Return Me._radiusEnd
        End Get
        Set(ByVal Value As Double)
            Me._radiusEnd = Value
        End Set
    End Property

    Private _radiusStart As Double = CGIGL.RADIUS_INFINITE
    Public Property radiusStart() As Double
        Get
            Return Me._radiusStart
        End Get
        Set(ByVal Value As Double)
            Me._radiusStart = Value
        End Set
    End Property

    Private _rotation As CGIGL.RotationDirectionEnum = CGIGL.RotationDirectionEnum.CLOCKWISE
    Public Property rotation() As CGIGL.RotationDirectionEnum
        Get
            Return Me._rotation
        End Get
        Set(ByVal Value As CGIGL.RotationDirectionEnum)
            Me._rotation = Value
        End Set
    End Property

    Private _spiType As String = ""
    Public Property spiType() As String
        Get
            Return Me._spiType
        End Get
        Set(ByVal Value As String)
            Me._spiType = Value
        End Set
    End Property

    Private _Start As GPoint4D
    Public Property Start() As GPoint4D Implements ICoordGeom.Start
        Get
            Return Me._Start
        End Get
        Set(ByVal Value As GPoint4D)
            Me._Start = Value
        End Set
    End Property

    Private _End As GPoint4D
    Public Property [End]() As GPoint4D Implements ICoordGeom.End
        Get
            Return Me._End
        End Get
        Set(ByVal Value As GPoint4D)
            Me._End = Value
        End Set
    End Property

    Public Function IncludesEndpoint(ByVal pvdStation As Double, ByVal pvdNextStation As Double, ByRef prdInflectionPointStation As Double) As Boolean Implements ICoordGeom.IncludesEndpoint
        Try
            Dim ldStaA As Double = pvdStation - 0.000000001
            Dim ldStaB As Double = pvdNextStation + 0.000000001
            If Start.Station >= ldStaA And Start.Station <= ldStaB Then
                prdInflectionPointStation = Start.Station
                Return True
            End If
            If [End].Station >= ldStaA And [End].Station <= ldStaB Then
                prdInflectionPointStation = [End].Station
                Return True
            End If
            Return False
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Function

    Public Function ToKml(ByRef proFolder As dalnoNex.Xml.KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties) As KLineString Implements ICoordGeom.ToKml
        Try
            Dim MyPolyLine3D As GPolyLine3D = Me.ToPolyLine3D
            Return MyPolyLine3D.ToKml(pvoDocumentProperties)
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Function

    Public Sub ToLandXml(ByRef proXmlTextWriter As CXmlTextWriter) Implements ICoordGeom.ToLandXml
        Try
            ' Attributes come before the Start, PI and End children. An infinite radius (-1) is
            ' written as INF.
            proXmlTextWriter.ElementStart("Spiral")
            proXmlTextWriter.AttributeString("length", Length.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.AttributeString("radiusEnd", dalnoNex.Xml.LandXML.ILandXML.RadiusToString(radiusEnd))
            proXmlTextWriter.AttributeString("radiusStart", dalnoNex.Xml.LandXML.ILandXML.RadiusToString(radiusStart))
            proXmlTextWriter.AttributeString("rot", dalnoNex.Xml.LandXML.ILandXML.RotationToString(rotation))
            proXmlTextWriter.AttributeString("spiType", spiType)
            proXmlTextWriter.AttributeString("chord", chord.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.ElementString("Start", Start.ToString)
            proXmlTextWriter.ElementString("PI", PI.ToString)
            proXmlTextWriter.ElementString("End", [End].ToString)
            proXmlTextWriter.ElementEnd()
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Output points are Start, then the interior points, then End. Interior points carry only X
    ''' and Y. A zero length gives an empty polyline.
    ''' </summary>
    Public Function ToPolyLine3D() As GPolyLine3D Implements ICoordGeom.ToPolyLine3D
        Try
            Dim polyline3d As New GPolyLine3D
            If Me.Length = 0 Then Return polyline3d
            Dim lnumOfSegments As Int32 = Me.NumberOfSegments
            Dim lX, lY As Double
            polyline3d.PointList3D.Add(Me.Start)
            For piCounter As Int32 = 1 To lnumOfSegments - 1
                Me.PointAtLength(Me.Length * piCounter / lnumOfSegments, lX, lY)
                polyline3d.PointList3D.Add(New GPoint3D(lX, lY))
            Next
            polyline3d.PointList3D.Add(Me.End)
            Return polyline3d
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' prdStation is ByRef and is advanced by this spiral's length, so the caller can chain
    ''' elements. Interior stations step by arc length from prdStation.
    ''' </summary>
    Public Function ToPolyLine4D(ByRef prdStation As Double, ByVal InVerticalProfile As Boolean) As GPolyLine4D Implements ICoordGeom.ToPolyLine4D
        Try
            Dim polyline4d As New GPolyLine4D
            If Me.Length = 0 Then Return polyline4d
            Dim lnumOfSegments As Int32 = Me.NumberOfSegments
            Dim lX, lY, ldLength As Double
            Dim p4d As GPoint4D
            polyline4d.PointList4D.Add(Me.Start)
            For piCounter As Int32 = 1 To lnumOfSegments - 1
                ldLength = Me.Length * piCounter / lnumOfSegments
                Me.PointAtLength(ldLength, lX, lY)
                p4d = New GPoint4D(lX, lY)
                p4d.Station = prdStation + ldLength
                polyline4d.PointList4D.Add(p4d)
            Next
            polyline4d.PointList4D.Add(Me.End)
            prdStation = prdStation + Length
            Return polyline4d
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Z stays -909090 when the station lies in no profile element. VertProf is required.
    ''' </summary>
    Public Function ToPoint4D(ByVal Station As Double, ByRef VertProf As GVerticalProfile) As GPoint4D Implements ICoordGeom.ToPoint4D
        Try
            Dim X, Y As Double
            Dim Z As Double = -909090
            Me.PointAtLength(Station - Me.Start.Station, X, Y)
            Dim i As Int32
            If VertProf.StationInProfile(Station, i) Then
                Z = CType(VertProf.Items.Item(i), IVertGeom).ElevationAtStation(Station)
            End If
            Return New GPoint4D(X, Y, Z, Station)
        Catch Ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ":" & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Direction of the start tangent, from Start towards PI, as CGIGL.ComputeAngle gives it.
    ''' </summary>
    Public ReadOnly Property InitialAngle() As Double
        Get
            Return CGIGL.ComputeAngle(Me.Start.X, Me.Start.Y, Me.PI.X, Me.PI.Y)
        End Get
    End Property

    ''' <summary>
    ''' Curvature (1 / radius) at pvdLength along the spiral, signed positive to the left
    ''' (counter-clockwise). An infinite radius has curvature 0.
    ''' </summary>
    Private Function Curvature(ByVal pvdLength As Double) As Double
        Dim ldStart As Double = 0
        Dim ldEnd As Double = 0
        If Me.radiusStart <> CGIGL.RADIUS_INFINITE And Me.radiusStart <> 0 Then ldStart = 1 / Me.radiusStart
        If Me.radiusEnd <> CGIGL.RADIUS_INFINITE And Me.radiusEnd <> 0 Then ldEnd = 1 / Me.radiusEnd
        Dim ldCurvature As Double = ldStart + (ldEnd - ldStart) * pvdLength / Me.Length
        If Me.rotation = CGIGL.RotationDirectionEnum.CLOCKWISE Then ldCurvature = -ldCurvature
        Return ldCurvature
    End Function

    ''' <summary>
    ''' Tangent direction at pvdLength: the start direction plus the integral of the curvature.
    ''' </summary>
    Private Function Heading(ByVal pvdLength As Double) As Double
        Return Me.InitialAngle + (Me.Curvature(0) + Me.Curvature(pvdLength)) / 2 * pvdLength
    End Function

    ''' <summary>
    ''' Integrates the tangent direction from Start over pvdLength by Simpson's rule.
    ''' </summary>
    Private Sub PointAtLength(ByVal pvdLength As Double, ByRef prdX As Double, ByRef prdY As Double)
        Dim liSteps As Int32 = 2 * (1 + CInt(Math.Abs(pvdLength)))
        Dim ldStep As Double = pvdLength / liSteps
        Dim ldSumX As Double = Math.Cos(Me.Heading(0)) + Math.Cos(Me.Heading(pvdLength))
        Dim ldSumY As Double = Math.Sin(Me.Heading(0)) + Math.Sin(Me.Heading(pvdLength))
        Dim ldWeight As Double
        For i As Int32 = 1 To liSteps - 1
            If i Mod 2 = 1 Then ldWeight = 4 Else ldWeight = 2
            ldSumX = ldSumX + ldWeight * Math.Cos(Me.Heading(i * ldStep))
            ldSumY = ldSumY + ldWeight * Math.Sin(Me.Heading(i * ldStep))
        Next
        prdX = Me.Start.X + ldSumX * ldStep / 3
        prdY = Me.Start.Y + ldSumY * ldStep / 3
    End Sub

    ''' <summary>
    ''' Segments are sized as for a circular curve of the spiral's sharpest radius; a spiral whose
    ''' radii are both infinite is split like a line.
    ''' </summary>
    Private Function NumberOfSegments() As Int32
        Dim ldRadius As Double = -1
        If Me.radiusStart > 0 Then ldRadius = Me.radiusStart
        If Me.radiusEnd > 0 And (ldRadius < 0 Or Me.radiusEnd < ldRadius) Then ldRadius = Me.radiusEnd
        If ldRadius < 0 Then Return CGIGL.NumberOfLineSegments(Me.Length)
        Return 1 + CInt(Me.Length / CGIGL.ComputeChord(ldRadius, CGIGL.MAX_ARC_DEVIATION_METERS))
    End Function

End Class
