' Builds a KML document tree and writes it out. The document keeps its own writer and its style
' map and style collections, and it inherits its fields and features from the container base.
' ToKml with a file name opens a fresh writer on that file. The parameterless ToKml wraps the
' output in a namespaced kml root between document start and end. The writer-taking ToKml writes
' the Document element itself, so a document can also be nested inside another's output. Nested
' documents, folders, placemarks and overlays are written by testing each feature's runtime type.
Imports System
Imports System.Runtime.InteropServices

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KDocument
    Inherits KContainer
    ''' <summary>
    ''' Set by the file-name constructor or by ToKml(file name). The parameterless ToKml needs it
    ''' set; if it is Nothing, the first writer call fails and the error is rethrown with the method
    ''' name prefixed.
    ''' </summary>
    Private _XmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter
    Private _StyleMaps As VBA.Collection
    Private _Styles As VBA.Collection
    Public ReadOnly Property oXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter
        Get
            Return _XmlTextWriter
        End Get
    End Property
    <CLSCompliant(False)> Public ReadOnly Property StyleMaps As VBA.Collection
        Get
            Return _StyleMaps
        End Get
    End Property
    <CLSCompliant(False)> Public ReadOnly Property Styles As VBA.Collection
        Get
            Return _Styles
        End Get
    End Property
    Public Sub New()
        MyBase.New()
        ' Both collections are created here, and the file-name constructor chains to this one, so
        ' StyleMaps and Styles are non-null after either constructor.
        Dim loFactory As New VBACollectionFactory.CollectionFactory
        _StyleMaps = loFactory.NewVBACollection()
        _Styles = loFactory.NewVBACollection()
    End Sub
    Public Sub New(ByVal pvsXmlFileName As String)
        Me.New()
        ' The file name also becomes the feature name inherited from the base.
        name = pvsXmlFileName
        _XmlTextWriter = New dalnoNex.Xml.TextWriter.CXmlTextWriter(pvsXmlFileName)
    End Sub
    Public Overloads Sub ToKml(ByVal pvsXmlFileName As String)
        Try
            ' A writer left from the constructor or from an earlier call is closed before a new
            ' one replaces it.
            If Not _XmlTextWriter Is Nothing Then _XmlTextWriter.Close()
            _XmlTextWriter = New dalnoNex.Xml.TextWriter.CXmlTextWriter(pvsXmlFileName)
            Call ToKml()
            _XmlTextWriter.Close()
        Catch axExcept As Exception
            Throw New Exception("Error in KDocument.ToKml():" & axExcept.Message)
        End Try
    End Sub

    Public Overloads Sub ToKml()
        Try
            oXmlTextWriter.DocumentStart()
            oXmlTextWriter.ElementStartNS("kml", "http://earth.google.com/kml/2.2")
            ' The Document element, written as for a document among another's features.
            Me.ToKml(Me.oXmlTextWriter)
            oXmlTextWriter.ElementEnd() 'kml
            oXmlTextWriter.DocumentEnd()
            oXmlTextWriter.Close()
        Catch axException As Exception
            ' Closing here releases the file before the error is rethrown.
            If Not _XmlTextWriter Is Nothing Then _XmlTextWriter.Close()
            Throw New Exception("Error in KDocument.ToKml():" & axException.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes this document as a Document element into another document's writer, as a feature of
    ''' that document: its fields, style maps, styles and features, without the kml wrapper. The
    ''' writer stays open.
    ''' </summary>
    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        proXmlTextWriter.ElementStart("Document")
        MyBase.ToKml(proXmlTextWriter)
        If Not Me.StyleMaps Is Nothing Then
            ' Style maps are written before styles and features, in collection order; each item
            ' must be a KStyleMap, or the loop's cast fails.
            For Each loStyleMap As KStyleMap In StyleMaps
                loStyleMap.ToKml(proXmlTextWriter)
            Next
        End If
        If Not Me.Styles Is Nothing Then
            Dim loObj As Object
            For Each loObj In Styles
                ' The two type tests are independent, and an item matching neither type is skipped
                ' without output.
                If TypeOf loObj Is KLineStyle Then
                    DirectCast(loObj, KLineStyle).ToKml(proXmlTextWriter)
                End If
                If TypeOf loObj Is KStyle Then
                    DirectCast(loObj, KStyle).ToKml(proXmlTextWriter)
                End If
            Next
        End If
        'Note: Point, LineString and Polygon styles should be processed by their collections
        If Not Me.Features Is Nothing Then
            Dim loFeature As Object
            For Each loFeature In Features
                ' A feature of none of these five types produces no output.
                If TypeOf loFeature Is KDocument Then DirectCast(loFeature, KDocument).ToKml(proXmlTextWriter)
                If TypeOf loFeature Is KFolder Then DirectCast(loFeature, KFolder).ToKml(proXmlTextWriter)
                If TypeOf loFeature Is KPlacemark Then DirectCast(loFeature, KPlacemark).ToKml(proXmlTextWriter)
                If TypeOf loFeature Is KGroundOverlay Then DirectCast(loFeature, KGroundOverlay).ToKml(proXmlTextWriter)
                If TypeOf loFeature Is KScreenOverlay Then DirectCast(loFeature, KScreenOverlay).ToKml(proXmlTextWriter)
            Next
        End If
        proXmlTextWriter.ElementEnd() 'Document
    End Sub
End Class
End Namespace
