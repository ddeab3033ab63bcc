Namespace KML
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public MustInherit Class KColorStyle
    ''' <summary>
    ''' color and colorMode start at the IKML defaults, so ToKml writes neither element until a
    ''' setter gives one of them a different value.
    ''' </summary>
    Private _color As String = IKML.DV_color
    Private _colorMode As String = IKML.DV_colorMode
    ''' <summary>
    ''' id has no default and stays Nothing until set; ToKml never writes it.
    ''' </summary>
    Private _id As String
    Public Property color() As String
        Get
            Return _color
        End Get
        Set(ByVal Value As String)
            ' Any string is stored as given; setting a value back to its default makes ToKml skip
            ' that element again.
            _color = Value
        End Set
    End Property
    Public Property colorMode() As String
        Get
            Return _colorMode
        End Get
        Set(ByVal Value As String)
            _colorMode = Value
        End Set
    End Property
    Public Property id() As String
        Get
            Return _id
        End Get
        Set(ByVal Value As String)
            _id = Value
        End Set
    End Property
    ''' <summary>
    ''' Writes only values that differ from the defaults, so an unchanged style adds no color or
    ''' colorMode elements.
    ''' </summary>
    Public Sub ToKml(ByRef proXmlTextWriter As TextWriter.CXmlTextWriter)
        Try

            ' color is checked and written before colorMode, so when both differ from their
            ' defaults the elements come out in that order.
            If Me.color <> IKML.DV_color Then proXmlTextWriter.ElementString(IKML.element_color, Me.color)
            If Me.colorMode <> IKML.DV_colorMode Then proXmlTextWriter.ElementString(IKML.element_colorMode, Me.colorMode)

        Catch oEx As Exception
            ' Only the caught exception's message text is kept, prefixed with the method name; its
            ' type and stack trace are not passed on.
            Throw New Exception("Error in ToKml:" & oEx.Message)
        End Try
    End Sub

End Class
End Namespace
