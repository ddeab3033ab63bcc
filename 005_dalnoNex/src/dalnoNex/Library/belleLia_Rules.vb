Imports System.Runtime.InteropServices

Namespace dalnoNex.Library
''' <summary>
''' belleLia Specific Rules
''' </summary>
''' <remarks>
''' Currently a class specific to belleLia that may have a minimal relation to the Library
'''  
''' </remarks>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class belleLia_Rules

    Public Shared Function UniqueFileName(ByVal pvsPath As String, ByVal pvsPrefix As String, Optional ByVal pvsExtension As String = "") As String

        Dim lvsFile As String

        Try
            lvsFile = System.IO.Path.GetRandomFileName()
            ' GetRandomFileName yields 12-character 8.3 names. The prefix overwrites its first
            ' characters, so a prefix over 12 characters fails and returns "".
            lvsFile = pvsPrefix & lvsFile.Substring(pvsPrefix.Length)
            If Len(pvsExtension) > 0 Then
                ' The last 3 characters, the random extension, are replaced; pvsExtension is given
                ' without its dot.
                lvsFile = Left(lvsFile, Len(lvsFile) - 3) & pvsExtension
            End If
            Return System.IO.Path.Combine(pvsPath, lvsFile).ToLower() ' Make unique and return
        Catch ex As Exception
            Return ""
        End Try

    End Function


End Class
End Namespace
