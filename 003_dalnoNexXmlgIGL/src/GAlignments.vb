' GAlignments holds a list of GAlignment objects with an optional name and description, and passes
' each output call to them in list order. ToKml creates one KFolder per alignment, named after it,
' lets the alignment fill it, and then appends it to the caller's folder. ToLandXml writes an
' Alignments wrapper with each alignment's element inside it. Both methods do nothing for an empty
' list, so no empty Alignments element and no folders are produced.
Imports System.Reflection
Imports dalnoNex.Xml.TextWriter
Imports dalnoNex.Xml.KML

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class GAlignments

#Region " Variables "
    ''' <summary>
    ''' Because desc and name start as "", the tests in ToLandXml leave these attributes out until
    ''' they are set.
    ''' </summary>
    Private _desc As String = ""
    Private _Items As New ArrayList
    Private _name As String = ""
#End Region

#Region " Properties "
    Public Property desc() As String
        Get
            Return _desc
        End Get
        Set(ByVal Value As String)
            _desc = Value
        End Set
    End Property

    Public ReadOnly Property Items() As ArrayList
        Get
            Return _Items
        End Get
    End Property
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property
#End Region

#Region " Methods "

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal pvsName As String)
        Me.New()
        _name = pvsName
    End Sub

    Public Sub Add(ByVal pvoAlignment As GAlignment)
        Try
            _Items.Add(pvoAlignment)
        Catch ex As Exception
            Throw New Exception("Error in GAlignments.Add:" & ex.Message)
        End Try 'add()
    End Sub 'Add()

    Public Sub ToKml(ByRef proFolder As KFolder, ByVal pvoDocumentProperties As GDocumentProperties)
        Try
            'Walk through each GAlignment in this GAlignments
            'building a KML Folder for each one
            Dim oAlignment As GAlignment
            ' With an empty list, the caller's folder gets no new features.
            If Me.Items.Count > 0 Then
                Dim oKFolder As KFolder
                For Each oAlignment In Me.Items
                    ' The alignment fills its folder before the folder is attached to proFolder.
                    oKFolder = New KFolder(oAlignment.name)
                    oAlignment.ToKml(oKFolder, pvoDocumentProperties)
                    proFolder.Features.Add(oKFolder)
                Next oAlignment
            End If
        Catch ex As Exception
            Dim strMsg As String = "Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod().Name & ":" & ex.Message
            Throw New System.Exception(strMsg)
        End Try
    End Sub

    Public Sub ToLandXml(ByRef proXmlTextWriter As CXmlTextWriter)
        Try
            ' The wrapper is written only when there is at least one alignment; the ElementEnd
            ' call below closes the Alignments element.
            If Me.Items.Count > 0 Then
                proXmlTextWriter.ElementStart("Alignments")
                If name <> "" Then
                    proXmlTextWriter.AttributeString("name", name)
                End If
                If desc <> "" Then
                    proXmlTextWriter.AttributeString("desc", desc)
                End If

                '---------------------------------------------------------------------------------------------------
                'Output the <Alignment> elements 
                '---------------------------------------------------------------------------------------------------
                Dim moAlignment As GAlignment
                ' For Each casts each ArrayList entry to GAlignment; a non-GAlignment entry added
                ' through Items throws there, and the exception is rethrown with this method's
                ' prefix.
                For Each moAlignment In Items
                    moAlignment.ToLandXml(proXmlTextWriter)
                Next moAlignment
                proXmlTextWriter.ElementEnd()
            End If 'Me.Items.Count > 0
        Catch ex As Exception
            Dim strMsg As String = "Error in " & MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & MethodBase.GetCurrentMethod().Name & ":" & ex.Message
            Throw New System.Exception(strMsg)
        End Try 'GAlignments.toLandXml()
    End Sub 'GAlignments.toLandXml()

#End Region 'Methods

End Class 'GAlignments
