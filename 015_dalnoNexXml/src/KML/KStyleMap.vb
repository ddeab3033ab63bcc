Option Strict On
Option Explicit On
Imports VBACollectionFactory
Imports VBA
Namespace KML
''' <summary>
''' AutoDual exposes this class's members to COM clients, so changing members or their order changes
''' the COM interface.
''' </summary>
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class KStyleMap

    Private _id As String = ""
    Public Property id() As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing unless the three-argument constructor fills it. ToKml then writes no pairs.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Property Pairs() As VBA.Collection

    ''' <summary>
    ''' Create a new instance of a KStyleMap with id = ""
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Create a new instance of a KStyleMap with id = pvsID
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal pvsID As String)
        Me.New()
        id = pvsID
    End Sub

    ''' <summary>
    ''' Create a new instance of a KStyleMap with id = pvsID
    ''' This constructor is used to specify the url's to be used for the two styles
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal pvsID As String, ByVal pvsNormalStyleUrl As String, ByVal pvsHighlightStyleUrl As String)
        Me.New()
        Dim oCollectionFactory As New CollectionFactoryClass
        id = pvsID
        ' "normal" and "highlight" are the KML StyleMap pair keys. The normal pair is added first
        ' and written first.
        Dim oPair1 As KPair = New KPair("normal", pvsNormalStyleUrl)
        Dim oPair2 As New KPair("highlight", pvsHighlightStyleUrl)
        Pairs = oCollectionFactory.NewVBACollection
        Pairs.Add(CObj(oPair1))
        Pairs.Add(CObj(oPair2))
    End Sub

    Public Sub ToKml(ByRef proXmlTextWriter As TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("StyleMap")
            ' With an empty id, the StyleMap gets no id attribute at all.
            If id <> "" Then
                proXmlTextWriter.AttributeString("id", id)
            End If
            If Not Pairs Is Nothing Then
                Dim oPair As KPair
                ' Every item in Pairs must be a KPair, or the loop fails when it converts the
                ' item.
                For Each oPair In Pairs
                    oPair.ToKml(proXmlTextWriter)
                Next oPair
            End If
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in KStyleMap.ToKml():" & ex.Message)
        End Try
    End Sub

End Class
End Namespace
