Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices

<ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GPoint5D
    Inherits GPoint4D

#Region "Declarations"

    Public Property Z2() As Double
        Set(value As Double)
            _z2 = value
        End Set
        Get
            Return _z2
        End Get
    End Property
    Private _z2 As Double

#End Region

#Region "Constructors"

    ''' <summary>
    ''' There is no explicit MyBase.New, but VB calls GPoint4D.New() implicitly, so id -1, Z -909090
    ''' and Station 0 are set first.
    ''' </summary>
    Public Sub New()
        _z2 = 0.0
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
        ' Unlike GPoint3D and GPoint4D, Z is assigned directly, so 0 stays 0 with HasElevation
        ' True.
        Me.Z = pvdZ
    End Sub

    ''' <summary>
    ''' Convienience method to support vb collection
    ''' </summary>
    ''' <param name="pvdX"></param>
    ''' <param name="pvdY"></param>
    ''' <param name="pvdZ"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pvdX As Double, ByVal pvdY As Double, ByVal pvdZ As Double, ByVal pvdStation As Double)
        Me.New()
        Me.X = pvdX
        Me.Y = pvdY
        Me.Z = pvdZ
        Me.Station = pvdStation
    End Sub

    ''' <summary>
    ''' The order is Z1, Z2, then Station; the four-argument overload has no Z2, so picking the
    ''' wrong overload shifts Station. Z2 has no marker and defaults to 0.
    ''' </summary>
    Public Sub New(ByVal pvdX As Double, ByVal pvdY As Double, ByVal pvdZ1 As Double, ByVal pvdZ2 As Double, ByVal pvdStation As Double)
        Me.New()
        Me.X = pvdX
        Me.Y = pvdY
        Me.Z = pvdZ1
        Me.Z2 = pvdZ2
        Me.Station = pvdStation
    End Sub

#End Region

End Class
