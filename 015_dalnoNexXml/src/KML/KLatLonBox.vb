' Holds the bounding box of a ground overlay as north, south, east and west edges plus a rotation,
' and writes them as a LatLonBox element. All four edges are written on every call, even when
' zero, while rotation is written only when non-zero.
Imports System
Imports System.Runtime.InteropServices

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KLatLonBox
    Public Property North() As Double
    Public Property South() As Double
    Public Property East() As Double
    Public Property West() As Double
    Public Property Rotation() As Double

#Region "Constructors, initalize and dispose"
    Public Sub New()
        Try
            ' Doubles already start at 0.0, so these assignments only make the defaults explicit.
            _North = 0.0
            _South = 0.0
            _East = 0.0
            _West = 0.0
            _Rotation = 0.0
        Catch axException As Exception
            Throw New Exception("Error in KLatLonBox.New():" & axException.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Values are stored as given; nothing here checks that north lies above south or that east
    ''' lies beyond west.
    ''' </summary>
    Public Sub New(ByVal pvdNorth As Double, ByVal pvdSouth As Double, _
           ByVal pvdEast As Double, ByVal pvdWest As Double, _
           Optional ByVal pvdRotation As Double = 0.0)
        Try
            North = pvdNorth
            South = pvdSouth
            East = pvdEast
            West = pvdWest
            ' A zero rotation is skipped, leaving the default of 0.0.
            If pvdRotation <> 0.0 Then Rotation = pvdRotation
        Catch axException As Exception
            Throw New Exception("Error in KLatLonBox.new(n,s,e,w):" & axException.Message)
        End Try
    End Sub
#End Region
    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("LatLonBox")
            ' Invariant culture writes -122.5 as "-122.5" whatever the machine's decimal separator
            ' is.
            proXmlTextWriter.ElementString("north", North.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.ElementString("south", South.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.ElementString("east", East.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.ElementString("west", West.ToString(System.Globalization.CultureInfo.InvariantCulture))
            ' A rotation of 0 is left out of the output; 45 writes a rotation element containing
            ' 45.
            If Rotation <> 0.0 Then
                proXmlTextWriter.ElementString("rotation", Rotation.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
            proXmlTextWriter.ElementEnd()
        Catch axExcept As Exception
            Throw New Exception("Error in KLatLonBox.ToKml():" & axExcept.Message)
        End Try
    End Sub
End Class
End Namespace
