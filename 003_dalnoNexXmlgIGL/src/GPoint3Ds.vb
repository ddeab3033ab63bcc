' Ordered collection of GPoint3D objects in an ArrayList, with a linear lookup from a point's id
' to its position in the list.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.AutoDual)> _
<GuidAttribute("F00FCD75-0F7E-439a-BA8E-3DDB3916E05F")> _
Public Class GPoint3Ds

    Public ReadOnly Property Items() As ArrayList
        Get
            Return _Items
        End Get
    End Property
    Private _Items As New ArrayList


    Public Sub Add(ByVal pvoPoint As GPoint3D)
        Try
            _Items.Add(pvoPoint)
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Scans from index 0 and returns the first match, so with duplicate ids the earliest one wins.
    ''' Points whose id was never set all carry -1. Every item must be a GPoint3D or a subclass of
    ''' it, or the cast throws.
    ''' </summary>
    Public Function IndexOf(ByVal pviID As Integer) As Integer
        Dim i As Integer
        Try
            For i = 0 To Me.Items.Count - 1
                If CType(Me.Items(i), GPoint3D).id = pviID Then
                    Return i
                End If
            Next i
            ' This is thrown inside the Try, so the Catch wraps it a second time. For id 5 the
            ' caller sees the "Error in …IndexOf:" prefix followed by "GPoint3Ds.IndexOf : id not
            ' in collection (5)".
            Throw New Exception("GPoint3Ds.IndexOf : id not in collection (" & pviID.ToString & ")")
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & "." & Reflection.MethodInfo.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

End Class
