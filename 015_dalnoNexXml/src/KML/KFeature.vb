' Holds the fields shared by KML features and writes them as child elements of whatever element a
' subclass has just opened. Defaults are left out: empty strings write nothing, and visibility and
' open are written only when False, as 0. The file-name overload wraps the writer-based one in its
' own writer, closing it on success and on failure.
Imports System
Imports System.Runtime.InteropServices

Namespace KML
<ClassInterface(ClassInterfaceType.AutoDual)> Public MustInherit Class KFeature
    Public Property address As String = ""
    Public Property description As String = ""
    Public Property id As String = ""
    Public Property link As String
    Public Property LookAt As KLookAt
    Public Property name As String = ""
    Public Property open As Boolean = True
    Public Property phoneNumber As String = ""
    Public Property styleUrl As String = ""
    Public Property visibility As Boolean = True
    Public Sub ToKml(ByVal pvsXmlFilename As String)
        Dim loXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter = Nothing
        Try
            ' The writer is declared outside the Try so that the catch can close it if the failure
            ' happened after it was opened.
            loXmlTextWriter = New dalnoNex.Xml.TextWriter.CXmlTextWriter(pvsXmlFilename)
            Call ToKml(loXmlTextWriter)
            loXmlTextWriter.Close()
        Catch axExcept As Exception
            If Not loXmlTextWriter Is Nothing Then loXmlTextWriter.Close()
            Throw New Exception("Error in KFeature.ToKml():" & axExcept.Message)
        End Try
    End Sub

    Public Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            ' The id goes out as an attribute, so this must run right after the caller opens its
            ' element and before any child element is written.
            If id <> "" Then
                proXmlTextWriter.AttributeString("id", id)
            End If
            If name <> "" Then
                proXmlTextWriter.ElementString("name", name)
            End If
            If visibility = False Then
                proXmlTextWriter.ElementString("visibility", "0")
            End If
            If open = False Then
                proXmlTextWriter.ElementString("open", "0")
            End If
            If address <> "" Then
                proXmlTextWriter.ElementString("address", address)
            End If
            If phoneNumber <> "" Then
                proXmlTextWriter.ElementString("phoneNumber", phoneNumber)
            End If
            If description <> "" Then
                ' Text containing a less-than sign, such as "<b>Hi</b>", is written as CDATA so
                ' its markup is kept as text; any other text is written as an ordinary string
                ' element.
                If description.IndexOf("<") >= 0 Then
                    proXmlTextWriter.ElementCDATA("description", description)
                Else
                    proXmlTextWriter.ElementString("description", description)
                End If
            End If
            ' LookAt writes its own element; when LookAt is Nothing, nothing is written.
            If Not LookAt Is Nothing Then LookAt.ToKml(proXmlTextWriter)
            If styleUrl <> "" Then proXmlTextWriter.ElementString("styleUrl", styleUrl)

        Catch axExcept As Exception
            Throw New Exception("Error in KFeature.ToKml():" & axExcept.Message)
        End Try
    End Sub
End Class
End Namespace
