' GAlignment holds one alignment's length, start station, horizontal geometry (GCoordGeom) and
' vertical profiles (GProfAligns), and hands its output work to those children. KML output draws
' only the horizontal geometry into a folder the caller supplies. LandXML output writes one
' Alignment element: the attributes first, then the CoordGeom child, then each ProfAlign child.
' ToPolyline3D returns whatever CoordGeom builds. Each method rethrows a failure as a new
' Exception whose message is prefixed with the declaring type and method name, so messages from
' nested calls stack these prefixes.
Imports System.Reflection
Imports dalnoNex.Xml.TextWriter
Imports dalnoNex.Xml.KML

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
<System.Runtime.InteropServices.Guid("E15EB3CE-8004-4fb4-9F2C-0D69A733D6ED")> _
Public Class GAlignment
    Inherits GBase

#Region " Variables "
    ''' <summary>
    ''' The length is stored as it is given; nothing in this class derives it from CoordGeom.
    ''' </summary>
    Private _length As Double = 0
    Private _staStart As Double = 0
    ''' <summary>
    ''' A new instance starts with an empty GCoordGeom and an empty GProfAligns, so both output
    ''' methods can run on a freshly constructed alignment.
    ''' </summary>
    Private _CoordGeom As New GCoordGeom
    Private _ProfAligns As New GProfAligns
#End Region

#Region " Properties "
    Public Property length() As Double
        Get
            Return _length
        End Get
        Set(ByVal Value As Double)
            _length = Value
        End Set
    End Property

    ''' <summary>
    ''' Starting station value for the alignment.
    ''' </summary>
    Public Property staStart() As Double
        Get
            Return _staStart
        End Get
        Set(ByVal Value As Double)
            _staStart = Value
        End Set
    End Property

    Public Property CoordGeom() As GCoordGeom
        Get
            Return _CoordGeom
        End Get
        Set(ByVal Value As GCoordGeom)
            _CoordGeom = Value
        End Set
    End Property
    Public Property ProfAligns() As GProfAligns
        Get
            Return _ProfAligns
        End Get
        Set(ByVal Value As GProfAligns)
            _ProfAligns = Value
        End Set
    End Property
#End Region 'Properties

#Region " Methods "
    ''' <summary>
    ''' Only the horizontal geometry goes into KML; the vertical profile data is not written here.
    ''' </summary>
    Public Sub ToKml(ByRef proFolder As KFolder, ByVal pvoDocumentProperties As GDocumentProperties)
        Try
            CoordGeom.ToKml(proFolder, pvoDocumentProperties)
        Catch ex As Exception
            ' GetCurrentMethod resolves to this method, so the message reads "Error in
            ' <type>.ToKml:" followed by the inner message; the caught exception is not attached
            ' as InnerException.
            Dim strMsg As String = "Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod().Name & ":" & ex.Message
            Throw New System.Exception(strMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Attributes are written before CoordGeom because no attribute can follow a child element. An
    ''' empty name or desc is omitted. Length and staStart are always written, formatted by
    ''' Double.ToString under the invariant culture.
    ''' </summary>
    Public Sub ToLandXml(ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Alignment")
            If name <> "" Then
                proXmlTextWriter.AttributeString("name", name)
            End If
            If desc <> "" Then
                proXmlTextWriter.AttributeString("desc", desc)
            End If
            proXmlTextWriter.AttributeString("length", length.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.AttributeString("staStart", staStart.ToString(System.Globalization.CultureInfo.InvariantCulture))
            ' The child elements must be written between ElementStart and the ElementEnd call
            ' below, which closes Alignment.
            CoordGeom.ToLandXml(proXmlTextWriter)
            ' ProfAligns can be set to Nothing through its setter, so it is tested before the
            ' loop.
            If Not ProfAligns Is Nothing Then
                For Each oProfAlign As GProfAlign In ProfAligns.Items
                    oProfAlign.ToLandXml(proXmlTextWriter)
                Next
            End If
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Dim strMsg As String = "Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod().Name & ":" & ex.Message
            Throw New System.Exception(strMsg)
        End Try 'GAlignment.toLandXml()
    End Sub 'GAlignment.toLandXml()

    Public Function ToPolyline3D() As GPolyLine3D
        Try
            Dim polyline As New GPolyLine3D

            ' The GPolyLine3D created above is replaced here, so the caller gets the object that
            ' CoordGeom.ToPolyLine3D returns.
            polyline = Me.CoordGeom.ToPolyLine3D

            Return polyline
        Catch ex As Exception
            Dim strMsg As String = "Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod().Name & ":" & ex.Message
            Throw New System.Exception(strMsg)
        End Try
    End Function


#End Region 'Methods


End Class 'GAlignment
