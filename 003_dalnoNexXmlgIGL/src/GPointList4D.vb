' Ordered list of GPoint4D points, filled by Add or by parsing a string of northing, easting,
' height triples. The parser never reads a Station, so parsed points keep Station 0. The class
' defines no string output or LandXML writer of its own.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports dalnoNex.Xml.TextWriter


<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GPointList4D

    Public Property Items() As ArrayList
        Set(ByVal Value As ArrayList)
            _Items = Value
        End Set
        Get
            Return _Items
        End Get
    End Property
    Private _Items As New ArrayList

#Region "Constructors"

    Sub New()
        'do nothing
    End Sub

    Sub New(ByVal pvsPointList3D As String)
        Try
            Dim i As Integer
            Dim loPoint4D As GPoint4D
            ' An empty string, or a token count not divisible by three, throws on the first
            ' missing index.
            Dim lsaCoordinates As String() = pvsPointList3D.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            i = 0
            Do
                ' Same triple layout and zero-height rule as GPointList3D. "20 10 5 21 11 0" gives
                ' (X=10, Y=20, Z=5) and (X=11, Y=21) with no elevation, both at Station 0.
                loPoint4D = New GPoint4D(Double.Parse(lsaCoordinates(i + 1), System.Globalization.CultureInfo.InvariantCulture), Double.Parse(lsaCoordinates(i), System.Globalization.CultureInfo.InvariantCulture), Double.Parse(lsaCoordinates(i + 2), System.Globalization.CultureInfo.InvariantCulture))
                _Items.Add(loPoint4D)
                i = i + 3
            Loop While i < lsaCoordinates.Length
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region

#Region "Methods"

    Public Sub Add(ByVal pvoPoint4D As GPoint4D)
        Try
            _Items.Add(pvoPoint4D)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub


#End Region

End Class
