''' <summary>
''' GAlignmentProperties holds the display settings for alignments and appears as an expandable node
''' in a property grid. The ExpandableObjectConverter lets the grid expand it, and ToString supplies
''' the collapsed label. Category and DisplayName group and label the two properties. Lines default
''' to aqua with width 1, and DefaultValue(1) matches the field's initializer.
''' </summary>
<System.ComponentModel.Description("Expand to see Alignment options")> _
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Class GAlignmentProperties
    Private _LineColor As System.Drawing.Color = System.Drawing.Color.Aqua
    Private _LineWidth As Integer = 1
    <System.ComponentModel.Category("Alignments")> _
    <System.ComponentModel.DisplayName("Line Color")> _
    Public Property LineColor() As System.Drawing.Color
        Get
            Return _LineColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _LineColor = Value
        End Set
    End Property
    <System.ComponentModel.DisplayName("Line Width")> _
    <System.ComponentModel.DefaultValue(1)> _
    <System.ComponentModel.Category("Alignments")> _
    Public Property LineWidth() As Integer
        Get
            Return _LineWidth
        End Get
        Set(ByVal Value As Integer)
            _LineWidth = Value
        End Set
    End Property
    Public Overrides Function ToString() As String
        Return "Alignment Display Properties"
    End Function

End Class
