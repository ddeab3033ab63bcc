Imports System.Xml.Serialization
Imports dalnoNex.Xml.TextWriter

''' <summary>
''' GProfAlign holds an ordered mix of GPVI and GParaCurve items under an optional name and
''' writes them as a LandXML ProfAlign inside a Profile.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GProfAlign
#Region "Public Properties"

    Public Property Items() As ArrayList
    Public Property name() As String

#End Region

#Region "Public Methods"

    Public Sub New()
        MyBase.New()
        ' Items starts empty rather than Nothing, so ToLandXml and ToPolyLine3D can read it
        ' directly.
        Me.Items = New ArrayList
    End Sub

    ''' <summary>
    ''' Export the GProfAlign properties to LandXml
    ''' LandXml is autodesk XMl
    ''' reference: http://www.landxml.org/
    ''' </summary>
    ''' <param name="proXmlTextWriter"></param>
    ''' <remarks></remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As DalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            '
            proXmlTextWriter.ElementStart("Profile")
            proXmlTextWriter.ElementStart("ProfAlign")
            ' The name attribute must come straight after ElementStart, before any child
            ' element. In VB, Nothing compares equal to "", so both a null and an empty name
            ' leave the attribute out.
            If Me.name <> "" Then proXmlTextWriter.AttributeString("name", Me.name)
            '
            For Each loItem As Object In Me.Items
                ' Items are written in list order. Anything other than a GPVI or a GParaCurve
                ' is skipped without error.
                If TypeOf loItem Is GPVI Then DirectCast(loItem, GPVI).ToLandXml(proXmlTextWriter)
                If TypeOf loItem Is GParaCurve Then DirectCast(loItem, GParaCurve).ToLandXml(proXmlTextWriter)
            Next
            '
            proXmlTextWriter.ElementEnd() 'ProfAlign
            proXmlTextWriter.ElementEnd() 'Profile
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Get a GPolyLine3D for the Profile Alignment
    ''' </summary>
    ''' <returns>GPolyLine3D, Nothing if the Profile Alignment has no items</returns>
    ''' <remarks></remarks>
    Public Function ToPolyLine3D() As GPolyLine3D
        Try
            '
            Dim Results As New GPolyLine3D
            '
            If Me.Items.Count > 0 Then
                For Each loItem As Object In Me.Items
                Next
            Else
                ' With no items the result is Nothing, not an empty polyline, so callers must
                ' test for Nothing.
                Results = Nothing
            End If
            '
            Return Results
            '
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region

End Class


''' <summary>
''' The class ProfAligns provides a container for ProfAlign classes.
''' </summary>
''' <remarks>
''' [xsd] reference: http://www.landxml.org/schema/LandXML-1.2/LandXML-1.2_with_T.xsd
''' 1) xsd: file must be in the same folder as the VB solution
''' 2) File->Save As-> (C:\Program Files\SDK90\Bin) xsd.exe
''' </remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GProfAligns
#Region "Public Properties"

    ''' <summary>
    ''' Gets or sets a list of ProfAlign classes defining Gradient Profile
    ''' </summary>
    ''' <value>Items as an ArrayList</value>
    ''' <returns>List of ProfAlign classes defining Gradient Profile as an ArrayList</returns>
    Public Property Items() As ArrayList

#End Region

#Region "Public Methods"

    Public Sub New()
        MyBase.New()
        '
        Me.Items = New ArrayList
    End Sub

    ''' <summary>
    ''' Adds a ProfAlign to the ProfAligns
    ''' </summary>
    ''' <param name="pvoProfAlign"></param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal pvoProfAlign As GProfAlign)
        Try
            ' Duplicates and Nothing are stored as given; no check is made.
            Me.Items.Add(pvoProfAlign)
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region

End Class

''' <summary>
''' The class Profile describes the vertical geometry
''' </summary>
''' <remarks>
''' [xsd] reference: http://www.landxml.org/schema/LandXML-1.2/LandXML-1.2_with_T.xsd
''' 1) xsd: file must be in the same folder as the VB solution
''' 2) File->Save As-> (C:\Program Files\SDK90\Bin) xsd.exe
''' </remarks>
Public Class GProfile
#Region "Public Properties"

    Public Property Items() As ArrayList
    Public Property name() As String
    Public Property StationEnd() As Double
    Public Property StationStart() As Double

#End Region

#Region "Public Methods"

    Public Sub New()
        MyBase.New()
        '
        Me.Items = New ArrayList
        Me.name = ""
        '
        Me.StationStart = 0
        ' Both stations start at 0, so a new profile has zero length until they are set.
        Me.StationEnd = 0

    End Sub

#End Region

