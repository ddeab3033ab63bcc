' Declares the internal database collection; it has no Item member, so callers can find a database
' only by enumeration.
Imports System.Xml.Serialization


Namespace IDAO
''' <summary>
''' Collection of databases
''' </summary>
<XmlRoot("databases")> Public Interface IDatabases

    Sub Add(ByVal poDatabase As IDatabase)

    ReadOnly Property Count() As Integer

    Function Exists(ByVal psDatabaseName As String) As Boolean

    Function GetEnumerator() As IEnumerator
End Interface
End Namespace
