' Writes a text file line by line through one TextWriter that the object owns. Create can be
' called directly, through the file-name constructor or through the overload. It closes any
' earlier writer, deletes an existing file and opens a new one. Write and Close need Create to
' have run first.
Imports System.Runtime.InteropServices

Namespace dalnoNex.Library.TextFile
    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Public Class CTextFile
        Public Property FileName() As String = "" ' INITIALIZE because of COM object

        Private _tw As System.IO.TextWriter

        Public ReadOnly Property tw() As System.IO.TextWriter
            Get
                Return _tw
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub


        Public Sub New(ByVal pvsFileName As String)
            ' Runs the default constructor, then opens the file at once, so this form leaves the
            ' object ready for Write.
            Me.New
            FileName = pvsFileName
            Create()
        End Sub


        Public Sub Close()
            Try
                ' Before any Create the writer is Nothing, and the call fails with the wrapped
                ' exception.
                tw.Flush()
                tw.Close()
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Sub

        Public Sub Create()
            Try
                ' Closing the earlier writer first releases its handle, so the same file name can
                ' be deleted and reopened.
                If _tw IsNot Nothing Then _tw.Close()
                If IO.File.Exists(FileName) Then IO.File.Delete(FileName)
                _tw = System.IO.File.CreateText(FileName)
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Sub

        Public Sub Create(ByVal pvsFileName As String)
            Try
                FileName = pvsFileName
                Create()
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Sub

        Public Sub Write(ByVal pvsLine As String)
            Try
                tw.WriteLine(pvsLine)
            Catch ex As Exception
                Throw New System.Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().Name & ":" & ex.Message)
            End Try
        End Sub

    End Class
End Namespace
