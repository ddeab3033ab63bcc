Option Strict On
Option Explicit On
Imports System.Xml

Public Class Library

#Region "Methods"
    '--------------------------------------------------
    'Create a new element with element name and element value
    Public Shared Function CreateElementAndString(ByRef proXmlDocument As XmlDocument, ByVal pvsElementName As String, ByVal pvsElementString As String) As XmlElement
        Dim NewElement As XmlElement
        Dim NewTextRoot As XmlText
        Try
            ' The element is created in proXmlDocument but not attached to it. The caller must
            ' insert it, and an invalid name makes CreateElement throw.
            NewElement = proXmlDocument.CreateElement(pvsElementName)
            NewTextRoot = proXmlDocument.CreateTextNode(pvsElementString)
            NewElement.AppendChild(NewTextRoot)
            Return NewElement
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replace all spaces in the the name with "_".
    ''' Xml Element names may not have spaces
    ''' </summary>
    ''' <param name="ElementName"></param>
    ''' <returns>The Xml element name compliant version of the Element name</returns>
    ''' <remarks></remarks>
    Public Shared Function ToXmlName(ByVal ElementName As String) As String
        Try
            ' Spaces become "_", e.g. "Pipe Size" becomes "Pipe_Size"; any other character not
            ' allowed in a name (a leading digit, "(", "/", ...) is escaped as _xHHHH_.
            Return (XmlConvert.EncodeLocalName(ElementName.Replace(" ", "_")))
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
#End Region

End Class
