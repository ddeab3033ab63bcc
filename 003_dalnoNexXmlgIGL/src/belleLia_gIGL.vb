' Defines terrain and survey objects (application metadata, boundaries, breaklines,
' coordinate-geometry points and contours) that write themselves into a shared LandXML writer,
' along with collection classes that can also build KML folders. Each collection keeps its items
' in an untyped ArrayList. Its ToLandXml opens a wrapper element only when it has items, then
' hands the same writer to each item. Each item opens its own element, writes its attributes,
' delegates to its point list and closes the element, so start and end calls stay paired inside
' every method. Each failure is rethrown with the declaring type and method name prefixed to the
' message.
Option Strict On
Option Explicit On
Imports dalnoNex.Utility
Imports dalnoNex.Xml.LandXml
Imports dalnoNex.Xml
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

''' <summary>
''' Combines the name and desc inherited from GBase with version, manufacturer details and an
''' optional author, and writes them as an Application element. AutoDual makes COM generate a class
''' interface that supports both early and late binding.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GApplication
    Inherits GBase
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Defaults to Nothing, and ToLandXml writes an Author child element only after one has been
    ''' assigned.
    ''' </summary>
    Private _Author As GAuthor = Nothing
    Public Property Author() As GAuthor
        Get
            Return _Author
        End Get
        Set(ByVal value As GAuthor)
            _Author = value
        End Set
    End Property
    ''' <summary>
    ''' The comment marks this as required, but ToLandXml leaves out the manufacturer attribute
    ''' while the value is empty, and the class itself performs no check.
    ''' </summary>
    Private _manufacturer As String = "" 'required
    Public Property manufacturer() As String
        Get
            Return _manufacturer
        End Get
        Set(ByVal Value As String)
            _manufacturer = Value
        End Set
    End Property
    Private _manufacturerURL As String = "" 'required
    Public Property manufacturerURL() As String
        Get
            Return _manufacturerURL
        End Get
        Set(ByVal Value As String)
            _manufacturerURL = Value
        End Set
    End Property
    Private _version As String = "" 'required
    Public Property version() As String
        Get
            Return _version
        End Get
        Set(ByVal Value As String)
            _version = Value
        End Set
    End Property
    ''' <summary>
    ''' this function writes the properties of this instance as a LandXml element
    ''' </summary>
    ''' <remarks>LandXml is Civil 3D's OpenFileFormat</remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        ' All attributes are written before the Author child is started, so each one lands on
        ' Application rather than on the child element.
        Try
            proXmlTextWriter.ElementStart("Application")
            ' An empty string means "not set", so the attribute is skipped. For example,
            ' manufacturer "Acme" with every other field empty gives an Application element with
            ' only a manufacturer attribute.
            If name <> "" Then proXmlTextWriter.AttributeString("name", name)
            If desc <> "" Then proXmlTextWriter.AttributeString("desc", desc)
            If version <> "" Then proXmlTextWriter.AttributeString("version", version)
            If manufacturer <> "" Then proXmlTextWriter.AttributeString("manufacturer", manufacturer)
            If manufacturerURL <> "" Then proXmlTextWriter.AttributeString("manufacturerURL", manufacturerURL)
            If (Not Author Is Nothing) Then
                Author.ToLandXml(proXmlTextWriter)
            End If
            ' Closes the Application element opened above. If it were skipped, every later element
            ' would nest inside Application.
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            ' The new message reads "Error in <type>.<method>:<inner message>". The caught
            ' exception is not attached as InnerException, so only its message text is carried up.
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class
''' <summary>
''' Author record with no base class, so it has no name, desc or id. It is written as an empty
''' Author element that carries at most two attributes.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GAuthor
    Sub New()
        'nothing to do
    End Sub
    Private _company As String = "" ' required
    Public Property company() As String
        Get
            Return _company
        End Get
        Set(ByVal Value As String)
            _company = Value
        End Set
    End Property
    Private _createdBy As String = "" ' required
    Public Property createdBy() As String
        Get
            Return _createdBy
        End Get
        Set(ByVal Value As String)
            _createdBy = Value
        End Set
    End Property
    ''' <summary>
    ''' this function writes the properties of this instance as a LandXml element
    ''' </summary>
    ''' <remarks>LandXml is Civil 3D's OpenFileFormat</remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' createdBy is written before company, and each attribute is skipped when its value is
            ' an empty string.
            proXmlTextWriter.ElementStart("Author")
            If createdBy <> "" Then proXmlTextWriter.AttributeString("createdBy", createdBy)
            If company <> "" Then proXmlTextWriter.AttributeString("company", company)
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class
''' <summary>
''' Abstract base that supplies desc, id and name. XmlRootAttribute sets the root element name that
''' XmlSerializer uses for this type.
''' </summary>
<XmlRootAttribute("base")> _
Public MustInherit Class GBase
    Sub New()
    End Sub
    Private _desc As String = "" 'optional
    Public Property desc() As String
        Get
            Return _desc
        End Get
        Set(ByVal Value As String)
            _desc = Value
        End Set
    End Property
    ''' <summary>
    ''' The id is stored, but none of the ToLandXml methods in this file write it out.
    ''' </summary>
    Private _id As String = "" 'optional
    Public Property id() As String
        Get
            Return _id
        End Get
        Set(ByVal Value As String)
            _id = Value
        End Set
    End Property

    Private _name As String = "" 'optional
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property
End Class
''' <summary>
''' Boundary polyline that adds a boundary type and an edge-trim flag to GPolyLine3D. It writes a
''' Boundary element that wraps the element produced by its point list.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GBoundary3D
    Inherits GPolyLine3D
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Chains to the default constructor first, so the base initialisation runs before the type and
    ''' point list are assigned.
    ''' </summary>
    Sub New(ByVal pvsType As String, ByRef proPointList As GPointList3D)
        Me.New()
        bndType = pvsType
        Me.PointList3D = proPointList
    End Sub
    Private _bndType As String = ""
    Public Property bndType() As String
        Get
            Return _bndType
        End Get
        Set(ByVal Value As String)
            _bndType = Value
        End Set
    End Property

    Private _edgeTrim As Boolean = False
    Public Property edgeTrim() As Boolean
        Get
            Return _edgeTrim
        End Get
        Set(ByVal Value As Boolean)
            _edgeTrim = Value
        End Set
    End Property
    ''' <summary>
    ''' this function writes the properties of this instance as a LandXml element
    ''' </summary>
    ''' <remarks>LandXml is Civil 3D's OpenFileFormat</remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Boundary")
            ' Unlike the optional attributes elsewhere, bndType and edgeTrim are always
            ' written, even when bndType is empty. edgeTrim is written as an XML boolean, "true"
            ' or "false".
            proXmlTextWriter.AttributeString("bndType", bndType)
            proXmlTextWriter.AttributeString("edgeTrim", System.Xml.XmlConvert.ToString(edgeTrim))
            ' Relies on PointList3D having been assigned, as the two-argument constructor does.
            ' The point list writes its element while Boundary is still open, so it becomes
            ' Boundary's child.
            Me.PointList3D.ToLandXml(proXmlTextWriter)
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class

''' <summary>
''' Collection of GBoundary3D objects that produces a Boundaries section for LandXML and a
''' Boundaries folder for KML.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GBoundaries
    Sub New()
        'do nothing
    End Sub
    ''' <summary>
    ''' Declared Friend, so other code in the assembly can reach the list directly. Only GBoundary3D
    ''' instances should be stored here, because both export loops cast every element to
    ''' GBoundary3D.
    ''' </summary>
    Friend _items As New ArrayList
    Public ReadOnly Property Items() As ArrayList
        Get
            Return _items
        End Get
    End Property
    Public Sub Add(ByVal pvoItem As GBoundary3D)
        Try
            _items.Add(pvoItem)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Converts each boundary to a KLineString via its own ToKml, using the document properties,
    ''' and wraps it in a placemark that has a style but no name or description. The new folder is
    ''' attached to proFolder only after all placemarks are built, so a failure partway through
    ''' leaves proFolder unchanged. An empty collection adds nothing.
    ''' </summary>
    Public Sub ToKml(ByRef proFolder As dalnoNex.Xml.KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties)
        Try
            If Items.Count > 0 Then
                Dim loKFolder As New dalnoNex.Xml.KML.KFolder("Boundaries")
                Dim loKLineString As dalnoNex.Xml.KML.KLineString
                Dim loKPlacemark As dalnoNex.Xml.KML.KPlacemark
                For Each loItem As GBoundary3D In Items
                    loKLineString = loItem.ToKml(pvoDocumentProperties)
                    loKPlacemark = New dalnoNex.Xml.KML.KPlacemark(CType(loKLineString, dalnoNex.Xml.KML.KGeometry))
                    ' The leading "#" makes this a reference to a style id inside the same KML
                    ' document.
                    loKPlacemark.styleUrl = "#LineStyle_Boundary"
                    loKFolder.Features.Add(loKPlacemark)
                Next
                proFolder.Features.Add(loKFolder)
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' this function writes the properties of this instance as a LandXml element
    ''' </summary>
    ''' <remarks>LandXml is Civil 3D's OpenFileFormat</remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' With no items, no Boundaries element is written at all, rather than an empty one.
            If Items.Count > 0 Then
                proXmlTextWriter.ElementStart("Boundaries")
                For Each loItem As GBoundary3D In Items
                    loItem.ToLandXml(proXmlTextWriter)
                Next
                proXmlTextWriter.ElementEnd()
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class
''' <summary>
''' Breakline polyline that adds a break type to GPolyLine3D and writes it as a Breakline element
''' wrapping its point list.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GBreakLine3D
    Inherits GPolyLine3D
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Sets the inherited name and desc together with the break type and point list, after the
    ''' default constructor has run.
    ''' </summary>
    Sub New(ByVal pvsName As String, ByVal pvsDesc As String, ByVal pvsType As String, ByRef proPointList As GPointList3D)
        Me.New()
        name = pvsName
        desc = pvsDesc
        breakType = pvsType
        Me.PointList3D = proPointList
    End Sub
    Private _breakType As String = ""
    Public Property breakType() As String
        Get
            Return _breakType
        End Get
        Set(ByVal Value As String)
            _breakType = Value
        End Set
    End Property
    ''' <summary>
    ''' this function writes the properties of this instance as a LandXml element
    ''' </summary>
    ''' <remarks>LandXml is Civil 3D's OpenFileFormat</remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' brkType and name are always written, even when empty. desc is not written to
            ' LandXML, although GBreakLines.ToKml uses it as the placemark description.
            proXmlTextWriter.ElementStart("Breakline")
            proXmlTextWriter.AttributeString("brkType", breakType)
            proXmlTextWriter.AttributeString("name", name)
            Me.PointList3D.ToLandXml(proXmlTextWriter)
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GBreakLines
    Sub New()
        'do nothing
    End Sub
    ''' <summary>
    ''' Unlike GBoundaries, the list can be replaced through the Items setter. Add goes through the
    ''' property, so it always appends to whichever list is current.
    ''' </summary>
    Private _items As New ArrayList
    Public Property Items() As ArrayList
        Get
            Return _items
        End Get
        Set(ByVal Value As ArrayList)
            _items = Value
        End Set
    End Property
    Public Sub Add(ByVal pvoItem As GBreakLine3D)
        Try
            Me.Items.Add(pvoItem)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one placemark per breakline from its KLineString, carrying the breakline's name and
    ''' desc and the breakline style. The folder is attached only when there is at least one item,
    ''' and only after every item has converted.
    ''' </summary>
    Public Sub ToKml(ByRef proFolder As dalnoNex.Xml.KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties)
        Try
            If Items.Count > 0 Then
                Dim loKFolder As New dalnoNex.Xml.KML.KFolder("Breaklines")
                Dim loKLineString As dalnoNex.Xml.KML.KLineString
                Dim loKPlacemark As dalnoNex.Xml.KML.KPlacemark
                For Each loItem As GBreakLine3D In Items
                    loKLineString = loItem.ToKml(pvoDocumentProperties)
                    loKPlacemark = New dalnoNex.Xml.KML.KPlacemark(CType(loKLineString, dalnoNex.Xml.KML.KGeometry))
                    loKPlacemark.name = loItem.name
                    loKPlacemark.description = loItem.desc
                    loKPlacemark.styleUrl = "#LineStyle_Breakline"
                    loKFolder.Features.Add(loKPlacemark)
                Next
                proFolder.Features.Add(loKFolder)
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' this function writes the properties of this instance as a LandXml element
    ''' </summary>
    ''' <remarks>LandXml is Civil 3D's OpenFileFormat</remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' An empty collection writes nothing. Otherwise each breakline writes its own
            ' Breakline element inside a single Breaklines wrapper.
            If Items.Count > 0 Then
                proXmlTextWriter.ElementStart("Breaklines")
                For Each loItem As GBreakLine3D In Items
                    loItem.ToLandXml(proXmlTextWriter)
                Next
                proXmlTextWriter.ElementEnd()
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class
''' <summary>
''' Coordinate-geometry point that adds bearing, code, height and name to GPoint3D. It is written as
''' a CgPoint element whose text content is the coordinate string from ToString.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GCGPoint
    Inherits GPoint3D
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Zero stands for "not set", so a bearing of exactly 0 cannot be told apart from a missing
    ''' bearing, and ToLandXml does not write it.
    ''' </summary>
    Private _bearing As Double = 0 'optional
    Public Property bearing() As Double
        Get
            Return _bearing
        End Get
        Set(ByVal Value As Double)
            _bearing = Value
        End Set
    End Property
    Private _code As String = "" 'optional
    Public Property code() As String
        Get
            Return _code
        End Get
        Set(ByVal Value As String)
            _code = Value
        End Set
    End Property
    ''' <summary>
    ''' Same rule as bearing: a height of exactly 0 is never written as an attribute.
    ''' </summary>
    Private _height As Double = 0 'optional
    Public Property height() As Double
        Get
            Return _height
        End Get
        Set(ByVal Value As Double)
            _height = Value
        End Set
    End Property
    Private _name As String = "" 'optional
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property
    ''' <summary>
    ''' this function writes the properties of this instance as a LandXml element
    ''' </summary>
    ''' <remarks>LandXml is Civil 3D's OpenFileFormat</remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("CgPoint")
            If name <> "" Then proXmlTextWriter.AttributeString("name", name)
            ' Invariant culture keeps the decimal point regardless of the machine's locale. For
            ' example, a bearing of 45.5 is written as "45.5" and never "45,5".
            If bearing <> 0 Then proXmlTextWriter.AttributeString("bearing", bearing.ToString(System.Globalization.CultureInfo.InvariantCulture))
            If code <> "" Then proXmlTextWriter.AttributeString("code", code)
            If height <> 0 Then proXmlTextWriter.AttributeString("height", height.ToString(System.Globalization.CultureInfo.InvariantCulture))
            ' The coordinate text is written after all attributes have been added. For example,
            ' name "P1", no code, bearing 0 and height 0, with North 1200 and East 350 and no
            ' elevation, give a CgPoint element with only a name attribute and the text "1200
            ' 350".
            proXmlTextWriter.AttributeValue(Me.ToString)
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds northing first, then easting, and adds elevation only when HasElevation is true.
    ''' For example, North 1200, East 350, Elevation 15 gives "1200 350 15", and without
    ''' elevation it gives "1200 350". The numbers are written with the invariant culture, so
    ''' the decimal separator is always a point.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim lsReturn As String
        Try
            lsReturn = Me.North.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & Me.East.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' The elevation is appended whenever HasElevation is true, even when its value is 0,
            ' so the text then has three numbers.
            If Me.HasElevation Then lsReturn = lsReturn & " " & Me.Elevation.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Return lsReturn
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
End Class
''' <summary>
''' Named and described group of GCGPoint objects, written as one CgPoints element or one CGPoints
''' KML folder.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GCGPoints
    Sub New()
        'do nothing
    End Sub
    ''' <summary>
    ''' Assigns the backing field directly. This has the same effect as the property assignment used
    ''' in the two-argument constructor.
    ''' </summary>
    Sub New(ByVal pvsName As String)
        Me.New()
        _name = pvsName
    End Sub
    Sub New(ByVal pvsName As String, ByVal pvsDesc As String)
        Me.New()
        Me.name = pvsName
        Me.desc = pvsDesc
    End Sub
    Private _desc As String = ""
    Public Property desc() As String
        Get
            Return _desc
        End Get
        Set(ByVal Value As String)
            _desc = Value
        End Set
    End Property

    Private _Items As New ArrayList
    Public ReadOnly Property Items() As ArrayList
        Get
            Return _Items
        End Get
    End Property
    Private _name As String = ""
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property
    Public Sub Add(ByVal pvoCGPoint As GCGPoint)
        Try
            _Items.Add(pvoCGPoint)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Each point's ToKml returns coordinates, which are wrapped in a KPoint and then a placemark.
    ''' The placemark description is the point's code, not a desc, its name is the point's name, and
    ''' no style is assigned. The folder is attached only after every point has converted.
    ''' </summary>
    Public Sub ToKml(ByRef proFolder As dalnoNex.Xml.KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties)
        Try
            If Items.Count > 0 Then
                Dim loKFolder As New dalnoNex.Xml.KML.KFolder("CGPoints")
                Dim loKCoordinates As dalnoNex.Xml.KML.KCoordinates
                Dim loKPoint As dalnoNex.Xml.KML.KPoint
                Dim loKPlacemark As dalnoNex.Xml.KML.KPlacemark
                For Each loItem As GCGPoint In Items
                    loKCoordinates = loItem.ToKml(pvoDocumentProperties)
                    loKPoint = New dalnoNex.Xml.KML.KPoint(loKCoordinates)
                    loKPlacemark = New dalnoNex.Xml.KML.KPlacemark(CType(loKPoint, dalnoNex.Xml.KML.KGeometry))
                    loKPlacemark.description = loItem.code
                    loKPlacemark.name = loItem.name
                    loKFolder.Features.Add(loKPlacemark)
                Next
                proFolder.Features.Add(loKFolder)
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' this function writes the properties of this instance as a LandXml element
    ''' </summary>
    ''' <remarks>LandXml is Civil 3D's OpenFileFormat</remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' Writes the group's name and desc before any CgPoint child, so both attributes belong
            ' to CgPoints. Each is skipped when empty, and an empty group writes nothing.
            If Items.Count > 0 Then
                proXmlTextWriter.ElementStart("CgPoints")
                If name <> "" Then proXmlTextWriter.AttributeString("name", name)
                If desc <> "" Then proXmlTextWriter.AttributeString("desc", desc)
                For Each loGCGPoint As GCGPoint In Items
                    loGCGPoint.ToLandXml(proXmlTextWriter)
                Next
                proXmlTextWriter.ElementEnd()
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class

