' Generates a new random GUID and returns it as text, wrapping any failure in a message that names
' the method.
Option Strict On
Option Explicit On

Imports System.Guid
Imports System.Reflection
Imports System.Runtime.InteropServices
Namespace dalnoNex.Library.UUID
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class cGUID

    Public Overloads Shared Function GetGUID() As String
        Try
            ' The default ToString gives the 36-character hyphenated lowercase form.
            Return System.Guid.NewGuid.ToString
        Catch ex As System.Exception
            Throw New Exception("Error in " & MethodBase.GetCurrentMethod.Name & ":" + ex.Message)
        End Try
    End Function

End Class
End Namespace