End Class


''' <summary>
''' The class ProfSurf describes the vertical geometry of an alignment
''' </summary>
''' <remarks>
''' [xsd] reference: http://www.landxml.org/schema/LandXML-1.2/LandXML-1.2_with_T.xsd
''' 1) xsd: file must be in the same folder as the VB solution
''' 2) File->Save As-> (C:\Program Files\SDK90\Bin) xsd.exe
''' </remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GProfSurf
    Inherits GBase

#Region "Public Properties"

    ''' <summary>
    ''' Gets or Sets a list of PointList3D features
    ''' </summary>
    ''' <value>PointList3D as an ArrayList</value>
    ''' <returns>List of PointList3D features as an ArrayList</returns>
    Public Property PointLists() As ArrayList

    ''' <summary>
    ''' Gets or sets the state
    ''' </summary>
    ''' <value>state as a String</value>
    ''' <returns>state as a String</returns>
    Public Property state() As String


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Create a new instance of ProfSurf
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        Me.PointLists = New ArrayList
        ' state starts as "" rather than Nothing.
        Me.state = ""
    End Sub

#End Region

End Class


''' <summary>
''' The class Property provides a container for Property value pairs.
''' Properties are necessary due to the fact that no value can be specified more than once in LandXml
''' </summary>
''' <remarks>
''' [xsd] reference: http://www.landxml.org/schema/LandXML-1.2/LandXML-1.2_with_T.xsd
''' 1) xsd: file must be in the same folder as the VB solution
''' 2) File->Save As-> (C:\Program Files\SDK90\Bin) xsd.exe
''' </remarks>
<XmlRoot("property")> Public Class GProperty
#Region "Public Properties"

    Public Property Name() As String
    Public Property Value() As String


#End Region

#Region "Public Methods"

    Public Sub New()
        MyBase.New()
        '
        Name = ""
        Value = ""
        '
    End Sub

    Public Sub New(ByVal pvsName As String, ByVal pvsValue As String)
        ' Me.New() runs first to set the "" defaults, then the arguments overwrite them.
        ' Passing Nothing leaves Nothing.
        Me.New()
        '
        Name = pvsName
        Value = pvsValue
    End Sub

    ''' <summary>
    ''' Export the Component to Xml
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ToXml(ByRef proXmlTextWriter As DalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' The element written here is "Property" with Name and Value children. XmlRoot
            ' gives "property" to XmlSerializer, so the two ways of writing a GProperty
            ' produce different element names.
            proXmlTextWriter.ElementStart("Property")
            proXmlTextWriter.ElementString("Name", Me.Name)
            proXmlTextWriter.ElementString("Value", Me.Value)
            proXmlTextWriter.ElementEnd() 'Name-Value-Pair
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region

End Class

''' <summary>
''' Provides a vertical point of intersection (station and elevation) of a ProfAlign.
''' </summary>
''' <remarks>
''' [xsd] reference: http://www.landxml.org/schema/LandXML-1.2/LandXML-1.2_with_T.xsd
''' 1) xsd: file must be in the same folder as the VB solution
''' 2) File->Save As-> (C:\Program Files\SDK90\Bin) xsd.exe
''' </remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GPVI
#Region "Public Properties"

    Public Property elevation() As Double
    Public Property station() As Double


#End Region

#Region "Public Methods"

    Public Sub New()
        MyBase.New()
        '
        Me.elevation = 0
        Me.station = 0

    End Sub

    Public Sub New(ByVal pvsText As String)
        Me.New()
        Try
            Dim loColl As String() = pvsText.Trim.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            '
            If loColl(0).Trim <> "" Then Me.station = Double.Parse(loColl(0), System.Globalization.CultureInfo.InvariantCulture)
            If loColl(1).Trim <> "" Then Me.elevation = Double.Parse(loColl(1), System.Globalization.CultureInfo.InvariantCulture)

        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Public Sub New(ByVal Station As Double, ByVal Elevation As Double)
        ' Me.New() sets the zero defaults before the arguments replace them.
        Me.New()
        Try
            Me.station = Station
            Me.elevation = Elevation
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Return Vlaue in string format
    ''' </summary>
    ''' <returns>Value as a String</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Try
            ' Station then elevation with one space between them, the same layout the String
            ' constructor reads back.
            Return Me.station.ToString & " " & Me.elevation.ToString
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Export the Component to Xml
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ToLandXml(ByRef proXmlTextWriter As DalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' Writes one PVI element holding "station elevation", for example <PVI>100.5
            ' 12.3</PVI>.
            proXmlTextWriter.ElementString("PVI", Me.station.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & Me.elevation.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region

End Class
