Imports System
Imports System.Runtime.InteropServices

Namespace KML
''' <summary>
''' One entry of a StyleMap: a key ("normal" or "highlight") and the styleUrl it shows.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> Public Class KPair
    Public Property key As String
    Public Property styleUrl As String

    Public Sub New(ByVal pvsKey As String, ByVal pvsStyleUrl As String)
        MyBase.New()
        key = pvsKey
        styleUrl = pvsStyleUrl
    End Sub
    Public Sub ToKml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
        Try
            proXmlTextWriter.ElementStart("Pair")
            proXmlTextWriter.ElementString("key", key)
            proXmlTextWriter.ElementString("styleUrl", styleUrl)
            proXmlTextWriter.ElementEnd() 'Pair
        Catch axExcept As Exception
            Throw New Exception("Error in KPair.ToKml():" & axExcept.Message)
        End Try
    End Sub
End Class
End Namespace
