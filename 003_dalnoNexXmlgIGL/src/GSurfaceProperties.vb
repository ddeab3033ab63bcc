' Holds the colors and line widths for drawing surface features (boundaries, breaklines, contours,
' data points, grids and TIN edges) in a form a property grid can show. The class-level converter
' lets it expand under a parent property, the Category and DisplayName attributes group and label
' each entry, and the constructor supplies the starting values.
Imports System.ComponentModel
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter)), _
Description("Expand to see Surface options")> _
Public Class GSurfaceProperties

    <Category("Surfaces")> _
    <DisplayName("Boundary Color")> _
    Public Property BoundaryColor() As System.Drawing.Color

    ''' <summary>
    ''' DefaultValue(1) only tells the designer which value counts as the default for display and
    ''' reset; the value itself comes from the constructor.
    ''' </summary>
    <Category("Surfaces")> _
    <DisplayName("Boundary Width")> _
    <DefaultValue(1)> _
    Public Property BoundaryWidth() As Integer

    <Category("Surfaces")> _
    <DisplayName("Breakline Color")> _
    Public Property BreaklineColor() As System.Drawing.Color

    <Category("Surfaces")> _
    <DisplayName("Breakline Width")> _
    <DefaultValue(1)> _
    Public Property BreaklineWidth() As Integer

    <Category("Surfaces")> _
    <DisplayName("Contour Color")> _
    Public Property ContourColor() As System.Drawing.Color

    <Category("Surfaces")> _
    <DisplayName("Contour Width")> _
    <DefaultValue(1)> _
    Public Property ContourWidth() As Integer

    <Category("Surfaces")> _
    <DisplayName("DataPoint Color")> _
    Public Property DataPointColor() As System.Drawing.Color

    <Category("Surfaces")> _
    <DisplayName("Grid Color")> _
    Public Property GridColor() As System.Drawing.Color

    <Category("Surfaces")> _
    <DisplayName("Grid Width")> _
    <DefaultValue(1)> _
    Public Property GridWidth() As Integer

    <Category("Surfaces")> _
    <DisplayName("TIN Color")> _
    Public Property TinColor() As System.Drawing.Color

    <Category("Surfaces")> _
    <DisplayName("TIN Width")> _
    <DefaultValue(1)> _
    Public Property TinWidth() As Integer


    ''' <summary>
    ''' Properties are set in two passes, and where a property is assigned twice the second value
    ''' stands, so GridColor ends as Gainsboro and TinColor as Teal.
    ''' </summary>
    Public Sub New()
        ContourColor = System.Drawing.Color.CadetBlue
        ContourWidth = 1
        DataPointColor = System.Drawing.Color.Yellow
        GridColor = System.Drawing.Color.Green
        TinColor = System.Drawing.Color.Thistle
        BoundaryColor = System.Drawing.Color.Blue
        BoundaryWidth = 1
        BreaklineColor = System.Drawing.Color.Brown
        BreaklineWidth = 1

        ContourColor = System.Drawing.Color.CadetBlue
        ContourWidth = 1
        DataPointColor = System.Drawing.Color.Yellow
        GridColor = System.Drawing.Color.Gainsboro
        GridWidth = 1
        TinColor = System.Drawing.Color.Teal
        TinWidth = 1

    End Sub

    ''' <summary>
    ''' Text shown on the collapsed row in a property grid in place of the type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "Surface Display Properties"
    End Function

End Class
