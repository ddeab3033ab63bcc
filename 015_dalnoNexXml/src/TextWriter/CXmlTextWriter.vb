Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Reflection
Imports System.Xml

Namespace TextWriter
''' <summary>
''' Wraps XmlTextWriter for COM clients. Every member turns a failure into a new Exception carrying
''' the method name and message only.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CXmlTextWriter

#Region "Variables"
    ''' <summary>
    ''' Stays Nothing after the parameterless New until Initialize is called, so any write before
    ''' that fails with a null reference.
    ''' </summary>
    Private oXTW As XmlTextWriter 'XmlTextWriter does not close the file until .Close is called
    Private _XmlFileName As String = ""
#End Region

#Region "Properties"
    Public Property XmlFileName() As String
        Get
            Return _XmlFileName
        End Get
        Set(ByVal value As String)
            _XmlFileName = value
        End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Use the Initialize sub to initialize.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates or overwrites the file at once, with indentation fixed at 4. Initialize lets the
    ''' caller choose the indentation.
    ''' </summary>
    Public Sub New(ByVal pvsXmlFileName As String)
        Try
            _XmlFileName = pvsXmlFileName
            ' Encoding.UTF8 writes a byte order mark at the start of the file.
            oXTW = New XmlTextWriter(_XmlFileName, Encoding.UTF8)
            oXTW.Formatting = Formatting.Indented
            oXTW.Indentation = 4
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Sub Routines"
    ''' <summary>
    ''' Each call opens a new file and replaces oXTW. Any previous writer is closed first so its file
    ''' is not left open.
    ''' </summary>
    Public Sub Initialize(ByVal pvsXmlFileName As String, ByVal pviIndent As Short)
        Try
            _XmlFileName = pvsXmlFileName
            If oXTW IsNot Nothing Then oXTW.Close()
            oXTW = New XmlTextWriter(_XmlFileName, Encoding.UTF8)
            oXTW.Formatting = Formatting.Indented
            ' XmlTextWriter rejects a negative indentation with an ArgumentException.
            oXTW.Indentation = pviIndent
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Write end attribute.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AttributeEnd()
        Try
            ' Closes an attribute opened by AttributeStart or AttributeStartNS. Its content goes
            ' between the two calls, through AttributeValue.
            oXTW.WriteEndAttribute()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write the start of the specified attribute.
    ''' </summary>
    ''' <param name="pvsAttribute"></param>
    ''' <remarks></remarks>
    Public Sub AttributeStart(ByVal pvsAttribute As String)
        Try
            ' Valid only while a start tag is still open, that is, after ElementStart and before
            ' any element content.
            oXTW.WriteStartAttribute(pvsAttribute)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write the start of the specified attribute with the specified namespace.
    ''' </summary>
    ''' <param name="pvsAttribute"></param>
    ''' <param name="pvsNamespace"></param>
    ''' <remarks></remarks>
    Public Sub AttributeStartNS(ByVal pvsAttribute As String, ByVal pvsNamespace As String)
        Try
            oXTW.WriteStartAttribute(pvsAttribute, pvsNamespace)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write an attribute with the given name and value.
    ''' </summary>
    ''' <param name="pvsAttributeName"></param>
    ''' <param name="pvsAttributeValue"></param>
    ''' <remarks></remarks>
    Public Sub AttributeString(ByVal pvsAttributeName As String, ByVal pvsAttributeValue As String)
        Try
            oXTW.WriteAttributeString(pvsAttributeName, pvsAttributeValue)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write an attribute with the given name, namespace and value.
    ''' </summary>
    ''' <param name="pvsAttributeName"></param>
    ''' <param name="pvsNamespace"></param>
    ''' <param name="pvsAttributeValue"></param>
    ''' <remarks></remarks>
    Public Sub AttributeStringNS(ByVal pvsAttributeName As String, ByVal pvsNamespace As String, ByVal pvsAttributeValue As String)
        Try
            oXTW.WriteAttributeString(pvsAttributeName, pvsNamespace, pvsAttributeValue)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write the given value as the content of an element or attribute
    ''' </summary>
    ''' <param name="pvoValue"></param>
    ''' <remarks></remarks>
    Public Sub AttributeValue(ByVal pvoValue As Object)
        Try
            ' WriteValue formats typed values in XML Schema form, independent of culture, unlike
            ' ToString.
            oXTW.WriteValue(pvoValue)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Close the underlying stream.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close()
        Try
            ' Closes the file as well. Content may not be fully on disk until this runs.
            oXTW.Close()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write the xml declaration with the version "1.0"
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DocumentStart()
        Try
            ' Must be the first write. It emits the XML declaration with version "1.0" and throws
            ' if content has already been written.
            oXTW.WriteStartDocument()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' When called write all of the open elements
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DocumentEnd()
        Try
            ' Closes every element and attribute still open.
            oXTW.WriteEndDocument()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write the start element
    ''' </summary>
    ''' <param name="pvsElementName"></param>
    ''' <remarks></remarks>
    Public Sub ElementStart(ByVal pvsElementName As String)
        Try
            ' Each ElementStart needs a matching ElementEnd, unless DocumentEnd closes the rest.
            oXTW.WriteStartElement(pvsElementName)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write the start element with the given namespace
    ''' </summary>
    ''' <param name="pvsElementName"></param>
    ''' <param name="pvsNamespace"></param>
    ''' <remarks></remarks>
    Public Sub ElementStartNS(ByVal pvsElementName As String, ByVal pvsNamespace As String)
        Try
            oXTW.WriteStartElement(pvsElementName, pvsNamespace)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write a start element, base64 encoded value, and end element.
    ''' </summary>
    ''' <param name="pvsElementName">The element name for the start and end elements.</param>
    ''' <param name="proElementByte"></param>
    ''' <remarks></remarks>
    Public Sub ElementByte(ByVal pvsElementName As String, ByRef proElementByte() As Byte)
        Try
            oXTW.WriteStartElement(pvsElementName)
            ' A Nothing array fails on Length. Every 3 bytes become 4 base64 characters, e.g. 6
            ' bytes give 8 characters.
            oXTW.WriteBase64(proElementByte, 0, proElementByte.Length)
            oXTW.WriteEndElement()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write a start element, CDATA value, and end element.
    ''' </summary>
    ''' <param name="pvsElementName">The element name for the start and end elements.</param>
    ''' <param name="pvsElementString"></param>
    ''' <remarks></remarks>
    Public Sub ElementCDATA(ByVal pvsElementName As String, ByVal pvsElementString As String)
        Try
            oXTW.WriteStartElement(pvsElementName)
            ' WriteCData throws an ArgumentException when the text contains "]]>".
            oXTW.WriteCData(pvsElementString)
            oXTW.WriteEndElement()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write a start element, namespace, CDATA value, and end element.
    ''' </summary>
    ''' <param name="pvsElementName">The element name for the start and end elements.</param>
    ''' <param name="pvsNamespace"></param>
    ''' <param name="pvsElementString"></param>
    ''' <remarks></remarks>
    Public Sub ElementCDataNS(ByVal pvsElementName As String, ByVal pvsNamespace As String, ByVal pvsElementString As String)
        Try
            ' The namespace is declared on this element if it is not already in scope.
            oXTW.WriteStartElement(pvsElementName, pvsNamespace)
            oXTW.WriteCData(pvsElementString)
            oXTW.WriteEndElement()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write a start element, string value, and end element
    ''' </summary>
    ''' <param name="pvsElementName">The element name for the start and end elements.</param>
    ''' <param name="pvsElementString"></param>
    ''' <remarks></remarks>
    Public Sub ElementString(ByVal pvsElementName As String, ByVal pvsElementString As String)
        Try
            ' Characters such as < and & in the value are escaped, not written as markup.
            oXTW.WriteElementString(pvsElementName, pvsElementString)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write a start element, namespace, string value, and end element
    ''' </summary>
    ''' <param name="pvsElementName">The element name for the start and end elements.</param>
    ''' <param name="pvsNamespace"></param>
    ''' <param name="pvsElementString"></param>
    ''' <remarks></remarks>
    Public Sub ElementStringNS(ByVal pvsElementName As String, ByVal pvsNamespace As String, ByVal pvsElementString As String)
        Try
            oXTW.WriteElementString(pvsElementName, pvsNamespace, pvsElementString)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write the end element
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ElementEnd()
        Try
            ' Writes "/>" for an element with no content; otherwise it writes a full end tag.
            oXTW.WriteEndElement()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
