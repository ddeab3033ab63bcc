' Represents a ground overlay, an image placed over a latitude/longitude box. ToKml opens a
' GroundOverlay element, lets the overlay base write its shared content, then adds the box if one
' is set.
Imports System
Imports System.Runtime.InteropServices

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KGroundOverlay
    Inherits KOverlay
    Public Property LatLonBox() As KLatLonBox

#Region "Constructors, initalize and dispose"
    Public Sub New()
        Try
            ' don't create a new LatLonBox. that prevents creation of
            ' AltitudeMode. must create these inside sub which initializes
            Icon = Nothing
            _LatLonBox = Nothing
        Catch axException As Exception
            Throw New Exception("Error in KGroundOverlay.New():" & axException.Message)
        End Try
    End Sub
    Public Sub New(ByVal pvsName As String, ByVal pvsDescription As String, _
                   ByRef proIcon As KIcon, ByRef proLatLonBox As KLatLonBox)
        Me.New()
        Try
            Me.name = pvsName
            ' An empty description leaves the inherited default.
            If pvsDescription <> "" Then Me.description = pvsDescription
            Me.Icon = proIcon
            ' The caller's box object is stored by reference, so later changes to it show up in
            ' the output.
            Me._LatLonBox = proLatLonBox
        Catch axException As Exception
            Throw New Exception("Error in KGroundOverlay.New():" & axException.Message)
        End Try
    End Sub

#End Region
    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("GroundOverlay")
            MyBase.ToKml(proXmlTextWriter)
            ' With no box set, no LatLonBox element is written.
            If Not LatLonBox Is Nothing Then
                LatLonBox.ToKml(proXmlTextWriter)
            End If
            proXmlTextWriter.ElementEnd() 'GroundOverlay
        Catch axException As Exception
            Throw New Exception("Error in KGroundOverlay.ToKml():" & axException.Message)
        End Try
    End Sub

End Class
End Namespace
