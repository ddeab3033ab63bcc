' Holds an icon reference and writes it as an Icon element containing only href.
Imports System
Imports System.Runtime.InteropServices

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KIcon
    Public Property href As String = ""
    Public Property refreshInterval As Double = 4.0
    Public Property refreshMode As String = "onChange"

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal pvsHref As String)
        MyBase.New()
        href = pvsHref
    End Sub
    Public Overloads Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' Icon is used with StyleMap
            ' href is required and must be non-null
            If href <> "" Then
                proXmlTextWriter.ElementStart("Icon")
                proXmlTextWriter.ElementString("href", href)
                proXmlTextWriter.ElementEnd()
            End If
        Catch axExcept As Exception
            Throw New Exception("Error in KIcon.ToKml():" & axExcept.Message)
        End Try
    End Sub
End Class
End Namespace
