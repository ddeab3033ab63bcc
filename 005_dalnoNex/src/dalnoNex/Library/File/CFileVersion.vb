' Reads a file's file-version or product-version numbers and hands the four 16-bit parts back
' through ByRef Short arguments for COM callers. The private readers fetch the version info,
' narrow each part through PartToShort and set all four parts to zero on any failure. The public
' COM methods delegate to them.
Imports System.Runtime.InteropServices

Namespace dalnoNex.Library.File
    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Public Class CFileVersion
        ''' <summary>
        ''' Maps 0 to 65535 onto the Short range. For example, 40000 becomes 40000 - 65536 = -25536
        ''' and 65535 becomes -1, while 0 to 32767 pass through unchanged.
        ''' </summary>
        Private Shared Function PartToShort(ByVal part As Integer) As Short
            If part > 32767 Then
                part -= 65536
            End If
            Return CShort(part)
        End Function

        Private Sub FileVersion(ByVal pvsSourceFileName As String, _
         ByRef Major As Short, ByRef Minor As Short, ByRef Build As Short, ByRef PrivatePart As Short)
            Try
                Dim acVersionInfo As System.Diagnostics.FileVersionInfo
                acVersionInfo = _
                System.Diagnostics.FileVersionInfo.GetVersionInfo(pvsSourceFileName)
                ' Each part is 16 bits, and a value above 32767 is passed on as the same 16 bits
                ' in a Short, so it reads as negative when taken as signed.
                Major = PartToShort(acVersionInfo.FileMajorPart)
                Minor = PartToShort(acVersionInfo.FileMinorPart)
                Build = PartToShort(acVersionInfo.FileBuildPart)
                PrivatePart = PartToShort(acVersionInfo.FilePrivatePart)

            Catch ex As Exception
                ' A missing or unreadable file therefore looks the same as version 0.0.0.0.
                Major = 0
                Minor = 0
                Build = 0
                PrivatePart = 0
            End Try
        End Sub

        Public Sub FileVersionCOM(ByVal pvsSourceFileName As String, _
         ByRef Major As Short, ByRef Minor As Short, ByRef Build As Short, ByRef PrivatePart As Short)
            Try
                ' FileVersion catches its own errors and zeroes the parts, so the caller receives
                ' zeros rather than an exception.
                FileVersion(pvsSourceFileName, Major, Minor, Build, PrivatePart)
            Catch ex As Exception

            End Try
        End Sub

        Private Sub ProductVersion(ByVal pvsSourceFileName As String, _
         ByRef Major As Short, ByRef Minor As Short, ByRef Build As Short, ByRef PrivatePart As Short)
            Try
                Dim acVersionInfo As System.Diagnostics.FileVersionInfo
                acVersionInfo = _
                System.Diagnostics.FileVersionInfo.GetVersionInfo(pvsSourceFileName)
                ' This uses the same conversion as FileVersion, but reads the product version
                ' fields instead of the file version fields.
                Major = PartToShort(acVersionInfo.ProductMajorPart)
                Minor = PartToShort(acVersionInfo.ProductMinorPart)
                Build = PartToShort(acVersionInfo.ProductBuildPart)
                PrivatePart = PartToShort(acVersionInfo.ProductPrivatePart)

            Catch ex As Exception
                Major = 0
                Minor = 0
                Build = 0
                PrivatePart = 0
            End Try
        End Sub

        Public Sub ProductVersionCOM(ByVal pvsSourceFileName As String, _
         ByRef Major As Short, ByRef Minor As Short, ByRef Build As Short, ByRef PrivatePart As Short)
            Try
                ' Delegates the same way FileVersionCOM does, with failures reported as four
                ' zeros.
                ProductVersion(pvsSourceFileName, Major, Minor, Build, PrivatePart)
            Catch ex As Exception

            End Try
        End Sub

    End Class
End Namespace