''' <summary>
''' Contour line that adds a single elevation to GPolyLine2D and writes a Contour element wrapping
''' its 2D point list.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GContour
    Inherits GPolyLine2D
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The elevation parameter is a Double despite its prefix. It is stored directly in the backing
    ''' field, and the point list is assigned last.
    ''' </summary>
    Sub New(ByVal pvsName As String, ByVal pvsDesc As String, ByVal pviElevation As Double, ByRef proPointlist As GPointList2D)
        Me.New()
        Me.name = pvsName
        Me.desc = pvsDesc
        _elevation = pviElevation
        Me.PointList2D = proPointlist
    End Sub
    ''' <summary>
    ''' Defaults to -1 when never assigned, and that value is then written as elev="-1".
    ''' </summary>
    Private _elevation As Double = -1
    Public Property Elevation() As Double
        Get
            Return _elevation
        End Get
        Set(ByVal Value As Double)
            _elevation = Value
        End Set
    End Property
    ''' <summary>
    ''' this function writes the properties of this instance as a LandXml element
    ''' </summary>
    ''' <remarks>LandXml is Civil 3D's OpenFileFormat</remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Contour")
            ' Always written, using the invariant culture. For example, an elevation of 125.5
            ' becomes elev="125.5".
            proXmlTextWriter.AttributeString("elev", Elevation.ToString(System.Globalization.CultureInfo.InvariantCulture)) 'required Elevation of the Contour
            Me.PointList2D.ToLandXml(proXmlTextWriter)
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class

