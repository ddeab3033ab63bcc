Option Strict Off
Option Explicit On

Imports System.Math

''' <summary>
''' Shared constants and geometry helpers. Every helper rethrows failures as a plain Exception whose
''' message starts with the method name, so callers get neither the original exception type nor an
''' inner exception.
''' </summary>
Public Class CGIGL
#Region " Enums "
    Public Enum CoordinateReferenceSystemEnum
        NONE = 0 'NOT PART OF BELLELIA 8 SCHEMA. THE VALUE IS SET WHEN THE XML CONTROL FILE IS PARSED.
        'The following values MUST correspond to that of the XML Schema
        LatitudeLongitude = 1
        UniversalTransverseMercator = 2
        StatePlane = 3
        BritishNationalGrid = 4
    End Enum
    Public Enum Hemisphere_NS_Enum
        NORTH = 0
        SOUTH = 1
    End Enum
    Public Enum Hemisphere_WE_Enum
        EAST = 0
        WEST = 1
    End Enum
    Public Enum LinearUnitsEnum
        meters = 0
        feet = 1
    End Enum
    Public Enum RotationDirectionEnum
        CLOCKWISE = 0
        COUNTER_CLOCKWISE = 1
    End Enum 'RotationDirection
#End Region
    ''' <summary>
    ''' Station tolerance. InProfile subtracts it before testing an item's end, so a station up to
    ''' 1e-9 past the end still matches.
    ''' </summary>
    Public Const DOUBLE_FUDGE_FACTOR As Double = 0.000000001
    Public Const RADIUS_INFINITE As Double = -1

    ''' <summary>
    ''' We are using a chord (line segment) to approximate the shape of an arc.
    ''' This is the maximum perpindicular distance of a chord from an arc.
    ''' </summary>
    Public Const MAX_ARC_DEVIATION_METERS As Double = 0.05 '5cm (i.e., .05 meters ~ 2 inches)


    ''' <summary>
    ''' We are using a series of line segments (chords) to more accurately
    ''' portray of an arc.  This is the maximum distance that any given
    ''' chord can be deviated from its optimal length.
    ''' </summary>
    Public Const MAX_LENGTH_DEVIATION_METERS As Double = 0.005 '.5cm (i.e., .005 meters ~ .25 inches)


#Region " Hemispheres (VB6)"
    Friend Const HEMISPHERE_NORTH As String = "N"
    Friend Const HEMISPHERE_SOUTH As String = "S"
    Friend Const HEMISPHERE_EAST As String = "E"
    Friend Const HEMISPHERE_WEST As String = "W"
#End Region
#Region " XML Namespaces and Elements (VB6)"
    Friend Const xml_ns_belleLia_GeoGraphical_Language As String = "http://schemas.example/gigl/3.5"

    Friend Const element_gigl As String = "gigl"
    Friend Const element_Color As String = "Color"
    Friend Const element_Document As String = "Document"
    Friend Const element_Description As String = "Description"
    Friend Const element_Hidden As String = "Hidden"
    Friend Const element_ID As String = "ID"
    Friend Const element_Entity As String = "Entity"
    Friend Const element_Entities As String = "Entities"
    Friend Const element_EntityType As String = "EntityType"
    Friend Const element_Layer As String = "Layer"
    Friend Const element_Layers As String = "Layers"
    Friend Const element_Locked As String = "Locked"
    Friend Const element_Name As String = "Name"
    Friend Const element_Page As String = "Page"
    Friend Const element_Pages As String = "Pages"
    Friend Const element_PageType As String = "PageType"
    Friend Const element_Properties As String = "Properties"
    Friend Const element_Property As String = "Property"
    Friend Const element_Value As String = "Value"
