' Adds a Station value to GPoint3D and writes all four values as a WKT POINT ZM. Station defaults
' to 0 and does not depend on the elevation rules. Those rules are inherited: the 3- and
' 4-argument constructors turn a height of exactly 0 into the -909090 no-elevation marker.
' ToString and ToKml come from GPoint3D, so neither of them includes Station.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports dalnoNex.Xml.KML


<ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
<GuidAttribute("5DFFE62A-814F-437f-9ACF-72C7B04D7704")> _
Public Class GPoint4D
    Inherits GPoint3D

#Region "Declarations"

    Public Property Station() As Double
        Set(ByVal Value As Double)
            _Station = Value
        End Set
        Get
            Return _Station
        End Get
    End Property
    Private _Station As Double

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        ' Runs after GPoint3D's constructor, so a new point has id -1, X and Y at 0, no elevation
        ' and Station 0.
        _Station = 0
    End Sub

    ''' <summary>
    ''' Convienience method to support vb collection
    ''' </summary>
    ''' <param name="pvdX"></param>
    ''' <param name="pvdY"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pvdX As Double, ByVal pvdY As Double)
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
        If pvdZ = 0.0# Then
            Me.Z = -909090
        Else
            Me.Z = pvdZ
        End If
    End Sub

    Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Elevation As Double, ByVal Station As Double)
        Me.New()
        Me.X = X
        Me.Y = Y
        ' Same zero rule as the 3-argument form: New(1, 2, 0, 15) gives Z = -909090, HasElevation
        ' False and Station 15.
        If Elevation = 0 Then
            Me.Z = -909090
        Else
            Me.Z = Elevation
        End If
        Me.Station = Station
    End Sub

#End Region

#Region "Methods: WKT"

    Public Function ToWKT() As String
        Try
            ' Hides GPoint3D.ToWKT. The order is X Y Z Station, so the point above gives "POINT ZM
            ' (1 2 -909090 15)".
            Return "POINT ZM (" & Me.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & Me.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & Me.Z.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & Me.Station.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region

End Class