<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GContours
    Sub New()
        'do nothing
    End Sub
    ''' <summary>
    ''' As with GBreakLines, the list can be replaced through Items, and Add always appends to the
    ''' current list.
    ''' </summary>
    Private _items As New ArrayList
    Public Property Items() As ArrayList
        Get
            Return _items
        End Get
        Set(ByVal Value As ArrayList)
            _items = Value
        End Set
    End Property
    Public Sub Add(ByVal pvoItem As GContour)
        Try
            Me.Items.Add(pvoItem)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Each contour becomes a line-string placemark named after the contour and styled as a
    ''' contour, with no description. The Contours folder is attached to proFolder only when there
    ''' is at least one item.
    ''' </summary>
    Public Sub ToKml(ByRef proFolder As dalnoNex.Xml.KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties)
        Try
            If Items.Count > 0 Then
                Dim loKFolder As New dalnoNex.Xml.KML.KFolder("Contours")
                Dim loKLineString As dalnoNex.Xml.KML.KLineString
                Dim loKPlacemark As dalnoNex.Xml.KML.KPlacemark
                For Each loItem As GContour In Items
                    loKLineString = loItem.ToKml(pvoDocumentProperties)
                    loKPlacemark = New dalnoNex.Xml.KML.KPlacemark(CType(loKLineString, dalnoNex.Xml.KML.KGeometry))
                    loKPlacemark.name = loItem.name
                    loKPlacemark.styleUrl = "#LineStyle_Contour"
                    loKFolder.Features.Add(loKPlacemark)
                Next
                proFolder.Features.Add(loKFolder)
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' this function writes the properties of this instance as a LandXml element
    ''' </summary>
    ''' <remarks>LandXml is Civil 3D's OpenFileFormat</remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' An empty collection writes no Contours element. Otherwise each contour writes itself
            ' inside the wrapper, in the order the items were added.
            If Items.Count > 0 Then
                proXmlTextWriter.ElementStart("Contours")
                For Each loItem As GContour In Items
                    loItem.ToLandXml(proXmlTextWriter)
                Next
                proXmlTextWriter.ElementEnd()
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class
