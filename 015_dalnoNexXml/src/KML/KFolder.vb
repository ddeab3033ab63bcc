' Represents a KML Folder and writes it as a Folder element: first the inherited container
' content, then its child folders, placemarks and overlays in collection order.
Imports System
Imports System.Runtime.InteropServices

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KFolder
    Inherits KContainer
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal pvsName As String)
        MyBase.New()
        ' An empty name leaves the inherited name untouched.
        If pvsName <> "" Then name = pvsName
    End Sub
    Public Sub New(ByVal pvsID As String, ByVal pvsName As String)
        MyBase.New()
        id = pvsID
        name = pvsName
    End Sub
    ''' <summary>
    ''' Shadows hides the base method, so a call through a reference typed as the base class runs
    ''' the base ToKml and writes no Folder element.
    ''' </summary>
    Public Shadows Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Folder")
            MyBase.ToKml(proXmlTextWriter)
            If Not Features Is Nothing Then
                ' Features are iterated as KFeature, so every item must be a KFeature. KDocument
                ' is not among the tested types, so a nested document writes nothing here.
                Dim loFeature As KFeature
                For Each loFeature In Features
                    If TypeOf loFeature Is KFolder Then DirectCast(loFeature, KFolder).ToKml(proXmlTextWriter)
                    If TypeOf loFeature Is KPlacemark Then DirectCast(loFeature, KPlacemark).ToKml(proXmlTextWriter)
                    If TypeOf loFeature Is KGroundOverlay Then DirectCast(loFeature, KGroundOverlay).ToKml(proXmlTextWriter)
                    If TypeOf loFeature Is KScreenOverlay Then DirectCast(loFeature, KScreenOverlay).ToKml(proXmlTextWriter)
                Next
            End If
            proXmlTextWriter.ElementEnd() 'folder
        Catch axException As Exception
            Throw New Exception("Error in KFolder.ToKml:" & axException.Message)
        End Try
    End Sub

End Class
End Namespace
