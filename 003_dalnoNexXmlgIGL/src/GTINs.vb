Imports System.IO
''' <summary>
''' Exposed to COM through an AutoDual class interface. Holds a named, ordered list of GTIN objects,
''' and both exports walk that list in insertion order.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GTINs
    ''' <summary>
    ''' An untyped ArrayList. Add only takes a GTIN, but Items hands out this same list, so anything
    ''' added through it must also be a GTIN for the For Each casts in ToKml and ToLandXml to
    ''' succeed.
    ''' </summary>
    Private _Items As System.Collections.ArrayList

    Private _name As String

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property


    ''' <summary>
    ''' Both constructors create the list, so _Items is never Nothing after construction.
    ''' </summary>
    Public Sub New()
        _Items = New System.Collections.ArrayList()
    End Sub

    Public Sub New(ByVal pvsName As String)
        ' Chaining to New() creates the list before the name is set. Without it, _Items would stay
        ' Nothing and Add would throw.
        Me.New()
        _name = pvsName
    End Sub

    ''' <summary>
    ''' No check is made for duplicates, so adding the same GTIN twice exports it twice.
    ''' </summary>
    Public Sub Add(ByVal pvoTIN As GTIN)
        Try
            _Items.Add(pvoTIN)
        Catch ex As Exception
            ' Only the message survives. The new text is "Error in ", the declaring type name,
            ' ".Add:" and the inner message; the inner exception itself is not attached.
            Throw New Exception("Error in " _
                                & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                                & "." _
                                & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                                & ":" & ex.Message)
        End Try
    End Sub

    Public Sub ToKml(ByRef proFolder As dalnoNex.Xml.KML.KFolder, _
                     ByVal pvoDocumentProperties As GDocumentProperties)
        Try
            For Each voObject As GTIN In _Items
                ' Each TIN gets an outer folder named after it, and GTIN.ToKml adds a second "TIN
                ' name" folder inside. A TIN without faces leaves its outer folder empty.
                Dim voFolder As New dalnoNex.Xml.KML.KFolder(voObject.name)
                voObject.ToKml(voFolder, pvoDocumentProperties)
                ' The folder is appended only after the GTIN has filled it, so folders appear in
                ' item order.
                proFolder.Features.Add(voFolder)
            Next
        Catch ex As Exception
            ' If one TIN fails, folders for the TINs before it have already been added to
            ' proFolder and stay there.
            Throw New Exception("Error in " _
                                & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                                & "." _
                                & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                                & ":" & ex.Message)
        End Try
    End Sub


    Public ReadOnly Property Items() As System.Collections.ArrayList
        Get
            Return _Items
        End Get
    End Property

    Public Sub ToLandXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' All TINs share one Definition element, and their Pnts and Faces are written as
            ' siblings inside it. With no items, an empty Definition carrying only surfType is
            ' written.
            proXmlTextWriter.ElementStart("Definition")
            proXmlTextWriter.AttributeString("surfType", "TIN")
            For Each voObject As GTIN In _Items
                voObject.ToLandXml(proXmlTextWriter)
            Next
            ' Closes Definition; every GTIN.ToLandXml call runs between this and the ElementStart,
            ' so its output lands inside Definition.
            proXmlTextWriter.ElementEnd()
        Catch ex As Exception
            Throw New Exception("Error in " _
                                & System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString _
                                & "." _
                                & System.Reflection.MethodInfo.GetCurrentMethod.Name _
                                & ":" & ex.Message)
        End Try
    End Sub
End Class
