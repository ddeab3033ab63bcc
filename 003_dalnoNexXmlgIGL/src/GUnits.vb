''' <summary>
''' Holds seven unit names as strings and writes them out as a LandXML Units element. The properties
''' take any value without checks, and ToLandXml reads them only when called, so the output reflects
''' whatever was set last. The linear unit alone decides whether the child element is Imperial or
''' Metric, and the other six only become attributes. Attributes are written in a fixed order: area,
''' linear, volume, temperature, pressure, angular, direction.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GUnits
    ''' <summary>
    ''' Every unit starts as an empty string rather than Nothing, so readers can compare or
    ''' concatenate without null checks.
    ''' </summary>
    Private _angularUnit As String = ""
    ''' <summary>
    ''' [String] in brackets is the same System.String type.
    ''' </summary>
    Public Property angularUnit() As [String]
        Get
            Return _angularUnit
        End Get
        Set(ByVal Value As [String])
            _angularUnit = Value
        End Set
    End Property

    Private _areaUnit As String = ""
    Public Property areaUnit() As [String]
        Get
            Return _areaUnit
        End Get
        Set(ByVal Value As [String])
            _areaUnit = Value
        End Set
    End Property


    Private _directionUnit As String = ""
    Public Property directionUnit() As [String]
        Get
            Return _directionUnit
        End Get
        Set(ByVal Value As [String])
            _directionUnit = Value
        End Set
    End Property

    Private _linearUnit As String = ""
    Public Property linearUnit() As [String]
        Get
            Return _linearUnit
        End Get
        Set(ByVal Value As [String])
            _linearUnit = Value
        End Set
    End Property

    Private _pressureUnit As [String] = ""
    Public Property pressureUnit() As [String]
        Get
            Return _pressureUnit
        End Get
        Set(ByVal Value As [String])
            _pressureUnit = Value
        End Set
    End Property

    Private _temperatureUnit As [String] = ""
    Public Property temperatureUnit() As [String]
        Get
            Return _temperatureUnit
        End Get
        Set(ByVal Value As [String])
            _temperatureUnit = Value
        End Set
    End Property

    Private _volumeUnit As [String] = ""
    Public Property volumeUnit() As [String]
        Get
            Return _volumeUnit
        End Get
        Set(ByVal Value As [String])
            _volumeUnit = Value
        End Set
    End Property

    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' The units go on one Metric or Imperial child, picked by the linear unit; empty
            ' units are left out.
            proXmlTextWriter.ElementStart("Units")
            ' Only these four exact strings choose Imperial. Any other value falls through to
            ' Metric, for example "meter" or an empty linearUnit.
            Select Case linearUnit
                Case "foot", "USSurveyFoot", "inch", "mile" : proXmlTextWriter.ElementStart("Imperial")
                Case Else : proXmlTextWriter.ElementStart("Metric")
            End Select
            ' VB treats Nothing as equal to "" here, so a unit set to Nothing is also left out
            ' instead of being written as an empty attribute.
            If areaUnit <> "" Then proXmlTextWriter.AttributeString("areaUnit", areaUnit)
            If linearUnit <> "" Then proXmlTextWriter.AttributeString("linearUnit", linearUnit)
            If volumeUnit <> "" Then proXmlTextWriter.AttributeString("volumeUnit", volumeUnit)
            If temperatureUnit <> "" Then proXmlTextWriter.AttributeString("temperatureUnit", temperatureUnit)
            If pressureUnit <> "" Then proXmlTextWriter.AttributeString("pressureUnit", pressureUnit)
            If angularUnit <> "" Then proXmlTextWriter.AttributeString("angularUnit", angularUnit)
            If directionUnit <> "" Then proXmlTextWriter.AttributeString("directionUnit", directionUnit)
            ' Two elements were opened, so two ElementEnd calls are needed: the first closes
            ' Imperial or Metric, the second closes Units. Example: linearUnit "foot" and areaUnit
            ' "squareFoot" with the rest empty gives Units holding one Imperial child with
            ' areaUnit then linearUnit.
            proXmlTextWriter.ElementEnd()
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            ' The rethrown message names this class and ToLandXml, followed by the original
            ' message.
            Throw New Exception("Error in " _
                                & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                                & "." _
                                & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                                & ":" & ex.Message)
        End Try
    End Sub
End Class
