' Ordered list of GPoint3D points, filled by Add or by parsing a space-separated string of
' coordinate triples; ToLandXml writes the list as a PntList3D element. Both directions use the
' order northing, easting, height, so ToString output parses back to the same points.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports dalnoNex.Xml.TextWriter


<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GPointList3D

    ''' <summary>
    ''' The whole list can be replaced; ToString then casts every item to GPoint3D.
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
        'do nothing
    End Sub

    Sub New(ByVal pvsPointList3D As String)
        Try
            Dim i As Integer
            Dim loPoint3D As GPoint3D
            ' Tokens are taken three at a time. The loop body runs before its test, so an empty
            ' string fails on index 0 and a count that is not a multiple of three fails on the
            ' last triple.
            Dim lsaCoordinates As String() = pvsPointList3D.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            i = 0
            Do
                ' Reads Y, X and Z through the 3-argument constructor, so a height of 0 or -909090
                ' in the text becomes a point with no elevation. For example, "20 10 0" gives
                ' X=10, Y=20 and HasElevation False.
                loPoint3D = New GPoint3D(Double.Parse(lsaCoordinates(i + 1), System.Globalization.CultureInfo.InvariantCulture), Double.Parse(lsaCoordinates(i), System.Globalization.CultureInfo.InvariantCulture), Double.Parse(lsaCoordinates(i + 2), System.Globalization.CultureInfo.InvariantCulture))
                _Items.Add(loPoint3D)
                i = i + 3
            Loop While i < lsaCoordinates.Length
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region

#Region "Methods"

    Public Sub Add(ByVal pvoPoint3D As GPoint3D)
        Try
            _Items.Add(pvoPoint3D)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Public Sub ToLandXml(ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            proXmlTextWriter.ElementString("PntList3D", Me.ToString)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Public Overrides Function ToString() As String
        Dim lsPointList3D As String
        Dim loPoint3D As GPoint3D
        Try

            ' Each point appends "Y X Z ", printing -909090 for points without height, which the
            ' string constructor turns back into no elevation.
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
