' Ordered list of GPoint2D points, filled either by Add or by parsing a space-separated string of
' coordinate pairs. The text is northing first in both directions. The constructor reads each pair
' as Y then X, and ToString writes each point through GPoint2D.ToString, which also puts Y first,
' so a list's string parses back to the same coordinates. ToLandXml emits that string as a
' PntList2D element.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports dalnoNex.Xml.TextWriter


<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GPointList2D

    ''' <summary>
    ''' Settable, so the whole list can be replaced by any ArrayList; ToString then expects every
    ''' item to be a GPoint2D.
    ''' </summary>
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
        'default constructor does nothing
    End Sub

    Sub New(ByVal pvsPointList2D As String)
        Try
            Dim loPoint2D As GPoint2D
            Dim i As Integer
            ' RemoveEmptyEntries lets runs of several spaces between numbers through without
            ' creating empty tokens.
            Dim lsaCoordinates As String() = pvsPointList2D.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            i = 0
            ' The body runs once before the test, so an empty string fails on index 0 and an odd
            ' token count fails on the last pair. Numbers are read with the invariant culture.
            Do
                ' Token i is Y and token i+1 is X. For example, "200 100 210 110" yields (X=100,
                ' Y=200) and (X=110, Y=210).
                loPoint2D = New GPoint2D(Double.Parse(lsaCoordinates(i + 1), System.Globalization.CultureInfo.InvariantCulture), Double.Parse(lsaCoordinates(i), System.Globalization.CultureInfo.InvariantCulture))
                _Items.Add(loPoint2D)
                i = i + 2
            Loop While i < lsaCoordinates.Length
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region

#Region "Methods: LandXML"

    Public Sub Add(ByVal pvoPoint2D As GPoint2D)
        Try
            _Items.Add(pvoPoint2D)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Public Sub ToLandXml(ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            ' The element text includes the trailing space that ToString leaves after the last
            ' point.
            proXmlTextWriter.ElementString("PntList2D", Me.ToString)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Public Overrides Function ToString() As String
        Dim lsPointList3D As String
        Dim loPoint3D As GPoint2D
        Try
            ' Each point is followed by one space, so the two points above give "200 100 210 110
            ' ", and an empty list gives an empty string.
            lsPointList3D = ""
            For Each loPoint3D In Items
                lsPointList3D = lsPointList3D & loPoint3D.ToString & " "
            Next loPoint3D
            Return lsPointList3D
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region

End Class
