Option Strict Off
Option Explicit On

''' <summary>
''' A LandXML surface: its TIN definition and the source data (boundaries, breaklines, contours and
''' data points) it was built from.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GSurface
    Inherits GBase

    ''' <summary>
    ''' Each source collection is created together with the surface and exposed only through a
    ''' read-only property. Callers therefore fill these lists rather than replace them, and ToKml
    ''' and ToLandXml read these same instances.
    ''' </summary>
    Private _Boundaries As New GBoundaries
    Private _Breaklines As New GBreakLines
    Private _Contours As New GContours
    Private _DataPoints As New GDataPoints
    ''' <summary>
    ''' Holds the surface Definition. ToLandXml writes it only when its Items list has at least one
    ''' entry.
    ''' </summary>
    Private _TINs As New GTINs

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' name and desc come from GBase. ToLandXml leaves out either attribute when it is the empty
    ''' string.
    ''' </summary>
    Public Sub New(ByVal pvsName As String, ByVal pvsDesc As String)
        Me.New()
        Me.name = pvsName
        Me.desc = pvsDesc
    End Sub

    Public ReadOnly Property Boundaries() As GBoundaries
        Get
            Return Me._Boundaries
        End Get
    End Property

    Public ReadOnly Property Breaklines() As GBreakLines
        Get
            Return Me._Breaklines
        End Get
    End Property

    Public ReadOnly Property Contours() As GContours
        Get
            Return Me._Contours
        End Get
    End Property

    Public ReadOnly Property DataPoints() As GDataPoints
        Get
            Return Me._DataPoints
        End Get
    End Property

    Public ReadOnly Property TINs() As GTINs
        Get
            Return Me._TINs
        End Get
    End Property

    ''' <summary>
    ''' Adds the TINs and the source data to proFolder, each collection in its own folder.
    ''' </summary>
    Public Sub ToKml(ByRef proFolder As KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties)
        ' The five collections are added to proFolder in this order, TINs first, so their folders
        ' appear in that order.
        Try
            Me.TINs.ToKml(proFolder, pvoDocumentProperties)
            Me.Boundaries.ToKml(proFolder, pvoDocumentProperties)
            Me.Breaklines.ToKml(proFolder, pvoDocumentProperties)
            Me.Contours.ToKml(proFolder, pvoDocumentProperties)
            Me.DataPoints.ToKml(proFolder, pvoDocumentProperties)
        Catch ex As Exception
            ' The new exception's message prefixes the type and method name to ex.Message, so
            ' errors from nested writers read as a chain of locations.
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one Surface element: SourceData first when it holds anything, then the TIN
    ''' Definition when there is a TIN.
    ''' </summary>
    Public Sub ToLandXml(ByRef proXmlTextWriter As TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Surface")
            If Me.name <> "" Then proXmlTextWriter.AttributeString("name", Me.name)
            If Me.desc <> "" Then proXmlTextWriter.AttributeString("desc", Me.desc)
            ' A positive total of the four counts opens SourceData and then calls all four
            ' writers, including those with no items. For example, 0 boundaries + 1 breakline + 0
            ' + 0 = 1 is enough.
            If Me.Boundaries.Items.Count + Me.Breaklines.Items.Count + Me.Contours.Items.Count + Me.DataPoints.Items.Count > 0 Then
                proXmlTextWriter.ElementStart("SourceData")
                Me.Boundaries.ToLandXml(proXmlTextWriter)
                Me.Breaklines.ToLandXml(proXmlTextWriter)
                Me.Contours.ToLandXml(proXmlTextWriter)
                Me.DataPoints.ToLandXml(proXmlTextWriter)
                ' Closes SourceData before the TINs are written, so the Definition becomes a
                ' sibling of SourceData inside Surface, not a child of it.
                proXmlTextWriter.ElementEnd()
            End If
            If Me.TINs.Items.Count > 0 Then Me.TINs.ToLandXml(proXmlTextWriter)
            ' Closes the Surface element opened at the top. It runs even when neither child was
            ' written, leaving an element that carries only its attributes.
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class

''' <summary>
''' An ordered list of surfaces. Items is an untyped ArrayList, and both loops below take each entry
''' as a GSurface.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GSurfaces

    Private _Items As New ArrayList

    Public Sub New()
    End Sub

    Public ReadOnly Property Items() As ArrayList
        Get
            Return Me._Items
        End Get
    End Property

    ''' <summary>
    ''' No null or duplicate check is made. A surface added twice is written twice by both ToKml and
    ''' ToLandXml.
    ''' </summary>
    Public Sub Add(ByVal pvoSurface As GSurface)
        Try
            Me._Items.Add(pvoSurface)
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' One folder per surface, named after it, appended to proFolder in list order.
    ''' </summary>
    Public Sub ToKml(ByRef proFolder As KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties)
        Try
            For Each oSurface As GSurface In Me.Items
                ' The folder is named after the surface and filled by the surface before it is
                ' appended. proFolder only ever receives completed folders.
                Dim oKFolder As New KML.KFolder(oSurface.name)
                oSurface.ToKml(oKFolder, pvoDocumentProperties)
                proFolder.Features.Add(oKFolder)
            Next
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' An empty list writes no Surfaces element.
    ''' </summary>
    Public Sub ToLandXml(ByRef proXmlTextWriter As TextWriter.CXmlTextWriter)
        Try
            ' The count check keeps an empty list from producing an empty Surfaces element.
            If Me.Items.Count > 0 Then
                proXmlTextWriter.ElementStart("Surfaces")
                For Each oSurface As GSurface In Me.Items
                    oSurface.ToLandXml(proXmlTextWriter)
                Next
                proXmlTextWriter.ElementEnd()
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class