#End Region

    ''' <summary>
    ''' Computes the direction angle, in radians from 0 up to 2 * PI, of the line
    ''' from the start point to the end point, measured counterclockwise from the X axis.
    ''' </summary>
    ''' <param name="pvdStartPointX">X coord value of start point</param>
    ''' <param name="pvdStartPointY">Y coord value of start point</param>
    ''' <param name="pvdEndPointX">X coord value of end point</param>
    ''' <param name="pvdEndPointY">Y coord value of end point</param>
    Public Shared Function ComputeAngle(ByVal pvdStartPointX As Double, ByVal pvdStartPointY As Double, ByVal pvdEndPointX As Double, ByVal pvdEndPointY As Double) As Double
        Try
            Dim dblAngle As Double

            ' Vertical and horizontal lines are resolved here so that the Atan below never divides
            ' by zero. Coincident points fall into this branch and return 3 * PI / 2.
            If pvdEndPointX = pvdStartPointX Then
                If pvdEndPointY > pvdStartPointY Then
                    dblAngle = PI / 2
                Else
                    dblAngle = 3 * PI / 2
                End If
            ElseIf pvdEndPointY = pvdStartPointY Then
                If pvdEndPointX > pvdStartPointX Then
                    dblAngle = 0
                Else
                    dblAngle = PI
                End If
            Else
                ' Atan only returns -PI/2 to PI/2, so the signs restore the quadrant. Add PI when
                ' the end is left of the start, and add 2 * PI when it is below and to the right.
                ' For (0,0) to (-1,-1), Atan gives PI/4 and the result is 5 * PI / 4.
                dblAngle = System.Math.Atan((pvdEndPointY - pvdStartPointY) / (pvdEndPointX - pvdStartPointX))
                If pvdEndPointY > pvdStartPointY Then
                    If pvdEndPointX < pvdStartPointX Then
                        dblAngle = PI + dblAngle
                    End If
                Else
                    If pvdEndPointX < pvdStartPointX Then
                        dblAngle = PI + dblAngle
                    Else
                        dblAngle = 2 * PI + dblAngle
                    End If
                End If
            End If

            Return dblAngle

        Catch ex As Exception
            Throw New Exception("Error in ComputeAngle:" & ex.Message)
        End Try
    End Function 'ComputeAngle

    ''' <summary>
    ''' ComputeChord returns a chord length that a polyline should use in order
    ''' to represent an arc of a given radius such that the chord does not have a deviation
    ''' greater than pvdDeviation, our global constant.
    ''' To minimize the number of straight line segments we will use to represent an arc,
    ''' we will start with a chord of 1% of the radius.
    ''' </summary>
    ''' <param name="pvdRadius">--> radius of arc</param>
    ''' <param name="pvdDeviation">--> maximum deviation of chord to arc to be allowed</param>
    ''' <returns>Returns maximum length chord</returns>
    Public Shared Function ComputeChord(ByVal pvdRadius As Double, ByVal pvdDeviation As Double) As Double
        Try
            ' Starts at 1% of the radius and divides by 1.1 until the bow is within pvdDeviation,
            ' so the result never exceeds 1% of the radius. Radius 100 gives chord 1 with a bow of
            ' about 0.00125, which is returned at once. Above about radius 4000 the 1% chord bows
            ' more than 5cm and gets shortened. A zero radius makes Deviation NaN, so the loop
            ' test fails and 0 is returned.
            Dim dblChord As Double = pvdRadius * 0.01
            Dim dblDev As Double = CGIGL.Deviation(pvdRadius, dblChord)

            While dblDev > pvdDeviation
                dblChord = dblChord / 1.1
                dblDev = CGIGL.Deviation(pvdRadius, dblChord)
            End While
            Return dblChord

        Catch ex As Exception
            Throw New Exception("Error in ComputeChord:" & ex.Message)
        End Try
    End Function 'ComputeChord

    ''' <summary>
    ''' The double value of the grade.
    ''' </summary>
    ''' <param name="StartStation">Station Start</param>
    ''' <param name="StartElevation">Elevation Start</param>
    ''' <param name="EndStation">Station End</param>
    ''' <param name="EndElevation">Elevation End</param>
    Public Shared Function ComputeGrade(ByVal StartStation As Double, ByVal StartElevation As Double, ByVal EndStation As Double, ByVal EndElevation As Double) As Double
        Try
            ' Rise over run as a fraction, not a percent: stations 100 to 200 with elevations 10
            ' to 12 give 0.02. Equal stations give infinity or NaN rather than an exception.
            ComputeGrade = (EndElevation - StartElevation) / (EndStation - StartStation)
        Catch ex As Exception
            Throw New Exception("Error in ComputeGrade:" & ex.Message)
        End Try
    End Function 'ComputeGrade

    ''' <summary>
    ''' Based on an arc radius and a chord length, the deviation of the
    ''' arc from a chord is calculated.  One way to think of it is how much
    ''' an arc will bow out from the chord.
    ''' </summary>
    ''' <param name="pvdRadius">--> radius of arc</param>
    ''' <param name="pvdChord">--> chord length</param>
    ''' <returns>Returns deviation of arc from chord</returns>
    Public Shared Function Deviation(ByVal pvdRadius As Double, ByVal pvdChord As Double) As Double
        Try
            Dim dblTheta As Double
            Dim dblL2 As Double
            Dim dblAngle As Double

            ' Takes the chord's central angle, then the distance from the centre to the chord
            ' midpoint. The radius minus that distance is the bow (sagitta): radius 100 with chord
            ' 1 gives about 0.00125. A chord longer than the diameter makes Asin return NaN.
            dblAngle = 2 * System.Math.Asin(pvdChord / (2 * pvdRadius))
            dblL2 = pvdRadius * System.Math.Cos(dblAngle / 2)
            dblTheta = pvdRadius - dblL2
            Return dblTheta
        Catch ex As Exception
            Throw New Exception("Error in Deviation:" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compute's the distance between two 2D points.
    ''' </summary>
    ''' <param name="pvdX1">--> X coord of point1</param>
    ''' <param name="pvdY1">--> Y coord of point1</param>
    ''' <param name="pvdX2">--> X coord of point2</param>
    ''' <param name="pvdY2">--> Y coord of point2</param>
    ''' <returns>Returns distance between two points</returns>
    Public Shared Function Distance(ByVal pvdX1 As Double, ByVal pvdY1 As Double, ByVal pvdX2 As Double, ByVal pvdY2 As Double) As Double
        Try
            Return System.Math.Sqrt(System.Math.Pow(pvdX1 - pvdX2, 2.0) + System.Math.Pow(pvdY1 - pvdY2, 2.0))
        Catch ex As Exception
            Throw New Exception("Error in Distance:" & ex.Message)
        End Try
    End Function 'Distance

    ''' <summary>
    ''' Returns the number of line segments that should be used to 
    ''' portray an arc of radius pvdRadius
    ''' </summary>
    ''' <param name="pvdThetaRadians">--> arc angle</param>
    ''' <param name="pvdRadius">--> arc radius</param>
    ''' <returns>Returns number of chords based on radius and angle</returns>
    Public Shared Function NumberOfSegments(ByVal pvdThetaRadians As Double, ByVal pvdRadius As Double) As Integer
        Try
            Dim dblBigL As Double
            Dim intSegments As Integer

            ' Full chord length whose bow equals MAX_ARC_DEVIATION_METERS. Each segment's angle is
            ' then taken as 2 * Asin(chord / (2 * radius)). Radius 100 gives a chord of about 6.32 and an
            ' angle of about 0.0633, so a quarter circle gets 1 + CInt(24.8) = 26 segments.
            dblBigL = (2 * System.Math.Sqrt(2 * pvdRadius * MAX_ARC_DEVIATION_METERS - (MAX_ARC_DEVIATION_METERS ^ 2)))
            intSegments = 1 + CInt(pvdThetaRadians / (2 * System.Math.Asin(dblBigL / (2 * pvdRadius))))
            NumberOfSegments = intSegments
        Catch ex As Exception
            Throw New Exception("Error in NumberOfSegments:" & ex.Message)
        End Try
    End Function 'NumberOfSegments

    ''' <summary>
    ''' Returns the number of line segments that should be used to 
    ''' portray an arc of radius pvdRadius
    ''' </summary>
    ''' <param name="pvdThetaRadians">--> arc angle</param>
    ''' <param name="pvdRadius">--> arc radius</param>
    ''' <returns>Returns number of chords based on radius and angle</returns>
    Public Shared Function NumberOfSegments2(ByVal pvdThetaRadians As Double, ByVal pvdRadius As Double) As Integer
        Try
            Dim dblChord As Double
            Dim dblAngle As Double
            Dim intSegments As Integer

            ' Uses the chord found by ComputeChord and its exact central angle. Radius 100 gives
            ' chord 1 and an angle of about 0.0100, so a quarter circle gets 1 + CInt(157.08) =
            ' 158. CInt rounds to nearest, and the added 1 keeps a zero angle at one segment.
            dblChord = CGIGL.ComputeChord(pvdRadius, MAX_ARC_DEVIATION_METERS)
            dblAngle = 2 * System.Math.Asin(dblChord / (2 * pvdRadius))
            intSegments = 1 + CInt(pvdThetaRadians / dblAngle)

            Return intSegments
        Catch ex As Exception
            Throw New Exception("Error in NumberOfSegments2:" & ex.Message)
        End Try
    End Function 'NumberOfSegments2

    ''' <summary>
    ''' Returns the number of line segments that should be used to 
    ''' portray a straight line with length 'pvdLineLength'
    ''' </summary>
    ''' <param name="pvdLineLength">--> straight line length</param>
    ''' <returns>Returns number of chords based on length</returns>
    Public Shared Function NumberOfLineSegments(ByVal pvdLineLength As Double) As Integer
        Try
            ' One segment per whole unit of length, plus one: 10.5 gives 11 and 0 gives 1.
            Dim dblTotalNumberOfSegments As Double = Int(pvdLineLength) + 1
            Return CInt(dblTotalNumberOfSegments)
        Catch ex As Exception
            Throw New Exception("Error in NumberOfLineSegments:" & ex.Message)
        End Try
    End Function
End Class
