' Holds a whole document (alignments, coordinate geometry points, surfaces, pages, units and
' application data) and exports it three ways. ToKml with no argument streams the pages as XML
' through the writer held in oXmlTextWriter. ToKml with document properties builds and returns an
' in-memory KML document. The two ToLandXml methods stream LandXML through that same writer. The
' streaming methods need the writer set first, by the file-name constructor, the property or
' ToLandXml(filename), and each one closes it at the end, so a second export needs a new writer.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization
Imports System.IO

#Region "<GDocument>"
<XmlRootAttribute(ElementName:="Document")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GDocument
    Inherits GBase

    Private _Alignments As GAlignments
    Private _Application As GApplication
    Private _CGPoints As GCGPoints
    Private _Pages As ArrayList
    Private _Surfaces As GSurfaces
    Private _XmlTextWriter As TextWriter.CXmlTextWriter
    Private _Units As GUnits

    Public Sub New()
        Me._Alignments = New GAlignments
        Me._Application = New GApplication()
        Me._CGPoints = New GCGPoints
        Me._Pages = New ArrayList
        Me._Surfaces = New GSurfaces
        Me._Units = New GUnits
        ' Starts with no writer, so ToKml() and ToLandXml() cannot write until one is assigned.
        ' ToLandXml(filename) assigns its own.
        Me._XmlTextWriter = Nothing
    End Sub

    Public Sub New(ByVal pvsXmlFileName As String)
        Me.New()
        ' Opens a writer on the given file name up front, ready for ToKml() or ToLandXml().
        Me._XmlTextWriter = New TextWriter.CXmlTextWriter(pvsXmlFileName)
    End Sub

    Public Property Alignments() As GAlignments
        Get
            Return Me._Alignments
        End Get
        Set(ByVal Value As GAlignments)
            Me._Alignments = Value
        End Set
    End Property

    Public Property Application() As GApplication
        Get
            Return Me._Application
        End Get
        Set(ByVal Value As GApplication)
            Me._Application = Value
        End Set
    End Property

    Public Property CGPoints() As GCGPoints
        Get
            Return Me._CGPoints
        End Get
        Set(ByVal Value As GCGPoints)
            Me._CGPoints = Value
        End Set
    End Property

    Public Property Pages() As ArrayList
        Get
            Return Me._Pages
        End Get
        Set(ByVal Value As ArrayList)
            Me._Pages = Value
        End Set
    End Property

    Public Property Surfaces() As GSurfaces
        Get
            Return Me._Surfaces
        End Get
        Set(ByVal Value As GSurfaces)
            Me._Surfaces = Value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps the writer out of XML serialization of the document. Every streaming export
    ''' writes through this one instance.
    ''' </summary>
    <XmlIgnore()> Public Property oXmlTextWriter() As TextWriter.CXmlTextWriter
        Get
            Return Me._XmlTextWriter
        End Get
        Set(ByVal Value As TextWriter.CXmlTextWriter)
            Me._XmlTextWriter = Value
        End Set
    End Property

    Public Property Units() As GUnits
        Get
            Return Me._Units
        End Get
        Set(ByVal Value As GUnits)
            Me._Units = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes a gigl root and a Document element, with the ID attribute only when id is not empty.
    ''' A Pages element follows only when the list exists and has items. Only GPage entries are
    ''' written; other objects in Pages are skipped without error.
    ''' </summary>
    Public Sub ToKml()
        Try
            Me.oXmlTextWriter.DocumentStart()
            Me.oXmlTextWriter.ElementStartNS("gigl", "http://schemas.example/gigl/3.5")
            Me.oXmlTextWriter.ElementStart("Document")
            If Me.id <> "" Then Me.oXmlTextWriter.AttributeString("ID", Me.id)

            If Not (Me.Pages Is Nothing) Then
                If Me.Pages.Count > 0 Then
                    Me.oXmlTextWriter.ElementStart("Pages")
                    For Each oItem As Object In Me.Pages
                        If TypeOf oItem Is GPage Then
                            CType(oItem, GPage).ToXml(Me.oXmlTextWriter)
                        End If
                    Next
                    Me.oXmlTextWriter.ElementEnd()
                End If
            End If

            ' These two ElementEnd calls close Document and then the gigl root, matching the two
            ' ElementStart calls above. Pages is closed inside its own block.
            Me.oXmlTextWriter.ElementEnd()
            Me.oXmlTextWriter.ElementEnd()
            Me.oXmlTextWriter.DocumentEnd()
            Me.oXmlTextWriter.Close()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the KML in memory rather than through oXmlTextWriter, so it needs no writer. Six line
    ''' styles are always added first, each with a fixed id and its colour and width taken from
    ''' pvoDocumentProperties. Folders for alignments, CG points and surfaces follow, in that order.
    ''' </summary>
    Public Function ToKml(ByVal pvoDocumentProperties As GDocumentProperties) As dalnoNex.Xml.KML.KDocument
        Try

            Dim oKDocument As New dalnoNex.Xml.KML.KDocument
            Dim _LineStyle_Alignment As New dalnoNex.Xml.KML.KLineStyle
            With _LineStyle_Alignment
                .id = "LineStyle_Alignment"
                .color = dalnoNex.Xml.KML.IKML.KmlColorString(pvoDocumentProperties.AlignmentProperties.LineColor)
                .width = pvoDocumentProperties.AlignmentProperties.LineWidth
            End With
            oKDocument.Styles.Add(_LineStyle_Alignment)

            Dim _LineStyle_Boundary As New dalnoNex.Xml.KML.KLineStyle
            With _LineStyle_Boundary
                .id = "LineStyle_Boundary"
                .color = dalnoNex.Xml.KML.IKML.KmlColorString(pvoDocumentProperties.SurfaceProperties.BoundaryColor)
                .width = pvoDocumentProperties.SurfaceProperties.BoundaryWidth
            End With
            oKDocument.Styles.Add(_LineStyle_Boundary)

            Dim _LineStyle_Breakline As New dalnoNex.Xml.KML.KLineStyle
            With _LineStyle_Breakline
                .id = "LineStyle_Breakline"
                .color = dalnoNex.Xml.KML.IKML.KmlColorString(pvoDocumentProperties.SurfaceProperties.BreaklineColor)
                .width = pvoDocumentProperties.SurfaceProperties.BreaklineWidth
            End With
            oKDocument.Styles.Add(_LineStyle_Breakline)

            Dim _LineStyle_Contour As New dalnoNex.Xml.KML.KLineStyle
            With _LineStyle_Contour
                .id = "LineStyle_Contour"
                .color = dalnoNex.Xml.KML.IKML.KmlColorString(pvoDocumentProperties.SurfaceProperties.ContourColor)
                .width = pvoDocumentProperties.SurfaceProperties.ContourWidth
            End With
            oKDocument.Styles.Add(_LineStyle_Contour)

            Dim _LineStyle_Grid As New dalnoNex.Xml.KML.KLineStyle
            With _LineStyle_Grid
                .id = "LineStyle_Grid"
                .color = dalnoNex.Xml.KML.IKML.KmlColorString(pvoDocumentProperties.SurfaceProperties.GridColor)
                .width = pvoDocumentProperties.SurfaceProperties.GridWidth
            End With
            oKDocument.Styles.Add(_LineStyle_Grid)

            Dim _LineStyle_TIN As New dalnoNex.Xml.KML.KLineStyle
            With _LineStyle_TIN
                .id = "LineStyle_TIN"
                .color = dalnoNex.Xml.KML.IKML.KmlColorString(pvoDocumentProperties.SurfaceProperties.TinColor)
                .width = pvoDocumentProperties.SurfaceProperties.TinWidth
            End With
            oKDocument.Styles.Add(_LineStyle_TIN)

            ' Each collection fills a folder created here, and an empty collection adds no folder
            ' at all. For example, a document with only surfaces yields one Surfaces folder after
            ' the styles.
            If Me.Alignments.Items.Count > 0 Then
                Dim oKFolder As New dalnoNex.Xml.KML.KFolder("Alignments")
                Me.Alignments.ToKml(oKFolder, pvoDocumentProperties)
                oKDocument.Features.Add(oKFolder)
            End If
            If Me.CGPoints.Items.Count > 0 Then
                Dim oKFolder As New dalnoNex.Xml.KML.KFolder("CGPoints")
                Me.CGPoints.ToKml(oKFolder, pvoDocumentProperties)
                oKDocument.Features.Add(oKFolder)
            End If
            If Me.Surfaces.Items.Count > 0 Then
                Dim oKFolder As New dalnoNex.Xml.KML.KFolder("Surfaces")
                Me.Surfaces.ToKml(oKFolder, pvoDocumentProperties)
                oKDocument.Features.Add(oKFolder)
            End If

            Return oKDocument

        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Creates a writer for the file, stores it in oXmlTextWriter and hands off to ToLandXml(). On
    ''' failure it tries to close the writer, ignoring any error from Close, then rethrows with a
    ''' fixed method name in the message. The writer stays assigned to the property either way.
    ''' </summary>
    Public Sub ToLandXml(ByVal pvsXmlFilename As String)
        Dim oWriter As TextWriter.CXmlTextWriter = Nothing
        Try
            oWriter = New TextWriter.CXmlTextWriter(pvsXmlFilename)
            Me.oXmlTextWriter = oWriter

            Me.ToLandXml()

        Catch ex As Exception
            If Not (oWriter Is Nothing) Then
                Try
                    oWriter.Close()
                Catch
                End Try
            End If
            Throw New Exception("Error in ToLandXml(GDocument, XmlFilename ):" & ex.Message)
        End Try
    End Sub

    Public Sub ToLandXml()
        ' Checked before the Try block, so the caller gets this ArgumentException as it is, not
        ' wrapped in the generic message.
        If Me.oXmlTextWriter Is Nothing Then
            Throw New ArgumentException("XmlTextWriter not set")
        End If

        Try
            Me.oXmlTextWriter.DocumentStart()
            ' The root is LandXML 1.1. The next two attributes declare the xsi prefix and point
            ' schemaLocation at the 1.1 schema file.
            Me.oXmlTextWriter.ElementStartNS("LandXML", "http://www.landxml.org/schema/LandXML-1.1")
            Me.oXmlTextWriter.AttributeStringNS("xsi", "http://www.w3.org/2000/xmlns/", "http://www.w3.org/2001/XMLSchema-instance")
            Me.oXmlTextWriter.AttributeStringNS("schemaLocation", "http://www.w3.org/2001/XMLSchema-instance", "http://www.landxml.org/schema/LandXML-1.1/LandXML-1.1.xsd")

            ' Sections are written in a fixed order: Application, Units, Alignments, CGPoints,
            ' Surfaces. Application, Units and Surfaces are skipped when Nothing.
            If (Not (Me.Application Is Nothing)) Then Me.Application.ToLandXml(Me.oXmlTextWriter)

            If (Not (Me.Units Is Nothing)) Then Me.Units.ToLandXml(Me.oXmlTextWriter)

            Me.Alignments.ToLandXml(Me.oXmlTextWriter)

            Me.CGPoints.ToLandXml(Me.oXmlTextWriter)

            If (Not (Me.Surfaces Is Nothing)) Then Me.Surfaces.ToLandXml(Me.oXmlTextWriter)

            ' Closes the LandXML root, finishes the document and closes the writer, so the file is
            ' complete only once these steps run.
            Me.oXmlTextWriter.ElementEnd()
            Me.oXmlTextWriter.DocumentEnd()
            Me.oXmlTextWriter.Close()

        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try

    End Sub

End Class
#End Region
