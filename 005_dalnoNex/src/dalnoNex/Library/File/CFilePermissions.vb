' Grants the Everyone group full control of a file by reading its access rules, adding an allow
' rule and writing the list back; any failure is silently ignored.
Imports System.Security.AccessControl
Imports System.IO
Imports System.Runtime.InteropServices

Namespace dalnoNex.Library.File
    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Public Class CFilePermissions
        Public Sub SetPermissionsEveryoneFullControl(ByVal psFileName As String)

            Try
                Dim fileSecurity As FileSecurity = IO.File.GetAccessControl(psFileName)
                ' The new rule is added to the file's existing rules rather than replacing them.
                fileSecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("Everyone", FileSystemRights.FullControl, AccessControlType.Allow))
                IO.File.SetAccessControl(psFileName, fileSecurity)
            Catch ex As Exception

            End Try
        End Sub
    End Class
End Namespace
