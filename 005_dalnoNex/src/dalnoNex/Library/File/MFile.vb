' Small file helpers: reading and setting attributes, reading a file whole or as lines, splitting
' comma-separated text and cutting a full name back to its folder. The attribute helpers swallow
' errors, and the reader returns Offline on failure. The text readers rethrow with the method name
' in the message, and FileToStringV builds on FileToString.
Imports System.IO
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Permissions
Imports System.Runtime.InteropServices

Namespace dalnoNex.Library.File
    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Public Module MFile

        Public Function FileAttributes(ByVal pvsSourceFileName As String) As System.IO.FileAttributes
            Try
                Return IO.File.GetAttributes(pvsSourceFileName)

            Catch
                ' Any failure returns Offline, so a file that really is offline cannot be told
                ' apart from a missing one.
                FileAttributes = IO.FileAttributes.Offline
            End Try
        End Function

        Public Sub SetFileAttributes(ByVal pvsSourceFileName As String, ByVal pveAttributes As System.IO.FileAttributes)
            Try
                IO.File.SetAttributes(pvsSourceFileName, pveAttributes)
            Catch

            End Try
        End Sub

        Public Function FileToStringV(ByVal pvsSourceFileName As String) As String()
            Try
                Dim ls As String = FileToString(pvsSourceFileName)
                ' Only CR LF separates lines: a file using bare LF comes back as one element, and
                ' a trailing CR LF adds a final empty element.
                Dim lsa As String() = Split(ls, vbCrLf)
                Return lsa
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Function

        Public Function FileToString(ByVal pvsSourceFileName As String) As String
            Try
                Dim ls As String = FileIO.FileSystem.ReadAllText(pvsSourceFileName)
                Return ls
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try

        End Function


        Public Function CsvToArray(ByVal pvsCsvLine As String) As String()
            Try
                ' A plain split ignores quoting, so a,"b,c" gives three fields: a, "b and c".
                Dim lsa As String() = Split(pvsCsvLine, ",")
                Return lsa
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Function

        Public Function CsvToArray2(ByVal pvsCsvLine As String) As String()
            Try
                Dim lsa As String() = Split(pvsCsvLine, ",")
                For i As Integer = 0 To lsa.Length - 1
                    ' The split happens before quotes are removed, so quoted commas still split
                    ' fields; every double quote is then removed, including doubled ones inside a
                    ' field.
                    lsa(i) = Replace(lsa(i), """", "")
                Next
                Return lsa
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Function

        Public Function Path(ByVal pvsFullName As String) As String
            ' For example, C:\dir\file.txt has its last backslash at position 7 and yields
            ' C:\dir\. C:\dir\sub\ ends in a backslash, so the search resumes before it and also
            ' yields C:\dir\. A name with no backslash gives an empty string.
            Dim Sep As Integer = InStrRev(pvsFullName, "\")
            If Sep = Len(pvsFullName) Then
                Sep = InStrRev(pvsFullName, "\", Sep - 1)
            End If
            Path = Left(pvsFullName, Sep)
        End Function

        Public Function PathMinusOne(ByVal pvsFullPath As String) As String
            ' Same steps as Path, so the results match for every input.
            Dim Sep As Integer = InStrRev(pvsFullPath, "\")
            If Sep = Len(pvsFullPath) Then
                Sep = InStrRev(pvsFullPath, "\", Sep - 1)
            End If
            PathMinusOne = Left(pvsFullPath, Sep)
        End Function
    End Module


End Namespace
