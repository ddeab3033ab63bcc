' Models a straight vertical grade between two station/elevation pairs and answers elevation
' queries through IVertGeom. The four-value constructor stores both ends and derives Grade with
' CGIGL.ComputeGrade. ElevationAtStation turns a station into an offset from StationStart, and
' GradeElevation applies the straight-line equation to that offset. Only the constructor can set
' the station and elevation values, which are read-only, but Grade can be changed afterwards on
' its own.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

#Region "<GVertGeom>"
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GGrade
    Implements IVertGeom

    Private _ElevationStart As Double = 0
    Private _ElevationEnd As Double = 0
    Private _Grade As Double = 0
    Private _StationStart As Double = 0
    Private _StationEnd As Double = 0

    Public ReadOnly Property ElevationStart() As Double Implements IVertGeom.ElevationStart
        Get
            Try
                Return Me._ElevationStart
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Get
    End Property

    Public ReadOnly Property ElevationEnd() As Double Implements IVertGeom.ElevationEnd
        Get
            Try
                Return Me._ElevationEnd
            Catch ex As Exception
                Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Setting Grade does not update ElevationEnd or StationEnd. Elevations are computed from Grade
    ''' and ElevationStart only, so the stored end values are not consulted.
    ''' </summary>
    Public Property Grade() As Double
        Get
            Return Me._Grade
        End Get
        Set(ByVal Value As Double)
            Me._Grade = Value
        End Set
    End Property

    Public ReadOnly Property StationStart() As Double Implements IVertGeom.StationStart
        Get
            Return Me._StationStart
        End Get
    End Property

    Public ReadOnly Property StationEnd() As Double Implements IVertGeom.StationEnd
        Get
            Return Me._StationEnd
        End Get
    End Property

    ''' <summary>
    ''' Leaves every value at 0, so ElevationAtStation returns 0 for any station until Grade is set.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal StationStart As Double, ByVal ElevationStart As Double, ByVal StationEnd As Double, ByVal ElevationEnd As Double)
        Me.New()
        Try
            Me._StationStart = StationStart
            Me._ElevationStart = ElevationStart
            Me._StationEnd = StationEnd
            Me._ElevationEnd = ElevationEnd
            _Grade = CGIGL.ComputeGrade(StationStart, ElevationStart, StationEnd, ElevationEnd)
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' x is a distance from StationStart, not a station: the result is Grade times x plus
    ''' ElevationStart, so an x of 0 gives ElevationStart.
    ''' </summary>
    Public Function GradeElevation(ByVal x As Double) As Double
        Try
            Return Grade * x + ElevationStart
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

    Public Function ElevationAtStation(ByVal Station As Double) As Double Implements IVertGeom.ElevationAtStation
        Try
            ' Example: with StationStart 100, ElevationStart 50 and Grade 0.02, station 150 gives
            ' an offset of 50 and an elevation of 0.02 * 50 + 50 = 51. Stations beyond either end
            ' are extended along the same line.
            Return GradeElevation(Station - StationStart)
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
End Class
#End Region
