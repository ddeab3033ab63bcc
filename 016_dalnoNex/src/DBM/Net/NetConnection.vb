' Holds the settings of one connection (server, database, provider type and a connection string)
' and hands connect-string building to an IDAL.IRALProvider assigned through Provider. Each
' ConnectStringNet variant forwards its arguments to the matching provider method and returns that
' result, not the stored ConnectionString, so Provider must be set before they are called; Close
' is the one member that checks for a missing provider. Failures are rethrown as a plain Exception
' whose message starts with the running method's name, taken from reflection. ToXml writes the
' server, database and provider type into a small XmlDocument.
Option Explicit On
Imports System.Xml
Imports dalnoNex.DAL
Imports dalnoNex.Xml

Namespace DBM.Net
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class NetConnection
    Implements IDAL.IRALConnection
    Private _ConnectionString As String = ""
    Private _DatabaseName As String = ""
    Private _Provider As IDAL.IRALProvider = Nothing
    ''' <summary>
    ''' Assigning Nothing to an enum field gives its zero value, so until ProviderType is set, ToXml
    ''' reports whatever member zero maps to, or the bare number if no member has that value.
    ''' </summary>
    Private _ProviderType As Constants.ProviderTypes = Nothing
    Private _ServerName As String = ""
    Public Sub Close() Implements IDAL.IRALConnection.Close
        Try
            ' Skipping the call when no provider is set makes Close on a connection that was never
            ' configured do nothing instead of raising an error.
            If Not Provider Is Nothing Then
                Provider.Close()
            End If
        Catch ex As Exception
            ' GetCurrentMethod.Name returns the running method's name, so here the message reads
            ' "Error in Close : " followed by the inner message.
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub
    Public Property ConnectionString() As String Implements IDAL.IRALConnection.ConnectionString
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    Public Function ConnectStringNet() As String Implements IDAL.IRALConnection.ConnectStringNet
        Try
            ' There is no Nothing check here: with Provider unset, the NullReferenceException is
            ' caught and rethrown under this method's name, and the same holds for the three
            ' variants below.
            Return Provider.ConnectString()
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
    Public Function ConnectStringNet1(ByVal pvsServer As String) As String Implements IDAL.IRALConnection.ConnectStringNet1
        Try
            Return Provider.ConnectString1(pvsServer)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
    Public Function ConnectStringNet2(ByVal pvsServer As String, ByVal pvsDatabase As String) As String Implements IDAL.IRALConnection.ConnectStringNet2
        Try
            Return Provider.ConnectString2(pvsServer, pvsDatabase)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
    Public Function ConnectStringNetUP(ByVal pvsServer As String, ByVal pvsDatabase As String, ByVal pvsUserID As String, ByVal pvsPassword As String) As String Implements IDAL.IRALConnection.ConnectStringNetUP
        Try
            Return Provider.ConnectStringUP(pvsServer, pvsDatabase, pvsUserID, pvsPassword)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
    Public Property DatabaseName() As String Implements IDAL.IRALConnection.DatabaseName
        Get
            Return _DatabaseName
        End Get
        Set(ByVal value As String)
            _DatabaseName = value
        End Set
    End Property
    Public Property Provider() As IDAL.IRALProvider Implements IDAL.IRALConnection.Provider
        Get
            Return _Provider
        End Get
        Set(ByVal value As IDAL.IRALProvider)
            _Provider = value
        End Set
    End Property
    Public Property ProviderType() As Constants.ProviderTypes Implements IDAL.IRALConnection.ProviderType
        Get
            Return _ProviderType
        End Get
        Set(ByVal value As Constants.ProviderTypes)
            _ProviderType = value
        End Set
    End Property
    Public Property ServerName() As String Implements IDAL.IRALConnection.ServerName
        Get
            Return _ServerName
        End Get
        Set(ByVal value As String)
            _ServerName = value
        End Set
    End Property
    Public Function ToXml() As XmlDocument Implements IDAL.IRALConnection.ToXml
        Try
            Dim Doc As New XmlDocument
            Dim Element As XmlElement
            ' The root element is Connection, and the children below are appended under it in the
            ' fixed order DatabaseName, ProviderType, ServerName; ConnectionString and Provider
            ' are not written.
            Element = Doc.CreateElement("Connection")
            Doc.AppendChild(Element)

            Element.AppendChild(Xml.Library.CreateElementAndString(Doc, "DatabaseName", DatabaseName))
            ' Enum ToString writes the member name instead of the number when the value matches a
            ' named member.
            Element.AppendChild(Xml.Library.CreateElementAndString(Doc, "ProviderType", ProviderType.ToString))
            Element.AppendChild(Xml.Library.CreateElementAndString(Doc, "ServerName", ServerName))

            Return Doc
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Function
End Class
End Namespace
