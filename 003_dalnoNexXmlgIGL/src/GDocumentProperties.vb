' Gathers the export settings the KML output reads, grouped for display in a property grid through
' the System.ComponentModel category, display-name and default-value attributes. GDocument.ToKml
' takes the alignment and surface line colours and widths from the two nested objects and passes
' the same instance to each collection's ToKml, which hands it on to GPoint3D.ToKml for each
' coordinate. The other members store the coordinate reference system, zone, hemispheres and
' linear units as plain values with no checks.
Imports System.ComponentModel

Public Class GDocumentProperties

    ''' <summary>
    ''' Created up front so ToKml can read LineColor and LineWidth on a new instance. The setter
    ''' accepts any value, including Nothing, without validation.
    ''' </summary>
    Private _AlignmentProperties As GAlignmentProperties = New GAlignmentProperties
    <CategoryAttribute("Alignments")> _
    Public Property AlignmentProperties() As GAlignmentProperties
        Get
            Return Me._AlignmentProperties
        End Get
        Set(ByVal value As GAlignmentProperties)
            Me._AlignmentProperties = value
        End Set
    End Property

    Private _CoordinateReferenceSystem As CGIGL.CoordinateReferenceSystemEnum
    ''' <summary>
    ''' DefaultValueAttribute(0) tells designers and serializers that enum value 0 is the default,
    ''' which is also what the unset field holds.
    ''' </summary>
    <CategoryAttribute("Document"), DefaultValueAttribute(0), _
     DisplayName("Coordinate Reference System")> _
    Public Property CoordinateReferenceSystem() As CGIGL.CoordinateReferenceSystemEnum
        Get
            Return Me._CoordinateReferenceSystem
        End Get
        Set(ByVal value As CGIGL.CoordinateReferenceSystemEnum)
            Me._CoordinateReferenceSystem = value
        End Set
    End Property

    Private _Zone As Integer
    <CategoryAttribute("Document"), _
     DisplayName("Zone")> _
    Public Property Zone() As Integer
        Get
            Return Me._Zone
        End Get
        Set(ByVal value As Integer)
            Me._Zone = value
        End Set
    End Property

    Private _HemisphereNS As CGIGL.Hemisphere_NS_Enum
    <CategoryAttribute("Document"), _
     DisplayName("HemisphereNS"), _
     DefaultValueAttribute(0)> _
    Public Property HemisphereNS() As CGIGL.Hemisphere_NS_Enum
        Get
            Return Me._HemisphereNS
        End Get
        Set(ByVal value As CGIGL.Hemisphere_NS_Enum)
            Me._HemisphereNS = value
        End Set
    End Property

    Private _HemisphereWE As CGIGL.Hemisphere_WE_Enum
    <CategoryAttribute("Document"), _
     DisplayName("HemisphereWE")> _
    Public Property HemisphereWE() As CGIGL.Hemisphere_WE_Enum
        Get
            Return Me._HemisphereWE
        End Get
        Set(ByVal value As CGIGL.Hemisphere_WE_Enum)
            Me._HemisphereWE = value
        End Set
    End Property

    Private _Units As CGIGL.LinearUnitsEnum
    <CategoryAttribute("Document"), _
     DisplayName("Units")> _
    Public Property Units() As CGIGL.LinearUnitsEnum
        Get
            Return Me._Units
        End Get
        Set(ByVal value As CGIGL.LinearUnitsEnum)
            Me._Units = value
        End Set
    End Property

    ''' <summary>
    ''' Also created up front. ToKml reads its boundary, breakline, contour, grid and TIN colours
    ''' and widths for five of its six line styles.
    ''' </summary>
    Private _SurfaceProperties As GSurfaceProperties = New GSurfaceProperties
    <CategoryAttribute("Surfaces")> _
    Public Property SurfaceProperties() As GSurfaceProperties
        Get
            Return Me._SurfaceProperties
        End Get
        Set(ByVal value As GSurfaceProperties)
            Me._SurfaceProperties = value
        End Set
    End Property

    Public Sub New()
    End Sub

End Class
