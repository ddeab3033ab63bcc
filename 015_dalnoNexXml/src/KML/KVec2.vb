' Holds a two-dimensional offset whose x and y each carry their own unit string, and writes it as
' one empty XML element with four attributes. Callers set the values through the properties or the
' four-argument constructor, then call ToKml with an open CXmlTextWriter. Unset values write as 0
' with "pixels" units.
Option Strict On
Option Explicit On
Namespace KML
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class KVec2

#Region "Properties"
    Private _x As Double = 0
    Public Property x() As Double
        Get
            Return _x
        End Get
        Set(ByVal value As Double)
            _x = value
        End Set
    End Property

    ''' <summary>
    ''' Both axes default to "pixels". The unit strings are written to the attributes exactly as
    ''' given, with no check.
    ''' </summary>
    Private _xunits As String = "pixels"
    Public Property xunits() As String
        Get
            Return _xunits
        End Get
        Set(ByVal value As String)
            _xunits = value
        End Set
    End Property

    Private _y As Double = 0
    Public Property y() As Double
        Get
            Return _y
        End Get
        Set(ByVal value As Double)
            _y = value
        End Set
    End Property

    Private _yunits As String = "pixels"
    Public Property yunits() As String
        Get
            Return _yunits
        End Get
        Set(ByVal value As String)
            _yunits = value
        End Set
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Create a new instance of a KVec2
    ''' </summary>
    ''' <remarks>proX = 0
    ''' proXUnits = "pixels"
    ''' proY = 0
    ''' proYUnits = "pixels"
    ''' </remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Create a new instance of a KVec2 with the specified values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal pvdX As Double, ByVal pvsXUnits As String, ByVal pvdY As Double, ByVal pvsYUnits As String)
        ' Chains to the parameterless constructor, then replaces all four defaults with the
        ' arguments.
        Me.New()
        Try
            _x = pvdX
            _xunits = pvsXUnits
            _y = pvdY
            _yunits = pvsYUnits
        Catch ex As Exception
            Throw New Exception("Error in KVec2.New():" & ex.Message)
        End Try
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' The caller picks the element name, so one vector can be written under different tags. The
    ''' element gets attributes only, with no content.
    ''' </summary>
    Public Sub ToKml(ByRef proXmlTextWriter As TextWriter.CXmlTextWriter, ByVal pvsElementName As String)
        Try
            proXmlTextWriter.ElementStart(pvsElementName)
            ' InvariantCulture keeps the decimal point fixed, so 0.5 is written as "0.5", not
            ' "0,5", whatever the thread culture.
            proXmlTextWriter.AttributeString("x", x.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.AttributeString("y", y.ToString(System.Globalization.CultureInfo.InvariantCulture))
            proXmlTextWriter.AttributeString("xunits", xunits)
            proXmlTextWriter.AttributeString("yunits", yunits)
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            ' Only the inner message is kept, with the method name added in front.
            Throw New Exception("Error in KVec2.ToKml():" & ex.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
